' Provides AutoCAD commands that draw outline polylines on the layer held in Layer, label and
' measure them, and turn them into solids or a data file. Outlines are drawn either from picked
' points or from a dragged rectangle minus existing tagged outlines. The shared NameS and HeightS
' fields carry text boxes and values between the drawing commands and the label-reading command,
' which fills those boxes from selected text. The later commands select polylines carrying
' "fenvilix" XData whose second item is 30 and wrap each in MBDATA. They then sum volumes, extrude
' solids, or pair the outlines through PickLine1 and write the results beside the DLL.
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Public Class MBDATACLASS
    ''' <summary>
    ''' One-shot callback: BianHaoFind invokes it after any label read and then clears it, so it
    ''' must be set again before each read that needs it.
    ''' </summary>
    Public Shared isLian As Action(Of Object, EventArgs) = Nothing
    ''' <summary>
    ''' Five text boxes (indices 0 to 4). Indices 0 to 2 supply the name text for the md passed to
    ''' the drawing functions, and indices 3 and 4 receive values parsed from selected labels.
    ''' </summary>
    Public Shared NameS(4) As TextBox
    ''' <summary>
    ''' Four values (indices 0 to 3). Indices 0 to 2 are passed to CreatePolyline for the matching
    ''' md, while index 3 selects how BianHaoFind parses label text.
    ''' </summary>
    Public Shared HeightS(3) As Integer
    Public Shared Layer As String = "E模板_梁"

    ''' <summary>
    ''' Created once by AddMBTOOLForm and reused afterwards, so the palette and its MBForm survive
    ''' being closed and reopened.
    ''' </summary>
    Public Shared MBTOOLForm As PaletteSet = Nothing

    '添加模板功能
    <CommandMethod("AddMBTOOLForm")>
    Public Shared Sub AddMBTOOLForm()
        ' Defaults are used when no saved size exists or the saved value falls outside the
        ' accepted range.
        Dim W2 = 225
        Dim H2 = 500
        Dim S1 As String = ""

        S1 = Settings_Default("窗口", "FormW2")
        If S1 <> "" Then
            Dim d As Integer = Val(S1)
            ' Val turns non-numeric text into 0, which fails this test. For example, a saved "350"
            ' becomes the width, while "450" is ignored and 225 stays.
            If d > 200 And d < 400 Then
                W2 = d
            End If
        End If

        S1 = Settings_Default("窗口", "FormH2")
        If S1 <> "" Then
            Dim d As Integer = Val(S1)
            If d > 400 And d < 900 Then
                H2 = d
            End If
        End If
        ' The first call builds the palette and hooks SizeChanged. Later calls only show it again
        ' and reapply the saved size, so the handler is attached exactly once.
        If MBTOOLForm Is Nothing Then
            MBTOOLForm = New PaletteSet("模板计算工具")
            MBTOOLForm.Visible = True
            MBTOOLForm.Style = PaletteSetStyles.ShowCloseButton
            MBTOOLForm.Dock = DockSides.None
            MBTOOLForm.MinimumSize = New System.Drawing.Size(225, 500)
            MBTOOLForm.Size = New System.Drawing.Size(W2, H2) '设置窗体初始大小
            MBTOOLForm.Add("模板计算", New MBForm)
            MBTOOLForm.Location = New System.Drawing.Point(50, 150)
            AddHandler MBTOOLForm.SizeChanged, AddressOf 面板SizeChanged
        Else
            MBTOOLForm.Visible = True
            ' The palette is moved back to (50,150) only when both coordinates are negative. A
            ' palette off-screen on just one axis keeps its position.
            If MBTOOLForm.Location.X < 0 Then
                If MBTOOLForm.Location.Y < 0 Then
                    MBTOOLForm.Location = New System.Drawing.Point(50, 150)
                End If
            End If
            MBTOOLForm.Size = New System.Drawing.Size(W2, H2) '设置窗体初始大小
        End If
    End Sub

    ''' <summary>
    ''' Saves every resize, so the next AddMBTOOLForm call restores the size if it passes the range
    ''' checks.
    ''' </summary>
    Private Shared Sub 面板SizeChanged(sender As Object, e As PaletteSetSizeEventArgs)
        Dim PaletteSet1 As PaletteSet = sender
        Settings_Default("窗口", "FormW2") = PaletteSet1.Size.Width
        Settings_Default("窗口", "FormH2") = PaletteSet1.Size.Height
    End Sub

    <CommandMethod("MBTOOLWRALLFF")>
    Public Shared Sub ReadLabelText()
        Call BianHaoFind()
    End Sub

    ''' <summary>
    ''' Reads the selected TEXT entities into NameS. Returns True when text was found and applied,
    ''' and False when the selection was cancelled or empty.
    ''' </summary>
    Private Shared Function BianHaoFind() As Boolean
        Dim nIsFound As Boolean = False
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim filterlist(0) As TypedValue
            filterlist(0) = New TypedValue(DxfCode.Start, "TEXT")
            Dim filter As New SelectionFilter(filterlist)
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(filter)
            Dim s1 As String
            If acSSPrompt.Status = PromptStatus.OK Then
                s1 = ""
                Dim SelSet = acSSPrompt.Value
                For Each item1 As SelectedObject In SelSet
                    Dim N1 As DBText
                    N1 = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                    If IsDBNull(item1) Then
                        nIsFound = True
                        GoTo Finish
                    End If
                    ' Texts are joined in selection order with a space between them, then trimmed,
                    ' so the regex modes below see one combined string.
                    s1 = s1 + N1.TextString + " "
                    N1.UpgradeOpen()
                Next
                s1 = s1.Trim()
                If s1 <> "" Then
                    ' HeightS(3) picks the mode: 0 copies the whole text into NameS(3), 1 extracts
                    ' a number for NameS(4), and 2 extracts both a name and a size. Any other
                    ' value changes nothing, but nIsFound is still True.
                    If HeightS(3) = 0 Then
                        If NameS(3) IsNot Nothing Then
                            NameS(3).Text = s1
                        End If
                    ElseIf HeightS(3) = 1 Then
                        ' Takes the first run of two or three digits. For "KL1 300x600" that is
                        ' "300", since the lone "1" is too short.
                        If System.Text.RegularExpressions.Regex.IsMatch(s1, "\d{2,3}") Then
                            Dim M2 = System.Text.RegularExpressions.Regex.Match(s1, "\d{2,3}")
                            If NameS(4) IsNot Nothing Then
                                NameS(4).Text = M2.Value
                            End If
                        End If
                    ElseIf HeightS(3) = 2 Then
                        ' Matches the first token containing an L, such as "KL1" in "KL1 300x600".
                        ' That token is blanked out before the size search so its digits cannot be
                        ' taken as the size.
                        Dim A1 As String = "(\d|\w)*L(\d|\w|-)*"
                        If System.Text.RegularExpressions.Regex.IsMatch(s1, A1) Then
                            Dim M2 = System.Text.RegularExpressions.Regex.Match(s1, A1)
                            Dim r As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(A1)
                            s1 = r.Replace(s1, " ", 1)
                            If NameS(3) IsNot Nothing Then
                                NameS(3).Text = M2.Value
                            End If
                        End If
                        ' Uses the second number of the first AxB, Ax*B or AXB pair. "300x600"
                        ' puts "600" into NameS(4).
                        A1 = "(?<A>\d+)[xX*](?<B>\d+)"
                        If System.Text.RegularExpressions.Regex.IsMatch(s1, A1) Then
                            Dim M2 = System.Text.RegularExpressions.Regex.Match(s1, A1)
                            If NameS(4) IsNot Nothing Then
                                NameS(4).Text = M2.Groups("B").Value
                            End If
                        End If
                    End If
                    nIsFound = True
                Else
                    nIsFound = False
                End If
            Else
                nIsFound = False
            End If
        End Using
Finish:
        ' Runs on every path, including cancellation, so the callback fires once per read whether
        ' or not text was found.
        If MBDATACLASS.isLian IsNot Nothing Then
            MBDATACLASS.isLian.Invoke(Nothing, Nothing)
            MBDATACLASS.isLian = Nothing
        End If
        Return nIsFound
    End Function


    <CommandMethod("MBTOOLWRALLAA")>
    Public Shared Sub DrawPointBoundary1()
        Call AddLayer(Layer)
        ' Keeps drawing outlines of kind 0 until PointInData returns False, which happens when no
        ' point at all is picked. The next two commands do the same for kinds 1 and 2.
        Do
        Loop While (PointInData(0))
    End Sub


    <CommandMethod("MBTOOLWRALLAB")>
    Public Shared Sub DrawPointBoundary2()
        Call AddLayer(Layer)
        Do
        Loop While (PointInData(1))
    End Sub


    <CommandMethod("MBTOOLWRALLAC")>
    Public Shared Sub DrawPointBoundary3()
        Call AddLayer(Layer)
        Do
        Loop While (PointInData(2))
    End Sub


    <CommandMethod("MBTOOLWRALLBA")>
    Public Shared Sub DrawLineBoundary1()
        Call AddLayer(Layer)
        Do
        Loop While (LineInData(0))
    End Sub


    <CommandMethod("MBTOOLWRALLBB")>
    Public Shared Sub DrawLineBoundary2()
        Call AddLayer(Layer)
        Do
        Loop While (LineInData(1))
    End Sub


    <CommandMethod("MBTOOLWRALLBC")>
    Public Shared Sub DrawLineBoundary3()
        Call AddLayer(Layer)
        Do
        Loop While (LineInData(2))
    End Sub


    ''' <summary>
    ''' Collects vertices with PolyLineJig and adds one closed polyline to model space. Returns
    ''' False only when no vertex was picked, which ends the calling loop.
    ''' </summary>
    Public Shared Function PointInData(ByVal md As Integer) As Boolean
        Dim ACSS = 文档.Editor.CurrentUserCoordinateSystem
        Dim Jig1 As New PolyLineJig(ACSS, 20, 1, False, "指定边界点")
        Dim QX1 As Boolean = True
        ' Each accepted drag fixes the current point and adds a new rubber-band vertex. Any other
        ' status ends input and drops that trailing vertex.
        While QX1
            Dim r = 文档.Editor.Drag(Jig1)
            If r.Status = PromptStatus.OK Then
                Jig1.AddDummyVertex()
            Else
                QX1 = False
                Jig1.RemoveDummyVertex()
            End If
        End While
        Dim ps1 As List(Of Double()) = Jig1.GetPointS()
        If ps1.Count = 0 Then
            Return (False)
        End If
        ' With one or two points no outline is drawn but True is still returned, so the command
        ' simply starts a new outline.
        If ps1.Count > 2 Then
            Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
                Dim AcBT As BlockTable
                Dim AcBTR As BlockTableRecord
                ' md selects both the name box and the height, so NameS and HeightS must be filled
                ' for that index before drawing.
                Dim Pline1 As Polyline = CreatePolyline(RaiseNO(NameS(md).Text), HeightS(md), md, ps1.Select(Function(kp) New Point2d(kp(0), kp(1))).ToArray)
                Pline1.Closed = True
                Pline1.Layer = Layer
                AcBT = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                AcBTR = acTrans.GetObject(AcBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                AcBTR.AppendEntity(Pline1)
                acTrans.AddNewlyCreatedDBObject(Pline1, True)
                acTrans.Commit()
            End Using
        End If

        Return True
    End Function

    Public Shared Function LineInData(ByVal md As Integer) As Boolean
        ' Returns False when no start point is given, which ends the command loop. A cancelled
        ' second point still returns True and the prompt repeats.
        Dim ResultCOM = COM_GetPoint("" & vbLf & "指定起点 ")
        If ResultCOM Is Nothing Then
            Return (False)
        End If
        Dim pt1 As New Point3d(ResultCOM(0), ResultCOM(1), 0)
        Dim J1 As New MBLineJaoXianJig(pt1)
        Dim tPointRE2 = 文档.Editor.Drag(J1)
        If tPointRE2.Status = PromptStatus.OK Then
            Dim ptt2 = J1.outPt '第二点

            ' Normalises the two corners into a rectangle. For example, (100,50) and (20,80) give
            ' x from 20 to 100 and y from 50 to 80.
            Dim minx1 As Double = Math.Min(pt1.X, ptt2.X)
            Dim miny1 As Double = Math.Min(pt1.Y, ptt2.Y)
            Dim maxx1 As Double = Math.Max(pt1.X, ptt2.X)
            Dim maxy1 As Double = Math.Max(pt1.Y, ptt2.Y)

            Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
                Dim AcBT As BlockTable
                AcBT = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim AcBTR As BlockTableRecord
                AcBTR = acTrans.GetObject(AcBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' Finds tagged outlines that cross the rectangle, so their areas can be cut out of
                ' the new outline.
                Dim plns1 As List(Of Polyline) = GetBoxObj(acTrans, New Point2d(minx1, miny1), New Point2d(maxx1, maxy1))
                ' This rectangle is only a template for the region and properties. It is disposed
                ' at the end because it is never added to the drawing.
                Using Pline1 As Polyline = CreatePolyline(RaiseNO(NameS(md).Text), HeightS(md), md, {New Point2d(minx1, miny1), New Point2d(minx1, maxy1), New Point2d(maxx1, maxy1), New Point2d(maxx1, miny1)})
                    Dim Ar As Region = GetRegion(Pline1)
                    If Ar IsNot Nothing Then
                        For Each pl2 In plns1
                            Dim pl2r As Region = GetRegion(pl2)
                            If pl2r IsNot Nothing Then
                                Ar.BooleanOperation(BooleanOperationType.BoolSubtract, pl2r)
                            End If
                        Next
                        ' The region left after every subtraction is turned back into polylines,
                        ' so one rectangle can produce several separate pieces.
                        plns1 = CreatePolyline(Pline1, Ar)
                        If plns1 IsNot Nothing Then
                            For Each pl2 As Polyline In plns1
                                ' Slivers under 0.0002 square units left by the subtraction are
                                ' dropped rather than drawn.
                                If pl2.Area < 0.0002 Then
                                    Continue For
                                End If
                                pl2.Layer = Layer
                                AcBTR.AppendEntity(pl2)
                                acTrans.AddNewlyCreatedDBObject(pl2, True)
                            Next
                        End If
                    End If
                End Using
                acTrans.Commit()
            End Using
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the "fenvilix"-tagged polylines crossing the window whose second XData item is 30.
    ''' </summary>
    Private Shared Function GetBoxObj(ByVal acTrans As Transaction, ByVal minP As Point2d, ByVal maxP As Point2d) As List(Of Polyline)
        Dim minP1 As New Point3d(minP.X, minP.Y, 0)
        Dim maxP1 As New Point3d(maxP.X, maxP.Y, 0)
        Dim filterlist(1) As TypedValue
        filterlist(0) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
        filterlist(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
        Dim resbuf As ResultBuffer '拾取对象的扩展数据
        Dim acSSPrompt As PromptSelectionResult
        Dim SelSet As SelectionSet

        ' Crossing-window selection only sees objects on screen, so the view is zoomed to the
        ' window plus 100 units on each side first and restored afterwards.
        ZoomStart(New Point2d(minP.X - 100, minP.Y - 100), New Point2d(maxP.X + 100, maxP.Y + 100))
        acSSPrompt = 文档.Editor.SelectCrossingWindow(minP1, maxP1, New SelectionFilter(filterlist))
        ZoomEnd()

        Dim List1 As New List(Of Polyline)
        SelSet = acSSPrompt.Value
        '遍历选择集

        If acSSPrompt.Status = PromptStatus.OK Then
            For Each item1 As SelectedObject In SelSet
                If IsDBNull(item1) Then
                    Continue For
                End If
                Dim NPolyline As Polyline = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                resbuf = NPolyline.GetXDataForApplication("fenvilix")
                If resbuf(1).Value = 30 Then
                    List1.Add(NPolyline)
                End If
            Next
        End If
        Return List1
    End Function

    <CommandMethod("MBTOOLWRALLD")>
    Public Sub MBTOOLWRALLD()
        Dim 墙柱List As New List(Of MBDATA)
        Dim 板List As New List(Of MBDATA)
        Dim 梁List As New List(Of MBDATA)
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim filterlist(1) As TypedValue
            filterlist(0) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            filterlist(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(New SelectionFilter(filterlist))
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim SelSet = acSSPrompt.Value
                For Each item1 As SelectedObject In SelSet
                    If IsDBNull(item1) Then
                        Continue For
                    End If
                    Dim ent As Entity = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                    If TypeOf ent Is Polyline AndAlso ent.XData(1).Value = 30 Then
                        Dim MD1 As New MBDATA(ent)

                        If MD1.ID = 0 Then
                            墙柱List.Add(MD1)
                        ElseIf MD1.ID = 1 Then
                            板List.Add(MD1)
                        ElseIf MD1.ID = 2 Then
                            梁List.Add(MD1)
                        End If
                    End If
                Next
            End If
        End Using


        ' Each wall/column pair is visited once (J starts after I). Beams and slabs are then each
        ' paired with every wall/column, beams once with each other beam, and slabs with every
        ' beam. Slabs are never paired with each other.
        For I1 = 0 To 墙柱List.Count - 1
            For J1 = I1 + 1 To 墙柱List.Count - 1
                墙柱List(I1).PickLine1(墙柱List(J1))
            Next
        Next

        For I1 = 0 To 梁List.Count - 1
            For J1 = 0 To 墙柱List.Count - 1
                梁List(I1).PickLine1(墙柱List(J1))
            Next
        Next

        For I1 = 0 To 板List.Count - 1
            For J1 = 0 To 墙柱List.Count - 1
                板List(I1).PickLine1(墙柱List(J1))
            Next
        Next

        For I1 = 0 To 梁List.Count - 1
            For J1 = I1 + 1 To 梁List.Count - 1
                梁List(I1).PickLine1(梁List(J1))
            Next
        Next

        For I1 = 0 To 板List.Count - 1
            For J1 = 0 To 梁List.Count - 1
                板List(I1).PickLine1(梁List(J1))
            Next
        Next

        ' FileMode.Create overwrites any earlier file. Records go in the order walls/columns,
        ' beams, then slabs, each as Name:Text1.
        Dim fs As FileStream = New FileStream(GetDLLPath() & "/embfile.mb", FileMode.Create)
        Try
            For I1 = 0 To 墙柱List.Count - 1
                WriteRecord(fs, 墙柱List(I1).Name & ":" & 墙柱List(I1).Text1)
            Next
            For I1 = 0 To 梁List.Count - 1
                WriteRecord(fs, 梁List(I1).Name & ":" & 梁List(I1).Text1)
            Next
            For I1 = 0 To 板List.Count - 1
                WriteRecord(fs, 板List(I1).Name & ":" & 板List(I1).Text1)
            Next
        Finally
            fs.Close()
        End Try
    End Sub

    Private Sub WriteRecord(ByVal f As FileStream, ByRef txt As String)
        ' The text is encoded as UTF-16 little-endian, so "A" gives bytes 65,0.
        Dim k() As Byte = System.Text.Encoding.Unicode.GetBytes(txt)
        Dim l As Integer = k.Length
        For i As Integer = 0 To l - 1
            ' Each byte is replaced by 255 minus itself, so 65,0 becomes 190,255.
            k(i) = 255 - k(i)
        Next
        ' Only the first two bytes of the Int32 length are written as a prefix. On a little-endian
        ' machine a length of 2 gives bytes 2,0.
        f.Write(BitConverter.GetBytes(l), 0, 2)
        f.Write(k, 0, l)
    End Sub

    <CommandMethod("MBTOOLWRALLGG")>
    Public Shared Sub ShowVolumeReport()
        Dim 墙柱体积 As Double, 板体积 As Double, 梁体积 As Double, s1 As String, ID1 As Integer = 0
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim filterlist(1) As TypedValue
            filterlist(0) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            filterlist(1) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(New SelectionFilter(filterlist))
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim SelSet = acSSPrompt.Value
                For Each item1 As SelectedObject In SelSet
                    If IsDBNull(item1) Then
                        Continue For
                    End If
                    Dim ent As Entity = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                    If TypeOf ent Is Polyline AndAlso ent.XData(1).Value = 30 Then
                        Dim PL1 As Polyline = ent
                        Dim MD1 As New MBDATA(ent)
                        ID1 = ID1 + 1
                        Dim gdgd As Double = MD1.Height
                        gdgd = gdgd / 1000
                        ' Area is divided by 1,000,000 and rounded to 3 decimals, and height is
                        ' divided by 1000, matching the cubic-metre label. Area 2,000,000 with
                        ' height 3000 adds 2.0 × 3.0 = 6.0.
                        Dim mj As Double = Math.Round(PL1.Area / 1000000, 3)

                        If MD1.ID = 0 Then
                            墙柱体积 = 墙柱体积 + mj * gdgd
                        ElseIf MD1.ID = 1 Then
                            板体积 = 板体积 + mj * gdgd
                        ElseIf MD1.ID = 2 Then
                            梁体积 = 梁体积 + mj * gdgd
                        End If
                    End If
                Next
            End If
        End Using
        ' Nothing is shown when every total is zero, so an empty or cancelled selection gives no
        ' message.
        If 墙柱体积 <= 0 AndAlso 板体积 <= 0 AndAlso 梁体积 <= 0 Then Exit Sub
        墙柱体积 = Math.Round(墙柱体积, 3)
        梁体积 = Math.Round(梁体积, 3)
        板体积 = Math.Round(板体积, 3)
        s1 = ID1 & "个构件体积(单位：立方米)" & vbCrLf
        If 墙柱体积 > 0 Then
            s1 = s1 & "墙柱：" & 墙柱体积 & vbCrLf
        End If
        If 梁体积 > 0 Then
            s1 = s1 & "梁：" & 梁体积 & vbCrLf
        End If
        If 板体积 > 0 Then
            s1 = s1 & "板：" & 板体积 & vbCrLf
        End If
        s1 = s1 & "总计：" & (板体积 + 梁体积 + 墙柱体积) & vbCrLf
        MsgBox(s1, MsgBoxStyle.OkOnly, "体积")
    End Sub

    <CommandMethod("EMBLineToSolid")>
    Public Sub MBLineToSolid()
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim AcBT As BlockTable = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim AcBTR As BlockTableRecord
            AcBTR = acTrans.GetObject(AcBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            ' The filter accepts either an LWPOLYLINE carrying "fenvilix" XData or any entity with
            ' the AcDb3dSolid subclass.
            Dim filterlist(6) As TypedValue
            filterlist(0) = New TypedValue(DxfCode.Operator, "<or")
            filterlist(1) = New TypedValue(DxfCode.Operator, "<and")
            filterlist(2) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            filterlist(3) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
            filterlist(4) = New TypedValue(DxfCode.Operator, "and>")
            filterlist(5) = New TypedValue(DxfCode.Subclass, "AcDb3dSolid")
            filterlist(6) = New TypedValue(DxfCode.Operator, "or>")
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection(New SelectionFilter(filterlist))
            If acSSPrompt.Status = PromptStatus.OK Then
                Dim SelSet = acSSPrompt.Value
                For Each item1 As SelectedObject In SelSet
                    If IsDBNull(item1) Then
                        Continue For
                    End If
                    Dim ent As Entity = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                    If TypeOf ent Is Polyline AndAlso ent.XData IsNot Nothing Then
                        Dim rb As ResultBuffer = ent.GetXDataForApplication("fenvilix")
                        If rb IsNot Nothing AndAlso ent.XData(1).Value = 30 Then
                            Dim R1 As Region = GetRegion(ent)
                            If R1 IsNot Nothing Then
                                Dim s3d As New Solid3d
                                ' The negative height extrudes opposite to the region normal. The
                                ' solid goes on the outline's layer.
                                s3d.Extrude(R1, -New MBDATA(ent).Height, 0)
                                s3d.Layer = ent.Layer
                                AcBTR.AppendEntity(s3d)
                                acTrans.AddNewlyCreatedDBObject(s3d, True)
                            End If
                        End If
                    ElseIf TypeOf ent Is Solid3d Then
                        ent.UpgradeOpen()
                        ent.Erase()
                    End If
                Next
            End If
            acTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Erases selected hatches, 2D solids and rotated or aligned dimensions. Every other selected
    ''' entity gets ColorIndex 0, and polylines also get all vertex widths set to zero.
    ''' </summary>
    <CommandMethod("MBTOOLWRALLHH")>
    Public Shared Sub ResetEntities()
        Using acTrans As Transaction = 数据库.TransactionManager.StartTransaction
            Dim AcBT As BlockTable
            AcBT = acTrans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim AcBTR As BlockTableRecord
            AcBTR = acTrans.GetObject(AcBT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim acSSPrompt As PromptSelectionResult = 文档.Editor.GetSelection
            If acSSPrompt.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            Dim SelSet = acSSPrompt.Value
            For Each item1 As SelectedObject In SelSet
                Dim item2 As Entity = acTrans.GetObject(item1.ObjectId, OpenMode.ForRead)
                If IsDBNull(item1) Then
                    Exit Sub
                End If
                If TypeOf item2 Is Hatch Then
                    item2.UpgradeOpen()
                    item2.Erase()
                ElseIf TypeOf item2 Is Solid Then
                    item2.UpgradeOpen()
                    item2.Erase()
                ElseIf TypeOf item2 Is RotatedDimension Then
                    item2.UpgradeOpen()
                    item2.Erase()
                ElseIf TypeOf item2 Is AlignedDimension Then
                    item2.UpgradeOpen()
                    item2.Erase()
                Else
                    item2.UpgradeOpen()
                    If TypeOf item2 Is Polyline Then
                        Dim pl As Polyline = item2
                        ' Both start and end width are cleared at every vertex, so no segment
                        ' keeps a width.
                        For J1 = 0 To pl.NumberOfVertices - 1
                            pl.SetStartWidthAt(J1, 0)
                            pl.SetEndWidthAt(J1, 0)
                        Next
                        item2.ColorIndex = 0
                    Else
                        item2.ColorIndex = 0
                    End If
                End If
            Next
            acTrans.Commit()
        End Using
    End Sub
End Class
