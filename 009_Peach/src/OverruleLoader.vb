' Registers a set of drawing, grip and explode overrules for lines, polylines, single-line text
' and multiline text, and routes the Properties, EATTEDIT and PEDIT commands to custom dialogs.
' SetWindowIcon installs the overrules once per session and re-attaches three event handlers each
' time it runs. ed_SelectionAdded records the ObjectId of a single freshly selected entity in 属性块.
' DocumentLockModeChanged then checks that entity's "fenvilix" xdata when one of those commands
' locks the document, and for recognised codes vetoes the command and opens a matching editor. 属性块
' is shared between the two handlers and is reset after every attempt.
Imports System.Windows.Forms
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Holds only shared state, so the overrule instance and the pending entity id are common to every
''' open document.
''' </summary>
Public Class OverruleLoader
    ''' <summary>
    ''' True when the process is 64-bit, taken from the pointer size at the start of SetWindowIcon.
    ''' </summary>
    Public Shared Is64Bit As Boolean
    ''' <summary>
    ''' Doubles as the flag that the overrules are already registered: Nothing means SetWindowIcon
    ''' has not yet run its setup block.
    ''' </summary>
    Public Shared theOverrule As DrawRuleLine
    ''' <summary>
    ''' Set to True by a double click and back to False after each custom dialog closes.
    ''' </summary>
    Private Shared Veto As Boolean = False
    ''' <summary>
    ''' Id of the entity that the next Properties, EATTEDIT or PEDIT lock may act on; ObjectId.Null
    ''' means nothing is pending.
    ''' </summary>
    Public Shared 属性块 As ObjectId
    ''' <summary>
    ''' Can be run repeatedly: the guarded block runs only on the first call, while the handler
    ''' wiring and Register_XData run on every call.
    ''' </summary>
    <CommandMethod("SetWindowIcon")> _
    Public Shared Sub SetWindowIcon()
        ' IntPtr.Size is 8 bytes in a 64-bit process and 4 in a 32-bit one.
        Is64Bit = IntPtr.Size = 8

        ' Skipping this block on later calls keeps the same overrule from being added to the chain
        ' twice.
        If theOverrule Is Nothing Then
            '创建菜单
            MenuGroup.AddMenu()
            ' Create the DrawLineOverrule
            theOverrule = New DrawRuleLine()  '创建覆盖

            '添加覆盖 OverruleType.Line
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), theOverrule, False)

            'Add DrawaSteelLineOverrule
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New DrawaSteelLine(), False)

            'Add GripSteelLine
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New GripSteelLine(), False)

            ' Several overrules share the Line class, and each is added to that class's overrule
            ' chain.
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New OverrulelineGrip(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New LineExplode(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(MText)), New MtextExplode(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New DrawRulePolyline(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New OverrulePolylineGrip(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New SpecialGrip(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New DrawSpecialLine(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New PolylineExplode(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New MBClassDraw(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(DBText)), New DrawaSteelText(), False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(MText)), New EMtext(), False)

            '设置覆盖状态活动
            Overrule.Overruling = True

            '添加事件
            AddHandler acadApp.BeginQuit, AddressOf OverruleLoader.BeginQuit

            ' The regen makes existing entities redraw through the new draw overrules.
            acadApp.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If

        ' Removing before adding keeps exactly one subscription when the command runs again, so
        ' the handler does not fire twice per lock change.
        RemoveHandler acadApp.DocumentManager.DocumentLockModeChanged, New DocumentLockModeChangedEventHandler(AddressOf DocumentLockModeChanged)
        AddHandler acadApp.DocumentManager.DocumentLockModeChanged, New DocumentLockModeChangedEventHandler(AddressOf DocumentLockModeChanged)

        RemoveHandler acadApp.BeginDoubleClick, AddressOf ApplicationBeginDoubleClick
        AddHandler acadApp.BeginDoubleClick, AddressOf ApplicationBeginDoubleClick

        ' Only the editor of the document active at this moment is hooked; other documents need
        ' the command run while they are active.
        RemoveHandler acadApp.DocumentManager.MdiActiveDocument.Editor.SelectionAdded, AddressOf OverruleLoader.ed_SelectionAdded
        AddHandler acadApp.DocumentManager.MdiActiveDocument.Editor.SelectionAdded, AddressOf OverruleLoader.ed_SelectionAdded

        ' Runs last, after the handlers are in place.
        Register_XData()
    End Sub
    ''' <summary>
    ''' The BeginQuit handler attached above has an empty body.
    ''' </summary>
    Public Shared Sub BeginQuit(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' The command body is empty.
    ''' </summary>
    <CommandMethod("SetNothing")> _
    Public Shared Sub SetNothing()
    End Sub
    ''' <summary>
    ''' The flag set here is cleared after each custom dialog in DocumentLockModeChanged.
    ''' </summary>
    Private Shared Sub ApplicationBeginDoubleClick(ByVal sender As Object, ByVal e As BeginDoubleClickEventArgs)
        Veto = True
    End Sub

    ''' <summary>
    ''' Each case opens the entity in an open-close transaction and commits only when a dialog
    ''' returns OK. Leaving the Using block without a commit aborts the transaction, so a cancel
    ''' discards the dialog's changes.
    ''' </summary>
    Private Shared Sub DocumentLockModeChanged(ByVal sender As Object, ByVal e As DocumentLockModeChangedEventArgs)
        ' Lowercasing lets "PROPERTIES" and "properties" match the same case.
        Select Case e.GlobalCommandName.ToLower()
            Case "properties"
                ' An empty branch lets the native command run when no single entity was selected.
                If 属性块 = ObjectId.Null Then
                Else
                    Dim vetoed As Boolean = False
                    Try
                        Dim objDB As Database = HostApplicationServices.WorkingDatabase
                        Using ta As Transaction = objDB.TransactionManager.StartOpenCloseTransaction
                            ' If the pending entity is not a Line, this cast throws. vetoed is
                            ' still False, so the catch stays silent and the native Properties
                            ' command proceeds.
                            Dim pLine As Line = CType(ta.GetObject(属性块, OpenMode.ForRead), Line)
                            Dim pBuff As ResultBuffer = pLine.GetXDataForApplication("fenvilix")
                            If Not pBuff Is Nothing Then
                                ' Element 0 of xdata is the registered application name, so
                                ' element 1 carries the code that selects the dialog.
                                Select Case pBuff(1).Value
                                    Case 2
                                        ' Vetoing the lock cancels the native command before the
                                        ' custom dialog opens.
                                        e.Veto()
                                        vetoed = True
                                        Command("SetNothing")
                                        Dim editor As New 墙立筋编辑(pLine, pBuff)
                                        If editor.ShowDialog() = DialogResult.OK Then
                                            ta.Commit()
                                        End If
                                        Veto = False
                                    ' The same code 11 also appears under PEDIT, where it opens
                                    ' Dialog3 for a Polyline instead.
                                    Case 11
                                        e.Veto()
                                        vetoed = True
                                        Command("SetNothing")
                                        Dim editor As New Dialog2(pLine, pBuff)
                                        If editor.ShowDialog() = DialogResult.OK Then
                                            ta.Commit()
                                        End If
                                        Veto = False
                                    Case 12
                                        e.Veto()
                                        vetoed = True
                                        Command("SetNothing")
                                        ' The mark is parsed from the existing xdata, edited in
                                        ' Dialog1, then written back as a whole new buffer.
                                        Dim mark As New RebarMark(pBuff)
                                        Dim editor As New Dialog1(mark)
                                        If editor.ShowDialog() = DialogResult.OK Then
                                            If Not mark.isNull Then
                                                ' The line was opened ForRead, so it must be
                                                ' upgraded before its XData can be replaced.
                                                pLine.UpgradeOpen()
                                                pLine.XData = mark.Buff
                                                ta.Commit()
                                            End If
                                        End If
                                        Veto = False
                                End Select
                            End If

                        End Using
                    Catch ex As System.Exception
                        ' An alert appears only once the command has been vetoed; earlier failures
                        ' leave the native command untouched.
                        If vetoed Then acadApp.ShowAlertDialog(ex.Message)
                    End Try
                    属性块 = ObjectId.Null
                End If
            Case "eattedit"
                If 属性块 = ObjectId.Null Then
                Else
                    Dim vetoed As Boolean = False
                    Try
                        Dim objDB As Database = HostApplicationServices.WorkingDatabase
                        Using ta As Transaction = objDB.TransactionManager.StartOpenCloseTransaction
                            Dim pEntity As Entity = CType(ta.GetObject(属性块, OpenMode.ForRead), Entity)
                            ' Other entity types fall through, so EATTEDIT runs normally on them.
                            If TypeOf (pEntity) Is BlockReference Then
                                Dim pBlock As BlockReference = CType(pEntity, BlockReference)

                                Dim pBuff As ResultBuffer = pBlock.GetXDataForApplication("fenvilix")
                                If Not pBuff Is Nothing Then
                                    If pBuff(1).Value = 1 Then
                                        e.Veto()
                                        vetoed = True
                                        Command("SetNothing")
                                        ' Form1 receives the open transaction and works inside it;
                                        ' the commit still happens only on OK.
                                        Dim form As New Form1(pBlock, ta)
                                        If acadApp.ShowModalDialog(form) = DialogResult.OK Then
                                            ta.Commit()
                                        End If
                                        Veto = False
                                    End If
                                End If
                            End If
                        End Using
                    Catch ex As System.Exception
                        If vetoed Then acadApp.ShowAlertDialog(ex.Message)
                    End Try
                    属性块 = ObjectId.Null
                End If
            ' Applies to Polylines with codes 11, 14 or 30; any other code leaves PEDIT to run
            ' normally.
            Case "pedit"
                If 属性块 = ObjectId.Null Then
                Else
                    Dim vetoed As Boolean = False
                    Try
                        Dim objDB As Database = HostApplicationServices.WorkingDatabase
                        Using ta As Transaction = objDB.TransactionManager.StartOpenCloseTransaction
                            Dim pLine As Polyline = CType(ta.GetObject(属性块, OpenMode.ForRead), Polyline)
                            Dim pBuff As ResultBuffer = pLine.GetXDataForApplication("fenvilix")
                            If Not pBuff Is Nothing Then
                                If pBuff(1).Value = 11 Then
                                    e.Veto()
                                    vetoed = True
                                    Command("SetNothing")
                                    Dim editor As New Dialog3(pLine, pBuff)
                                    If editor.ShowDialog() = DialogResult.OK Then
                                        ta.Commit()
                                    End If
                                    Veto = False
                                ElseIf pBuff(1).Value = 14 Then
                                    e.Veto()
                                    vetoed = True
                                    Command("SetNothing")
                                    Dim editor As New 梁属性(pLine)
                                    If editor.ShowDialog() = DialogResult.OK Then
                                        ta.Commit()
                                    End If
                                    Veto = False
                                ElseIf pBuff(1).Value = 30 Then
                                    e.Veto()
                                    vetoed = True
                                    Command("SetNothing")
                                    Dim editor As New MBDialog(pLine)
                                    If editor.ShowDialog() = DialogResult.OK Then
                                        ta.Commit()
                                    End If
                                    Veto = False
                                End If
                            End If

                        End Using
                    Catch ex As System.Exception
                        If vetoed Then acadApp.ShowAlertDialog(ex.Message)
                    End Try
                    属性块 = ObjectId.Null
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Every selection event clears the pending id first. It is set again only when exactly one
    ''' object was added: picking three entities at once leaves ObjectId.Null, and adding one more
    ''' entity to an existing selection records only that entity.
    ''' </summary>
    Public Shared Sub ed_SelectionAdded(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.EditorInput.SelectionAddedEventArgs)

        属性块 = ObjectId.Null
        ' Any exception while reading the added objects is swallowed, leaving the id as
        ' ObjectId.Null.
        Try
            If e.AddedObjects.Count = 1 Then
                属性块 = e.AddedObjects(0).ObjectId
            End If
        Catch
        End Try
    End Sub
End Class
