' Layer commands for the active drawing: a palette host, plus commands that turn layers off or on,
' lock and unlock them, explode lightweight polylines on one chosen layer, and draw or label
' areas. Selection-driven commands first collect layer names or entities inside a transaction.
' They then apply changes either to LayerTableRecords in that same transaction or through the COM
' document's Layers collection after it closes. The shared field 分解图层 must hold a layer name
' before LayersExplodeAll will act. The on/off and lock commands end with a beep.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD

Imports System.Windows.Forms

Public Class 图层操作


    ''' <summary>
    ''' Shared across calls and created at most once, so repeated ADDLAYERMANAGE calls reuse one
    ''' palette set instead of stacking new ones.
    ''' </summary>
    Public Shared 图层管理面板 As Autodesk.AutoCAD.Windows.PaletteSet = Nothing


    ''' <summary>
    ''' Layer name that LayersExplodeAll filters on; the empty string means no layer is set, and
    ''' that command then only shows an alert.
    ''' </summary>
    Public Shared 分解图层 As String = ""

    <CommandMethod("ADDLAYERMANAGE")> _
    Public Sub 显示面板()


        ' The first call builds and sizes the palette and adds the 图层管理 control under the "人防面板"
        ' tab; later calls only make the existing palette visible again.
        If 图层管理面板 Is Nothing Then
            图层管理面板 = New Autodesk.AutoCAD.Windows.PaletteSet("图层管理")
            图层管理面板.Visible = True
            图层管理面板.Style = Autodesk.AutoCAD.Windows.PaletteSetStyles.ShowCloseButton
            图层管理面板.Location = New System.Drawing.Point(50, 150)
            图层管理面板.Dock = Autodesk.AutoCAD.Windows.DockSides.None
            图层管理面板.MinimumSize = New System.Drawing.Size(180, 300)

            图层管理面板.Size = New System.Drawing.Size(180, 300)

            图层管理面板.Add("人防面板", New 图层管理())
        Else
            图层管理面板.Visible = True
        End If

    End Sub

    <CommandMethod("SelectLayersHideAll")> _
Public Shared Sub 选择要隐藏的图层()
        Dim lstLayers As New List(Of String)
        Dim psr As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = _
            编辑.GetSelection()
        If psr.Status = PromptStatus.OK Then
            Dim sst As SelectionSet = psr.Value
            Using tr As Transaction = 数据库.TransactionManager.StartTransaction()
                For Each so As SelectedObject In sst
                    If Not IsDBNull(so) Then
                        Dim ent As Entity = tr.GetObject(so.ObjectId, OpenMode.ForRead)
                        If Not IsDBNull(ent) Then
                            Dim strLyrName As String = ent.Layer
                            ' The layer names act as a seen-set, so each layer record is opened
                            ' for write and switched off once, even when many selected entities
                            ' share a layer.
                            If Not lstLayers.Contains(strLyrName) Then
                                Dim ltbrec As LayerTableRecord = ent.LayerId.GetObject(OpenMode.ForWrite)
                                ltbrec.IsOff = True
                                lstLayers.Add(strLyrName)
                            End If
                        End If
                    End If
                Next

                ' The commit makes the IsOff changes persist; without it, disposing the
                ' transaction rolls them back.
                tr.Commit()
            End Using
        End If
        Beep()
    End Sub

    <CommandMethod("SelectLayersShowAll")> _
    Public Shared Sub 只显示选择的图层()
        Dim lstLayers As New List(Of String)
        Dim psr As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = _
            编辑.GetSelection()
        If psr.Status = PromptStatus.OK Then
            Dim sst As SelectionSet = psr.Value
            Using tr As Transaction = 数据库.TransactionManager.StartTransaction()
                For Each so As SelectedObject In sst
                    If Not IsDBNull(so) Then
                        Dim ent As Entity = tr.GetObject(so.ObjectId, OpenMode.ForRead)
                        If Not IsDBNull(ent) Then
                            ' Duplicates can enter the list here, which is harmless because it is
                            ' only tested with Contains below.
                            lstLayers.Add(ent.Layer)
                        End If
                    End If
                Next
            End Using
            If lstLayers.Count > 0 Then
                ' Walks every layer by index and sets LayerOn to whether its name was among the
                ' selected entities' layers. For example, if the selection held entities on A and
                ' B and the drawing has A, B and C, then only C ends up off.
                For i As Integer = 0 To COM_Document.LayerS.Count - 1
                    Dim strLayerName As String = COM_Document.LayerS.Item(i).Name
                    If lstLayers.Contains(strLayerName) Then
                        COM_Document.LayerS.Item(i).LayerOn = True
                    Else
                        COM_Document.LayerS.Item(i).LayerOn = False
                    End If
                Next
            End If
        End If
        Beep()

    End Sub

    <CommandMethod("LayersHideAll")> _
    Public Shared Sub 显示所有图层()
        ' Turns every layer on, whatever the command name suggests.
        For Each C As Object In COM_Document.LayerS
            C.LayerOn = True
        Next
        Beep()
    End Sub

    <CommandMethod("SelectLayersUnlockAll")> _
Public Shared Sub 选择要锁定的图层()
        Dim lstLayers As New List(Of String)
        Dim psr As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = _
            编辑.GetSelection()
        If psr.Status = PromptStatus.OK Then
            Dim sst As SelectionSet = psr.Value
            Using tr As Transaction = 数据库.TransactionManager.StartTransaction()
                For Each so As SelectedObject In sst
                    If Not IsDBNull(so) Then
                        Dim ent As Entity = tr.GetObject(so.ObjectId, OpenMode.ForRead)
                        If Not IsDBNull(ent) Then
                            lstLayers.Add(ent.Layer)
                        End If
                    End If
                Next
            End Using
            If lstLayers.Count > 0 Then
                ' Despite the command name, each selected entity's layer is locked by name through
                ' the COM Layers collection.
                For Each i As String In lstLayers
                    COM_Document.LayerS.Item(i).Lock = True
                Next
            End If
        End If
        Beep()
    End Sub

    <CommandMethod("LayersUnlockAll")> _
    Public Shared Sub 解锁所有图层()
        For Each C As Object In COM_Document.LayerS
            ' Clears the lock flag on every layer in the drawing.
            C.Lock = False
        Next
        Beep()
    End Sub

    <CommandMethod("LayersExplodeAll")> _
   Public Shared Sub 分解图层对象()
        If 分解图层 <> "" Then

            ' Declaring values(1) gives two slots, so the filter matches only LWPOLYLINE entities
            ' that also lie on the layer named in 分解图层.
            Dim values(1) As TypedValue
            values.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 0)
            values.SetValue(New TypedValue(DxfCode.LayerName, 分解图层), 1)
            Dim filList As New SelectionFilter(values)
            Dim lstEntity As New List(Of Entity)
            Dim psr As Autodesk.AutoCAD.EditorInput.PromptSelectionResult = 编辑.GetSelection(filList)

            If psr.Status = PromptStatus.OK Then
                Dim sst As SelectionSet = psr.Value
                Using tr As Transaction = 数据库.TransactionManager.StartTransaction()
                    For Each so As SelectedObject In sst
                        If Not IsDBNull(so) Then
                            Dim ent As Entity = tr.GetObject(so.ObjectId, OpenMode.ForRead)
                            ' Entities are gathered while the transaction is open and are handed
                            ' to 分解对象 one by one after it is disposed.
                            lstEntity.Add(ent)
                        End If
                    Next
                End Using
                For Each entm As Entity In lstEntity
                    分解对象(entm)
                Next


            End If
            Beep()
        Else
            Module1.ShowAlertDialog("没有设置图层")
        End If

    End Sub

    <CommandMethod("LayersExplodeArea")> _
    Public Shared Sub 绘制面积边线()

        Using tr As Transaction = 数据库.TransactionManager.StartTransaction()
            ' Ensures the area-boundary layer exists and makes it current, so that the polyline
            ' started below lands on it.
            LayerTools.AddLayer("E计算_面积边线")
            LayerTools.SetCurrentLayer("E计算_面积边线")
            tr.Commit()
        End Using
        ' Sets the default polyline width to 50 before the interactive pline command begins.
        SetSystemVariable("PLINEWID", 50)
        Command("pline")
    End Sub

    <CommandMethod("LayersExplodeAreaPoint")> _
    Public Shared Sub 标注面积()
        ' The LISP script uses {0} and {1} as placeholders for the picked X and Y, filled by
        ' String.Format. Any literal brace added to the script would therefore have to be doubled.
        Dim text1 As String = "(command ""bpoly""  '({0} {1} 0)  """")"

        text1 += vbNewLine + "(setq en (entlast) ep (cdr (assoc 0 (entget en))))"
        ' The steps run only when bpoly produced a new entity and that entity is an LWPOLYLINE or
        ' a REGION.
        text1 += vbNewLine + "(if (and (/= en nil)(or (= ep ""LWPOLYLINE"")(= ep ""REGION"")))"
        text1 += vbNewLine + "(progn"
        text1 += vbNewLine + "(command ""area"" ""o"" en)"
        text1 += vbNewLine + "(setq aa (getvar ""area""))"
        text1 += vbNewLine + "(redraw en 3)"
        ' The temporary boundary is deleted once its area has been read, so only the text label
        ' stays in the drawing.
        text1 += vbNewLine + "(entdel en)"

        text1 += vbNewLine + "(setq tx (strcat (rtos (/ aa 1000000) 2 2) ""m"" (chr 92) ""u+00B2"" ))"
        text1 += vbNewLine + "(E_AddText '({0} {1} 0) tx  400 0 1)"
        text1 += vbNewLine + "))"
        Dim ptr = COM_GetPoint("指定区域内一点:")
        ' COM_GetPoint returns Nothing when no point is given, and the command then stops without
        ' running the script.
        If ptr Is Nothing Then Exit Sub
        Command(String.Format(text1, ptr(0), ptr(1)))
    End Sub



End Class
