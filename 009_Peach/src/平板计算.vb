' Shared routines read a user selection of lines, single-line text, polylines, dimensions and
' attributed blocks from the active drawing, turn it into sorted grid coordinates, and append
' calculated bar lines or texts to model space. The selection routines follow one path. They
' filter the pick and open each object for write. The first long skewed line sets a rotation, and
' every line is rotated into an axis-aligned frame. Near-equal coordinates are merged with
' Distinct, then geometry and counts are computed, rotated back and tagged with XData, and the
' consumed polylines and texts are erased before the commit. Spacing input comes from the shared
' OddsBet fields and the shared 板属性 object, and each run overwrites their Count1 and Count2.
' PropertyGrid must be assigned before any routine that numbers a result, because its
' SelectedObject is set there; 分步筋 reads picked points instead of a selection and writes only
' texts.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput


Public Class 平板计算


    ''' <summary>
    ''' Grid showing 板属性; each numbering path reassigns SelectedObject after RaiseNO has been handed
    ''' 板属性.编号, so the grid reflects the settings after that call.
    ''' </summary>
    Public Shared PropertyGrid As System.Windows.Forms.PropertyGrid
    ''' <summary>
    ''' Single settings instance read by every routine for 保护层, 底筋锚入, 起步距, 字高, the hook strings, the
    ''' rule enums and the 取整 method; GJxdata can write 接头类型 back into it.
    ''' </summary>
    Public Shared 板属性 As New 板属性
    Public Shared IsSet As Boolean = True
    ''' <summary>
    ''' Spacing data for the bar drawn along X; 底筋, 盖筋2 and 分步筋 overwrite its counts in place, and
    ''' because the field is shared the values remain until the next run.
    ''' </summary>
    Public Shared DJ_Xjj As OddsBet
    ''' <summary>
    ''' Spacing data for the bar drawn along Y, filled the same way as DJ_Xjj.
    ''' </summary>
    Public Shared DJ_Yjj As OddsBet
    ''' <summary>
    ''' Spacing data used by 盖筋 and 底筋单向; its Count1 and Count2 are set from the quantity summed
    ''' over every picked base line.
    ''' </summary>
    Public Shared GjLabel As OddsBet

    ''' <summary>
    ''' Draws one bar along X and one along Y across a rectangular grid of support lines. It returns
    ''' False only when the selection prompt is not OK; an OK selection with too few lines still
    ''' commits and returns True without drawing anything.
    ''' </summary>
    Public Shared Function 底筋() As Boolean

        Using Tr As Transaction = 数据库.TransactionManager.StartTransaction
            '选择底筋

            Dim Filter As SelectionFilter, Res As PromptSelectionResult
            ' The entity types sit between "<or" and "or>", so the pick accepts any one of them;
            ' the array length must equal the number of TypedValues placed in it.
            Dim values(6 - 1) As TypedValue
            values(0) = New TypedValue(DxfCode.Operator, "<or")
            values(1) = New TypedValue(DxfCode.Start, "LINE")
            values(2) = New TypedValue(DxfCode.Start, "TEXT")
            values(3) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            values(4) = New TypedValue(DxfCode.Start, "INSERT")
            values(5) = New TypedValue(DxfCode.Operator, "or>")
            Filter = New SelectionFilter(values)
            Res = 文档.Editor.GetSelection(Filter)

            If Res.Status = PromptStatus.OK Then
                Dim set_r As SelectionSet = Res.Value

                Dim lines As New List(Of X_LineD)
                Dim ps As New List(Of Polyline)
                Dim texts As New List(Of DBText)
                Dim db_Label As New 底筋标注

                Dim strNO As String = ""
                Dim 方向角度 As Double = 0

                Dim 是第一根 As Boolean = True
                Dim 原点 As Point3d

                For Each uid As SelectedObject In set_r
                    If IsDBNull(uid) = False Then
                        ' Every object is opened for write because the polylines and texts
                        ' collected here are erased later in the same transaction.
                        Dim Obj As Entity = Tr.GetObject(uid.ObjectId, OpenMode.ForWrite)
                        If TypeOf (Obj) Is Line Then
                            ' Lines carrying XData for "fenvilix" are skipped, so lines tagged
                            ' with that application name are not read back as grid lines.
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                Dim L As Line = CType(Obj, Line)
                                ' Lines of length 300 or less are ignored entirely, both as grid
                                ' lines and when choosing the frame.
                                If NewModule.GetDbLineLength(L) > 300 Then
                                    ' The first long line decides the frame. If its X delta or Y
                                    ' delta is under 30, it counts as axis-aligned and 方向角度 stays
                                    ' 0. Otherwise its angle and start point become the rotation
                                    ' and origin for it and for every later line.
                                    If 是第一根 = True Then
                                        If Math.Abs(L.StartPoint.X - L.EndPoint.X) < 30 Or
                                            Math.Abs(L.StartPoint.Y - L.EndPoint.Y) < 30 Then
                                        Else
                                            方向角度 = L.Angle
                                            原点 = L.StartPoint
                                        End If

                                        是第一根 = False
                                    End If

                                    ' Lines are stored rotated by -方向角度 about 原点, which makes a
                                    ' skewed grid axis aligned; the new bars are rotated back by
                                    ' +方向角度 before they are drawn.
                                    If 方向角度 = 0 Then
                                        lines.Add(New X_LineD(L))
                                    Else
                                        lines.Add(New X_LineD(L).Rotation(原点, -方向角度))
                                    End If
                                End If
                            End If
                        ElseIf TypeOf (Obj) Is DBText Then
                            Dim dbt As DBText = Obj
                            Dim strC As String = dbt.TextString
                            ' Text starting with "#" supplies the result number as the text after
                            ' the "#". Only the first such text is kept, and it is neither passed
                            ' to db_Label nor erased.
                            If strC.StartsWith("#") Then
                                If strNO = "" Then
                                    strNO = strC.Substring(1)
                                End If
                            Else
                                ' Every other text feeds db_Label and is erased once the bars are
                                ' drawn.
                                db_Label.Add(dbt, 板属性)
                                texts.Add(dbt)
                            End If
                        ElseIf TypeOf (Obj) Is Polyline Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                ps.Add(CType(Obj, Polyline))
                            End If
                        ElseIf TypeOf (Obj) Is BlockReference Then
                            Dim blk As BlockReference = Obj
                            Dim ac As AttributeCollection = blk.AttributeCollection
                            ' Only blocks with exactly one attribute contribute, through that
                            ' attribute's text; the block reference itself is never erased.
                            If ac.Count = 1 Then
                                Dim attRef As AttributeReference = Tr.GetObject(ac(0), OpenMode.ForRead)
                                db_Label.Add(attRef.TextString, 板属性)
                            End If
                        End If
                    End If
                Next


                ' With no qualifying lines the transaction is still committed, although nothing
                ' was changed.
                If lines.Count > 0 Then

                    Dim JJ_x As OddsBet = 平板计算.DJ_Xjj
                    Dim JJ_y As OddsBet = 平板计算.DJ_Yjj
                    ' db_Label receives the frame angle and both spacing objects before the counts
                    ' are written into those objects below.
                    db_Label.SetValue(方向角度, JJ_x, JJ_y)
                    Dim LINES_X As New List(Of Double)
                    Dim LINES_Y As New List(Of Double)
                    Dim L_X As Integer
                    Dim L_Y As Integer
                    ' A line whose X delta is under 50 gives its start X, and one whose Y delta is
                    ' under 50 gives its start Y; any line that is neither is dropped. A slightly
                    ' slanted line is therefore placed by its start point.
                    For i = 0 To lines.Count - 1
                        Dim ln As X_LineD = lines(i)
                        If Math.Abs(ln.StartX - ln.EndX) < 50 Then
                            LINES_X.Add(ln.StartX)
                        ElseIf Math.Abs(ln.StartY - ln.EndY) < 50 Then
                            LINES_Y.Add(ln.StartY)
                        End If
                    Next

                    ' Exact duplicates are dropped and the values sorted ascending, which Distinct
                    ' relies on to keep the largest of each cluster. Distinct then merges values
                    ' lying within 2 of each other.
                    Dim LS_X As List(Of Double) = LINES_X.Distinct.OrderBy(Function(pet) pet).ToList
                    Dim LS_Y = LINES_Y.Distinct.OrderBy(Function(pet) pet).ToList
                    Distinct(LS_X)
                    Distinct(LS_Y)
                    L_X = LS_X.Count
                    L_Y = LS_Y.Count

                    ' At least three distinct values per axis are needed. Each list is then read
                    ' as pairs of lines, so an odd count is padded by duplicating one end value.
                    If L_X > 2 And L_Y > 2 Then
                        ' Padding example: X = 0, 200, 4200, 4400, 8400. The first gap, 200, is
                        ' not larger than the second, 4000, so 8400 is duplicated, giving the
                        ' pairs (0,200), (4200,4400) and (8400,8400). Had the first gap been
                        ' larger, 0 would have been duplicated instead.
                        If L_X Mod 2 > 0 Then
                            If LS_X(1) - LS_X(0) > LS_X(2) - LS_X(1) Then
                                LS_X.Insert(0, LS_X(0))
                            Else
                                LS_X.Add(LS_X.Last)
                            End If
                        End If

                        If L_Y Mod 2 > 0 Then
                            If LS_Y(1) - LS_Y(0) > LS_Y(2) - LS_Y(1) Then
                                LS_Y.Insert(0, LS_Y(0))
                            Else
                                LS_Y.Add(LS_Y.Last)
                            End If
                        End If
                        ' The counts are refreshed after padding. Index 1 and index Count-2 are
                        ' the inner lines of the two outermost pairs.
                        L_X = LS_X.Count : L_Y = LS_Y.Count
                        ' Across the first span, the bar sits at mid-span when there are more than
                        ' four values, and 30% in otherwise. Example: LS_X(1)=200 and LS_X(2)=4200
                        ' give 2200 with six values and 1400 with four.
                        Dim X12 = If(L_X > 4, (LS_X(2) + LS_X(1)) / 2, LS_X(1) + (LS_X(2) - LS_X(1)) * 0.3)
                        Dim Y12 = If(L_Y > 4, (LS_Y(2) + LS_Y(1)) / 2, LS_Y(1) + (LS_Y(2) - LS_Y(1)) * 0.3)
                        ' xBar runs along X between the inner lines of the outer pairs at height
                        ' Y12, and yBar runs along Y at X12; both are extended next.
                        Dim xBar = New X_LineD(LS_X(1), Y12, LS_X(L_X - 2), Y12)
                        Dim yBar = New X_LineD(X12, LS_Y(1), X12, LS_Y(L_Y - 2))
                        ' These are the widths of the outermost pairs; a padded side gives 0.
                        Dim LenW As Double = LS_X(1) - LS_X(0)
                        Dim LenW1 As Double = LS_X(L_X - 1) - LS_X(L_X - 2)
                        Dim LenW2 As Double = LS_Y(1) - LS_Y(0)
                        Dim LenW3 As Double = LS_Y(L_Y - 1) - LS_Y(L_Y - 2)
                        ' A non-zero width is replaced by Val of Eval applied to 板属性.底筋锚入 with "W"
                        ' and that width. A zero width becomes -25, so passing -LenW to Extension
                        ' gives +25 on that side, while an evaluated width is passed negated.
                        LenW = If(LenW = 0, -25, Val(Eval(板属性.底筋锚入, "W", LenW)))
                        LenW1 = If(LenW1 = 0, -25, Val(Eval(板属性.底筋锚入, "W", LenW1)))

                        LenW2 = If(LenW2 = 0, -25, Val(Eval(板属性.底筋锚入, "W", LenW2)))
                        LenW3 = If(LenW3 = 0, -25, Val(Eval(板属性.底筋锚入, "W", LenW3)))
                        ' The total length adds the absolute extensions, so the -25 case does not
                        ' shorten it. The 取整 amount for this total is added to the end-side
                        ' extension only.
                        Dim Lx = xBar.Length + Math.Abs(LenW) + Math.Abs(LenW1)
                        Dim Ly = yBar.Length + Math.Abs(LenW2) + Math.Abs(LenW3)
                        LenW1 += 板属性.取整(1, Lx)
                        LenW3 += 板属性.取整(1, Ly)
                        xBar.Extension(-LenW, LenW1)
                        yBar.Extension(-LenW2, LenW3)

                        ' The bars were built in the rotated frame and are turned back by +方向角度
                        ' about the same origin.
                        If 方向角度 <> 0 Then
                            xBar = xBar.Rotation(原点, 方向角度)
                            yBar = yBar.Rotation(原点, 方向角度)
                        End If

                        ' The bar along X is counted across the Y spans at JJ_x.Rate, and the bar
                        ' along Y across the X spans at JJ_y.Rate. GetNumber sums only the spans
                        ' between pairs.
                        Dim JSL_Y As Integer = GetNumber(LS_Y, JJ_x.Rate)
                        Dim JSL_X As Integer = GetNumber(LS_X, JJ_y.Rate)
                        ' When Value2 is positive, the count is split in two. CInt rounds half to
                        ' even, so 7 gives Count1 4 and Count2 3, while 5 gives 2 and 3.
                        If JSL_Y > 0 And JJ_x.Value2 > 0 Then
                            Dim jsl1 = CInt(JSL_Y / 2)
                            JJ_x.Count1 = jsl1
                            JJ_x.Count2 = JSL_Y - jsl1
                        Else
                            JJ_x.Count1 = JSL_Y
                        End If

                        If JSL_X > 0 And JJ_y.Value2 > 0 Then
                            Dim jsl1 = CInt(JSL_X / 2)
                            JJ_y.Count1 = jsl1
                            JJ_y.Count2 = JSL_X - jsl1
                        Else
                            JJ_y.Count1 = JSL_X
                        End If

                        ' Model space is opened for write so that the new lines can be appended to
                        ' it.
                        Dim pBlockTable As BlockTable = Tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                        Dim pSpaceBlock As BlockTableRecord =
                            Tr.GetObject(pBlockTable.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                        ' Each new line is appended to model space and registered with the
                        ' transaction, so that it is committed along with the other changes.
                        Dim pLine As Line = xBar.Line
                        ' SetDatabaseDefaults applies the drawing's current entity properties; the
                        ' layer is then overridden once both lines exist.
                        pLine.SetDatabaseDefaults()
                        pSpaceBlock.AppendEntity(pLine)
                        Tr.AddNewlyCreatedDBObject(pLine, True)


                        Dim pLine2 As Line = yBar.Line
                        pLine2.SetDatabaseDefaults()
                        pSpaceBlock.AppendEntity(pLine2)
                        Tr.AddNewlyCreatedDBObject(pLine2, True)


                        pLine.Layer = "E计算_板底筋"
                        pLine2.Layer = "E计算_板底筋"

                        ' A number read from a "#" text takes priority. Otherwise RaiseNO produces
                        ' one from 板属性.编号 and the grid is refreshed.
                        Dim strN As String = strNO
                        If strN = "" Then
                            strN = RaiseNO(板属性.编号)

                            平板计算.PropertyGrid.SelectedObject = 板属性
                        End If

                        ' The text-length argument is 70% of the drawn line, so a 4000 line passes
                        ' 2800. Both points are zero here, whereas GJxdata passes the evaluated
                        ' hook values in their Y.
                        pLine.XData = CalSteelLine.SetNewXData(11,
                                                               JJ_x.Text4,
                                                               strN,
                                                               JJ_x.Text3,
                                                               New Point3d(0, 0, 0),
                                                               New Point3d(0, 0, 0),
                                                               GetDbLineLength(pLine) * 0.7,
                                                                New Point3d(板属性.字高, 板属性.字高, 板属性.字高))

                        pLine2.XData = CalSteelLine.SetNewXData(11,
                                                              JJ_y.Text4,
                                                              strN,
                                                              JJ_y.Text3,
                                                              New Point3d(0, 0, 0),
                                                              New Point3d(0, 0, 0),
                                                              GetDbLineLength(pLine2) * 0.7,
                                                              New Point3d(板属性.字高, 板属性.字高, 板属性.字高))


                        ' The consumed polylines and texts are erased only when bars were drawn;
                        ' the selected lines themselves are left in place.
                        For j = 0 To ps.Count - 1
                            ps(j).Erase(True)
                        Next
                        For j = 0 To texts.Count - 1
                            texts(j).Erase(True)
                        Next

                    End If
                End If

                ' Commit runs for every OK selection, including runs that made no bars.
                Tr.Commit()
            Else
                ' Leaving the Using block without Commit disposes the transaction, which aborts
                ' it.
                Return False
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Merges coordinates lying within 2 of each other, keeping the last value of each cluster,
    ''' which is the largest because callers pass sorted lists. The walk starts from the end, and
    ''' each value removes every earlier value within 2 of it.
    ''' </summary>
    Private Shared Sub Distinct(ByRef LS As List(Of Double))
        ' With fewer than two values there is nothing to merge.
        If LS.Count < 2 Then Exit Sub

        ' After each removal, i is stepped back once so that it still points at the kept value;
        ' Next then moves below it.
        For i = LS.Count - 1 To 0 Step -1

            Dim nn = LS(i)
            For j = i - 1 To 0 Step -1
                Dim nn1 = LS(j)
                ' Example: 100, 101, 102, 200 becomes 102, 200. The value 200 removes nothing,
                ' then 102 removes 101 and 100.
                If Math.Abs(nn1 - nn) <= 2 Then
                    LS.RemoveAt(j)
                    i -= 1
                End If
            Next
            ' Once the kept value sits at index 0, nothing lies below it, so the walk ends.
            If i = 0 Then
                Exit For
            End If

        Next

    End Sub
    ''' <summary>
    ''' Sums GetQuantity over the gaps LS(1) to LS(2), LS(3) to LS(4), and so on, using spacing JJ
    ''' and 板属性.起步距. For example, 0, 100, 3100, 3200, 6200, 6300 gives two gaps of 3000, and r=5
    ''' ends the loop.
    ''' </summary>
    Public Shared Function GetNumber(ByVal LS As List(Of Double), ByVal JJ As Integer) As Integer
        Dim JSL As Integer = 0
        For r = 1 To LS.Count - 1 Step 2
            ' The loop stops when r is the last index, since LS(r+1) would then be out of range.
            If r >= LS.Count - 1 Then Exit For

            Dim L = LS(r + 1) - LS(r)
            JSL += GetQuantity(L, JJ, 板属性.起步距)
        Next
        Return JSL
    End Function

    ''' <summary>
    ''' Collects picked start/end pairs as lines. The list is empty if the very first pick is
    ''' cancelled.
    ''' </summary>
    Private Shared Function GetLineS(ByVal duo As Boolean) As List(Of X_LineD)
        Dim LinesV As New List(Of X_LineD)
        ' The lambda returns False when either prompt gives Nothing and otherwise returns duo.
        ' With duo False at most one line is read; with duo True picking repeats until a cancel.
        Dim PickLine = Function()
                           Dim StartPt As Object = COM_GetPoint("拾取布置起点")
                           If StartPt Is Nothing Then Return False
                           Dim EndPt As Object = COM_GetPoint(StartPt, "拾取布置终点")
                           If EndPt Is Nothing Then Return False
                           LinesV.Add(New X_LineD(StartPt, EndPt))
                           Return duo
                       End Function
        ' Do … Loop While runs PickLine at least once, and the body is empty because PickLine does
        ' all the work.
        Do
        Loop While PickLine()
        Return LinesV
    End Function

    ''' <summary>
    ''' Draws one bar across the selected support lines at a picked base line. Each end's extension
    ''' is worked out from db_Label and the 板属性 rules, along with hooks and a text position, and
    ''' bars are counted along every picked base line. Returns False when the selection or the first
    ''' base-line pick is cancelled.
    ''' </summary>
    Public Shared Function 盖筋(ByVal duo As Boolean) As Boolean

        Using Tr As Transaction = 数据库.TransactionManager.StartTransaction

            Dim Filter As SelectionFilter, Res As PromptSelectionResult
            ' Adds POLYLINE and DIMENSION to the 底筋 filter, so old-style 2D polylines and
            ' dimensions can be picked too.
            Dim values(8 - 1) As TypedValue
            values(0) = New TypedValue(DxfCode.Operator, "<or")
            values(1) = New TypedValue(DxfCode.Start, "LINE")
            values(2) = New TypedValue(DxfCode.Start, "TEXT")
            values(3) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            values(4) = New TypedValue(DxfCode.Start, "POLYLINE")
            values(5) = New TypedValue(DxfCode.Start, "DIMENSION")
            values(6) = New TypedValue(DxfCode.Start, "INSERT")
            values(7) = New TypedValue(DxfCode.Operator, "or>")
            Filter = New SelectionFilter(values)
            Res = 文档.Editor.GetSelection(Filter)

            If Res.Status = PromptStatus.OK Then
#Region "获取基线所在轴网"
                ' Base lines are picked right after the selection, before anything is read;
                ' returning here leaves the transaction uncommitted.
                Dim LinesV As List(Of X_LineD) = GetLineS(duo)

                If LinesV.Count = 0 Then
                    Return False
                End If

#End Region


                Dim set_r As SelectionSet = Res.Value

                Dim JJ_G = 平板计算.GjLabel

                Dim lines As New List(Of X_LineD)
                Dim db_Label As New 底筋标注
                ' Holds every entity to be erased as text: DBText, plus dimensions whose text or
                ' measurement supplied a length.
                Dim texts As New List(Of Entity)
                Dim pline As New List(Of Entity)
                ' Rotated dimensions without override text are kept apart and measured after the
                ' frame direction is known.
                Dim dims As New List(Of RotatedDimension)

                Dim 方向角度 As Double = 0

                Dim 是第一根 As Boolean = True
                Dim 原点 As Point3d


                For Each uid As SelectedObject In set_r
                    If IsDBNull(uid) = False Then
                        Dim Obj As Entity = Tr.GetObject(uid.ObjectId, OpenMode.ForWrite)
                        If TypeOf (Obj) Is Line Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                Dim L As Line = CType(Obj, Line)
                                If NewModule.GetDbLineLength(L) > 300 Then
                                    If 是第一根 = True Then
                                        If Math.Abs(L.StartPoint.X - L.EndPoint.X) < 30 Or
                                            Math.Abs(L.StartPoint.Y - L.EndPoint.Y) < 30 Then
                                        Else
                                            方向角度 = L.Angle
                                            原点 = L.StartPoint
                                        End If

                                        是第一根 = False
                                    End If


                                    If 方向角度 = 0 Then
                                        lines.Add(New X_LineD(L))
                                    Else
                                        lines.Add(New X_LineD(L).Rotation(原点, -方向角度))
                                    End If
                                End If
                            End If
                        ElseIf TypeOf (Obj) Is DBText Then

                            Dim dbt As DBText = Obj

                            db_Label.Add(dbt, 板属性)
                            texts.Add(dbt)
                        ElseIf TypeOf (Obj) Is Polyline Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                pline.Add(Obj)
                            End If

                        ElseIf TypeOf (Obj) Is Polyline2d Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                pline.Add(Obj)
                            End If
                        ElseIf TypeOf (Obj) Is RotatedDimension Then
                            ' A rotated dimension with override text contributes Val of that text
                            ' at its text position when the value is positive. It is added to
                            ' texts for erasure even when the value is 0.
                            Dim rro As RotatedDimension = Obj
                            Dim L As Integer = 0
                            Dim st = rro.DimensionText
                            ' An empty DimensionText means no override string is set; such
                            ' dimensions are handled after the loop.
                            If Not st = "" Then
                                L = Val(st)
                                If L > 0 Then
                                    db_Label.AddL(rro.TextPosition, 0, L)
                                End If
                                texts.Add(rro)
                            Else
                                dims.Add(rro)
                            End If

                        ElseIf TypeOf (Obj) Is AlignedDimension Then
                            ' An aligned dimension uses its override text, or else the distance
                            ' between its two extension points converted by CInt. For example,
                            ' points 1500 apart give 1500. Every aligned dimension is erased.
                            Dim rro As AlignedDimension = Obj
                            Dim L As Integer = 0
                            Dim st = rro.DimensionText
                            If Not st = "" Then
                                L = Val(st)
                            Else
                                Dim PtA = rro.XLine1Point
                                Dim PtB = rro.XLine2Point
                                L = CInt(New X_LineD(PtA, PtB).Length)
                            End If
                            If L > 0 Then
                                db_Label.AddL(rro.TextPosition, 0, L)
                            End If
                            texts.Add(rro)
                        ElseIf TypeOf (Obj) Is BlockReference Then
                            Dim blk As BlockReference = Obj

                            Dim ac As AttributeCollection = blk.AttributeCollection
                            If ac.Count = 1 Then
                                Dim attRef As AttributeReference = Tr.GetObject(ac(0), OpenMode.ForRead)
                                db_Label.Add(attRef.TextString, 板属性)
                            End If

                        End If
                    End If
                Next

                ' When db_Label reports isNULL, "?" is passed through the same Add call.
                If db_Label.isNULL Then
                    db_Label.Add("?", 板属性)
                End If


                If lines.Count > 0 Then

                    Dim 横向 = True : Dim line1 As X_LineD

                    ' 横向 is decided by lines(0) alone. When true, the Y values of near-horizontal
                    ' lines are collected and the bar runs along Y; a Y span over 50 in lines(0)
                    ' switches both to the other axis.
                    If Math.Abs(lines(0).StartY - lines(0).EndY) > 50 Then
                        横向 = False
                    End If

                    ' Each unlabelled rotated dimension is measured in the local frame across the
                    ' support lines, using its Y extent when 横向 and its X extent otherwise. A
                    ' positive value goes to db_Label at its text position; these dimensions are
                    ' erased through dims.
                    For i = 0 To dims.Count - 1
                        Dim L1 = dims(i).XLine1Point
                        Dim L2 = dims(i).XLine2Point
                        Dim line_ann = New X_LineD(L1, L2)
                        If 方向角度 <> 0 Then
                            line_ann = line_ann.Rotation(原点, -方向角度)
                        End If
                        Dim V1 As Integer = If(横向,
                          Math.Abs(line_ann.StartY - line_ann.EndY),
                          Math.Abs(line_ann.StartX - line_ann.EndX))

                        If V1 > 0 Then
                            db_Label.AddL(dims(i).TextPosition, 0, V1)
                        End If


                    Next

                    Dim LSD As New List(Of Double)

                    For i = 0 To lines.Count - 1
                        Dim Lit As X_LineD = lines(i)

                        If 横向 Then
                            If Math.Abs(Lit.StartY - Lit.EndY) < 50 Then
                                LSD.Add(Lit.StartY)
                            End If
                        Else
                            If Math.Abs(Lit.StartX - Lit.EndX) < 50 Then
                                LSD.Add(Lit.StartX)
                            End If
                        End If

                    Next

                    ' Uses the same dedupe, sort and merge as 底筋, but along one axis and without
                    ' padding; at least two values are required.
                    Dim LS_D = LSD.Distinct.OrderBy(Function(p) p).ToList
                    Distinct(LS_D)
                    Dim LenLS As Integer = LS_D.Count

                    If LenLS > 1 Then

                        ' When a polyline was selected, line1 becomes the centre line of its
                        ' bounding box in the rotated frame. Only the first polyline is measured,
                        ' although all of them are erased.
                        If pline.Count > 0 Then
                            line1 = CPolyline(pline(0), New Point2d(原点.X, 原点.Y), -方向角度)
                        End If

                        ' Two Integer slots: slot 0 extends the bar beyond LS_D(0) and slot 1
                        ' beyond LS_D.Last. The array is handed to SetValue, which can write into
                        ' it, and fractional results assigned to a slot are rounded.
                        Dim 顶盖筋模式(1) As Integer

                        db_Label.SetValue(方向角度, 原点, 横向, LS_D, 顶盖筋模式, JJ_G)

                        ' Only the first picked base line positions the bar; all of them count
                        ' toward the quantity.
                        Dim LineG = LinesV(0)

                        If 方向角度 <> 0 Then
                            LineG = LineG.Rotation(原点, -方向角度)
                        End If

                        ' The base line is flattened onto its start coordinate along the bar's
                        ' axis. Middle then carries only its midpoint across the bar, and that
                        ' midpoint becomes the bar position.
                        If 横向 Then
                            LineG.EndY = LineG.StartY
                        Else
                            LineG.EndX = LineG.StartX
                        End If

                        Dim pt_ = LineG.Middle
                        ' Both ends default to the 板中弯钩 hook; an end set to -保护层 below gets 支座弯钩
                        ' instead.
                        Dim 左弯钩 = 板属性.板中弯钩
                        Dim 右弯钩 = 板属性.板中弯钩
                        Dim 文字长 = 0


                        ' Left1 and Right1 record which sides SetValue gave a positive extension,
                        ' before the branches below rewrite the array; they decide where the 取整
                        ' amount goes.
                        Dim Left1 As Boolean = 顶盖筋模式(0) > 0
                        Dim Right1 = 顶盖筋模式(1) > 0

                        ' 文字长 starts as a mode: 2 when any side is positive, 1 in the
                        ' left-extended two-line case, and 0 otherwise. When neither side is
                        ' positive, both ends sit 保护层 inside the outer lines with 支座弯钩 hooks.
                        If 顶盖筋模式(0) > 0 Or 顶盖筋模式(1) > 0 Then
                            文字长 = 2
                            ' When both sides are given and 中部规则 is 标注到支座中, each side loses half
                            ' its outer pair width. Example: {1500,1500} with LS_D = 0, 200, …,
                            ' 6000, 6200 gives {1400,1400}.
                            If 顶盖筋模式(0) > 0 And 顶盖筋模式(1) > 0 Then

                                If 板属性.中部规则 = 板属性.中部规则类型.标注到支座中 Then
                                    顶盖筋模式(0) -= (LS_D(1) - LS_D(0)) / 2
                                    顶盖筋模式(1) -= (LS_D(LenLS - 1) - LS_D(LenLS - 2)) / 2
                                End If
                            Else

                                ' When only one side is given, t1 and t2 are line1's ends along
                                ' the bar axis, converted to Integer.
                                Dim t1 As Integer = If(横向, line1.StartY, line1.StartX)
                                Dim t2 As Integer = If(横向, line1.EndY, line1.EndX)

                                ' With two support lines and a polyline reaching more than 100
                                ' past both, the larger value is used on both sides. Example with
                                ' 标注到支座中, max 1200 and LS_D 0, 200: a 3000 polyline (1800 > 1200)
                                ' gives 1100 per side, and a 1500 one (900 < 1200) gives
                                ' (1200-200)/2 = 500.
                                If LenLS = 2 And t1 < LS_D(0) - 100 And
                                            t2 > LS_D.Last + 100 Then
                                    Dim jjCD As Double = 顶盖筋模式.Max
                                    If 板属性.中部规则 = 板属性.中部规则类型.标注到支座边 Then
                                        jjCD += (LS_D(1) - LS_D(0)) * 0.5
                                    End If

                                    If (line1.Length * 0.6) > jjCD Then
                                        顶盖筋模式(0) = 顶盖筋模式.Max - If(板属性.中部规则 = 板属性.中部规则类型.标注到支座中, (LS_D(1) - LS_D(0)) / 2, 0)
                                        顶盖筋模式(1) = 顶盖筋模式(0)

                                    Else
                                        Dim jjCD1 = (顶盖筋模式.Max - LS_D(1) + LS_D(0)) / 2
                                        顶盖筋模式(0) = jjCD1
                                        顶盖筋模式(1) = jjCD1
                                    End If


                                Else

                                    ' Otherwise, the single value moves to the side the polyline
                                    ' leans toward. Starting past LS_D(0) and ending past
                                    ' LS_D.Last moves it to slot 1; the reverse moves it to slot
                                    ' 0.
                                    If line1.Length > 0 Then
                                        If t1 > LS_D(0) And t2 > LS_D.Last And 顶盖筋模式(1) = 0 Then
                                            顶盖筋模式(1) = 顶盖筋模式(0)
                                            顶盖筋模式(0) = 0

                                        ElseIf t1 < LS_D(0) And t2 < LS_D.Last And 顶盖筋模式(0) = 0 Then
                                            顶盖筋模式(0) = 顶盖筋模式(1)
                                            顶盖筋模式(1) = 0

                                        End If
                                    End If

                                    ' The extended side takes the maximum. With more than two
                                    ' lines and 中部规则 标注到支座中, it is reduced by half the adjacent
                                    ' width. With two lines, 边部规则 标注为钢筋长 gives max - width + 保护层,
                                    ' e.g. 1200 - 200 + 15 = 1015, and 标注到支座中 gives max - width/2.
                                    Dim jjMax = 顶盖筋模式.Max
                                    If 顶盖筋模式(0) > 0 Then
                                        顶盖筋模式(0) = jjMax
                                        If LenLS > 2 Then
                                            If 板属性.中部规则 = 板属性.中部规则类型.标注到支座中 Then
                                                顶盖筋模式(0) -= (LS_D(1) - LS_D(0)) / 2
                                            End If

                                        Else
                                            If 板属性.边部规则 = 板属性.边部规则类型.标注为钢筋长 Then
                                                顶盖筋模式(0) = 顶盖筋模式(0) - LS_D(1) + LS_D(0) + 板属性.保护层
                                            ElseIf 板属性.边部规则 = 板属性.边部规则类型.标注到支座中 Then
                                                顶盖筋模式(0) -= (LS_D(1) - LS_D(0)) / 2
                                            End If


                                        End If
                                        顶盖筋模式(1) = -板属性.保护层

                                        ' Only the left-extended two-line case switches 文字长 to
                                        ' mode 1; the opposite side is set to -保护层 with a 支座弯钩
                                        ' hook.
                                        If LenLS = 2 Then
                                            文字长 = 1
                                        End If
                                        右弯钩 = 板属性.支座弯钩
                                    Else
                                        顶盖筋模式(1) = jjMax
                                        If LenLS > 2 Then
                                            If 板属性.中部规则 = 板属性.中部规则类型.标注到支座中 Then
                                                顶盖筋模式(1) -= (LS_D(LenLS - 1) - LS_D(LenLS - 2)) / 2
                                            End If
                                        Else
                                            If 板属性.边部规则 = 板属性.边部规则类型.标注为钢筋长 Then
                                                顶盖筋模式(1) = 顶盖筋模式(1) - LS_D(LenLS - 1) + LS_D(LenLS - 2) + 板属性.保护层
                                            ElseIf 板属性.边部规则 = 板属性.边部规则类型.标注到支座中 Then
                                                顶盖筋模式(1) -= (LS_D(LenLS - 1) - LS_D(LenLS - 2)) / 2
                                            End If

                                        End If
                                        顶盖筋模式(0) = -板属性.保护层
                                        左弯钩 = 板属性.支座弯钩
                                    End If

                                End If
                            End If
                        Else
                            顶盖筋模式(0) = -板属性.保护层
                            顶盖筋模式(1) = -板属性.保护层
                            左弯钩 = 板属性.支座弯钩
                            右弯钩 = 板属性.支座弯钩

                        End If


                        ' The bar crosses the supports at pt_(0). If db_Label has LEN1, its first
                        ' point, rotated into the local frame, supplies that coordinate instead.
                        If 横向 Then

                            If db_Label.LEN1 IsNot Nothing Then
                                Dim pt As Point3d = db_Label.LEN1(0)

                                pt = pt.Rotation(原点, -方向角度)
                                pt_(0) = pt.X
                            End If

                            ' The ends lie at LS_D(0) - slot0 and LS_D.Last + slot1, so a -保护层
                            ' slot pulls that end inside. Example: LS_D 0 … 6200 with slots {1400,
                            ' -15} runs from -1400 to 6185.
                            LineG = New X_LineD(pt_(0), LS_D(0) - 顶盖筋模式(0), pt_(0), LS_D.Last + 顶盖筋模式(1))
                            Dim L = LineG.Length
                            ' The 取整 amount for the length is split equally when both sides were
                            ' extended. It goes wholly to the extended side when only one was, and
                            ' to the end when neither was.
                            If Left1 Or Right1 Then
                                Dim ll As Double = 板属性.取整(2, L)
                                If Left1 And Right1 Then
                                    LineG.StartY -= ll / 2
                                    LineG.EndY += ll / 2
                                ElseIf Left1 Then
                                    LineG.StartY -= ll
                                ElseIf Right1 Then
                                    LineG.EndY += ll
                                End If
                            Else
                                LineG.EndY += 板属性.取整(2, L)
                            End If

                        Else

                            If db_Label.LEN1 IsNot Nothing Then
                                Dim pt As Point3d = db_Label.LEN1(0)

                                pt = pt.Rotation(原点, -方向角度)
                                pt_(1) = pt.Y
                            End If

                            LineG = New X_LineD(LS_D(0) - 顶盖筋模式(0), pt_(1), LS_D.Last + 顶盖筋模式(1), pt_(1))
                            Dim L = LineG.Length
                            If Left1 Or Right1 Then
                                Dim ll As Double = 板属性.取整(2, L)
                                If Left1 And Right1 Then
                                    LineG.StartX -= ll / 2
                                    LineG.EndX += ll / 2
                                ElseIf Left1 Then
                                    LineG.StartX -= ll
                                ElseIf Right1 Then
                                    LineG.EndX += ll
                                End If
                            Else
                                LineG.EndX += 板属性.取整(2, L)
                            End If

                        End If
                        ' The mode becomes a text length. Mode 1 is half the overhang before
                        ' LS_D(0), mode 2 runs from the start to LS_D(1) plus half the remainder,
                        ' and any other mode is half the bar. Example for mode 1: LS_D(0)=0 with
                        ' the start at -1100 gives 550.
                        Select Case 文字长
                            Case 1
                                文字长 = (LS_D(0) - If(横向, LineG.StartY, LineG.StartX)) / 2

                            Case 2
                                文字长 = LS_D(1) - If(横向, LineG.StartY, LineG.StartX) + (If(横向, LineG.EndY, LineG.EndX) - LS_D(1)) / 2
                            Case Else
                                文字长 = LineG.Length * 0.5

                        End Select
                        ' The bar is returned to drawing coordinates before it is counted and
                        ' drawn.
                        If 方向角度 <> 0 Then
                            LineG = LineG.Rotation(原点, 方向角度)
                        End If

                        Dim JSL As Integer = 0
                        ' Counting uses lines(0) turned back to drawing coordinates. For each
                        ' picked base line, Le.RecentlyPt of its two ends bounds a segment, and
                        ' GetQuantity turns that segment's length into a count at JJ_G.Rate.
                        Dim Le = lines(0)

                        If 方向角度 <> 0 Then
                            Le = Le.Rotation(原点, 方向角度)
                        End If

                        For n = 0 To LinesV.Count - 1

                            Dim Le1 = New X_LineD(Le.RecentlyPt(LinesV(n).SPoint),
                                           Le.RecentlyPt(LinesV(n).EPoint))
                            JSL += GetQuantity(Le1.Length, JJ_G.Rate, 板属性.起步距)
                        Next

                        ' A zero count returns True without Commit, so the transaction aborts and
                        ' nothing is drawn or erased.
                        If JSL <= 0 Then
                            Return True
                        Else

                            ' Halving works as in 底筋, except that Count2 is cleared when the count
                            ' is not split.
                            If JSL > 0 And JJ_G.Value2 > 0 Then
                                Dim jsl1 = CInt(JSL / 2)
                                JJ_G.Count1 = jsl1
                                JJ_G.Count2 = JSL - jsl1
                            Else
                                JJ_G.Count1 = JSL
                                JJ_G.Count2 = 0
                            End If

                            Dim pBlockTable As BlockTable = Tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                            Dim pSpaceBlock As BlockTableRecord =
                            Tr.GetObject(pBlockTable.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            Dim pLine1 As Line = LineG.Line
                            pLine1.SetDatabaseDefaults()
                            pSpaceBlock.AppendEntity(pLine1)
                            Tr.AddNewlyCreatedDBObject(pLine1, True)
                            pLine1.Layer = "E计算_板盖筋"

                            ' GJxdata evaluates both hook strings, numbers the bar and writes its
                            ' XData, including the joint data, with 文字长 as the text length.
                            GJxdata(pLine1, JJ_G, 左弯钩, 右弯钩, 文字长)

                            ' Polylines, texts and the unlabelled dimensions are erased only after
                            ' the bar exists.
                            For j = 0 To pline.Count - 1
                                pline(j).Erase(True)
                            Next
                            For j = 0 To texts.Count - 1
                                texts(j).Erase(True)
                            Next
                            For j = 0 To dims.Count - 1
                                dims(j).Erase(True)
                            Next

                        End If


                    End If
                End If
                ' Reached with nothing drawn when fewer than two support lines, or no long lines
                ' at all, were found.
                Tr.Commit()
            Else
                Return False
            End If

        End Using

        Return True
    End Function

    ''' <summary>
    ''' Uses the same selection and grid handling as 底筋, with four differences. Every text is read
    ''' into db_Label, bars sit 20% or 15% into the first span, and ends are held back by 保护层
    ''' instead of an evaluated anchorage. Each end's hook depends on whether its outer pair is real
    ''' or padded.
    ''' </summary>
    Public Shared Function 盖筋2() As Boolean

        Using Tr As Transaction = 数据库.TransactionManager.StartTransaction

            Dim Filter As SelectionFilter, Res As PromptSelectionResult
            Dim values(6 - 1) As TypedValue
            values(0) = New TypedValue(DxfCode.Operator, "<or")
            values(1) = New TypedValue(DxfCode.Start, "LINE")
            values(2) = New TypedValue(DxfCode.Start, "TEXT")
            values(3) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            values(4) = New TypedValue(DxfCode.Start, "INSERT")
            values(5) = New TypedValue(DxfCode.Operator, "or>")
            Filter = New SelectionFilter(values)
            Res = 文档.Editor.GetSelection(Filter)

            If Res.Status = PromptStatus.OK Then
                Dim set_r As SelectionSet = Res.Value


                Dim lines As New List(Of X_LineD)
                Dim ps As New List(Of Polyline)
                Dim texts As New List(Of DBText)
                Dim db_Label As New 底筋标注

                Dim 方向角度 As Double = 0

                Dim 是第一根 As Boolean = True
                Dim 原点 As Point3d

                For Each uid As SelectedObject In set_r
                    If IsDBNull(uid) = False Then
                        Dim Obj As Entity = Tr.GetObject(uid.ObjectId, OpenMode.ForWrite)
                        If TypeOf (Obj) Is Line Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                Dim L As Line = CType(Obj, Line)
                                If NewModule.GetDbLineLength(L) > 300 Then
                                    If 是第一根 = True Then
                                        If Math.Abs(L.StartPoint.X - L.EndPoint.X) < 30 Or
                                            Math.Abs(L.StartPoint.Y - L.EndPoint.Y) < 30 Then
                                        Else
                                            方向角度 = L.Angle
                                            原点 = L.StartPoint
                                        End If

                                        是第一根 = False
                                    End If

                                    If 方向角度 = 0 Then
                                        lines.Add(New X_LineD(L))
                                    Else
                                        lines.Add(New X_LineD(L).Rotation(原点, -方向角度))
                                    End If
                                End If
                            End If
                        ElseIf TypeOf (Obj) Is DBText Then

                            Dim dbt As DBText = Obj

                            db_Label.Add(dbt, 板属性)
                            texts.Add(dbt)
                        ElseIf TypeOf (Obj) Is Polyline Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                ps.Add(CType(Obj, Polyline))
                            End If
                        ElseIf TypeOf (Obj) Is BlockReference Then
                            Dim blk As BlockReference = Obj
                            Dim ac As AttributeCollection = blk.AttributeCollection
                            If ac.Count = 1 Then
                                Dim attRef As AttributeReference = Tr.GetObject(ac(0), OpenMode.ForRead)
                                db_Label.Add(attRef.TextString, 板属性)
                            End If
                        End If
                    End If
                Next


                If lines.Count > 0 Then

                    Dim JJ_x As OddsBet = 平板计算.DJ_Xjj
                    Dim JJ_y As OddsBet = 平板计算.DJ_Yjj
                    ' As in 底筋, db_Label gets the angle and both spacing objects before their
                    ' counts are written.
                    db_Label.SetValue(方向角度, JJ_x, JJ_y)
                    Dim LINES_X As New List(Of Double)
                    Dim LINES_Y As New List(Of Double)
                    Dim L_X As Integer
                    Dim L_Y As Integer
                    For i = 0 To lines.Count - 1
                        Dim ln As X_LineD = lines(i)
                        If Math.Abs(ln.StartX - ln.EndX) < 50 Then
                            LINES_X.Add(ln.StartX)
                        ElseIf Math.Abs(ln.StartY - ln.EndY) < 50 Then
                            LINES_Y.Add(ln.StartY)
                        End If
                    Next

                    Dim LS_X As List(Of Double) = LINES_X.Distinct.OrderBy(Function(pet) pet).ToList
                    Dim LS_Y = LINES_Y.Distinct.OrderBy(Function(pet) pet).ToList
                    Distinct(LS_X)
                    Distinct(LS_Y)
                    L_X = LS_X.Count
                    L_Y = LS_Y.Count

                    If L_X > 2 And L_Y > 2 Then
                        If L_X Mod 2 > 0 Then
                            If LS_X(1) - LS_X(0) > LS_X(2) - LS_X(1) Then
                                LS_X.Insert(0, LS_X(0))
                            Else
                                LS_X.Add(LS_X.Last)
                            End If
                        End If

                        If L_Y Mod 2 > 0 Then
                            If LS_Y(1) - LS_Y(0) > LS_Y(2) - LS_Y(1) Then
                                LS_Y.Insert(0, LS_Y(0))
                            Else
                                LS_Y.Add(LS_Y.Last)
                            End If
                        End If
                        L_X = LS_X.Count : L_Y = LS_Y.Count
                        ' Example: LS_X(1)=200 and LS_X(2)=4200 put X12 at 1000 with more than
                        ' four values and at 800 otherwise.
                        Dim X12 = LS_X(1) + (If(L_X > 4, (LS_X(2) - LS_X(1)) * 0.2, (LS_X(2) - LS_X(1)) * 0.15))
                        Dim Y12 = LS_Y(1) + (If(L_Y > 4, (LS_Y(2) - LS_Y(1)) * 0.2, (LS_Y(2) - LS_Y(1)) * 0.15))
                        Dim xBar = New X_LineD(LS_X(1), Y12, LS_X(L_X - 2), Y12)
                        Dim yBar = New X_LineD(X12, LS_Y(1), X12, LS_Y(L_Y - 2))
                        Dim LenW As Double = LS_X(1) - LS_X(0)
                        Dim LenW1 As Double = LS_X(L_X - 1) - LS_X(L_X - 2)
                        Dim LenW2 As Double = LS_Y(1) - LS_Y(0)
                        Dim LenW3 As Double = LS_Y(L_Y - 1) - LS_Y(L_Y - 2)


                        ' A padded side, with zero width, gets 板中弯钩; a real pair gets 支座弯钩.
                        Dim S1 As String = If(LenW = 0, 板属性.板中弯钩, 板属性.支座弯钩)
                        Dim S2 As String = If(LenW1 = 0, 板属性.板中弯钩, 板属性.支座弯钩)

                        Dim S3 As String = If(LenW2 = 0, 板属性.板中弯钩, 板属性.支座弯钩)
                        Dim S4 As String = If(LenW3 = 0, 板属性.板中弯钩, 板属性.支座弯钩)

                        ' A zero width becomes -25; otherwise the width loses 保护层, so 200 with 保护层
                        ' 15 gives 185. Extension receives -LenW at the start.
                        LenW -= If(LenW = 0, 25, 板属性.保护层)
                        LenW1 -= If(LenW1 = 0, 25, 板属性.保护层)

                        LenW2 -= If(LenW2 = 0, 25, 板属性.保护层)
                        LenW3 -= If(LenW3 = 0, 25, 板属性.保护层)

                        ' The totals add absolute extensions, and 取整 is called here with 2, not
                        ' the 1 used in 底筋.
                        Dim Lx = xBar.Length + Math.Abs(LenW) + Math.Abs(LenW1)
                        Dim Ly = yBar.Length + Math.Abs(LenW2) + Math.Abs(LenW3)
                        LenW1 += 板属性.取整(2, Lx)
                        LenW3 += 板属性.取整(2, Ly)
                        xBar.Extension(-LenW, LenW1)
                        yBar.Extension(-LenW2, LenW3)

                        If 方向角度 <> 0 Then
                            xBar = xBar.Rotation(原点, 方向角度)
                            yBar = yBar.Rotation(原点, 方向角度)
                        End If

                        Dim JSL_Y As Integer = GetNumber(LS_Y, JJ_x.Rate)
                        Dim JSL_X As Integer = GetNumber(LS_X, JJ_y.Rate)

                        If JSL_Y > 0 And JJ_x.Value2 > 0 Then
                            Dim jsl1 = CInt(JSL_Y / 2)
                            JJ_x.Count1 = jsl1
                            JJ_x.Count2 = JSL_Y - jsl1
                        Else
                            JJ_x.Count1 = JSL_Y
                        End If

                        If JSL_X > 0 And JJ_y.Value2 > 0 Then
                            Dim jsl1 = CInt(JSL_X / 2)
                            JJ_y.Count1 = jsl1
                            JJ_y.Count2 = JSL_X - jsl1
                        Else
                            JJ_y.Count1 = JSL_X
                        End If


                        Dim pBlockTable As BlockTable = Tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                        Dim pSpaceBlock As BlockTableRecord =
                            Tr.GetObject(pBlockTable.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)


                        Dim pLine As Line = xBar.Line
                        pLine.SetDatabaseDefaults()
                        pSpaceBlock.AppendEntity(pLine)
                        Tr.AddNewlyCreatedDBObject(pLine, True)


                        Dim pLine2 As Line = yBar.Line
                        pLine2.SetDatabaseDefaults()
                        pSpaceBlock.AppendEntity(pLine2)
                        Tr.AddNewlyCreatedDBObject(pLine2, True)


                        pLine.Layer = "E计算_板盖筋"
                        pLine2.Layer = "E计算_板盖筋"

                        ' A new number is always raised here. Passing it to both GJxdata calls
                        ' keeps GJxdata from raising another number for each line.
                        Dim strN As String = RaiseNO(板属性.编号)
                        平板计算.PropertyGrid.SelectedObject = 板属性

                        ' The text length is 70% of each drawn line.
                        GJxdata(pLine, JJ_x, S1, S2, GetDbLineLength(pLine) * 0.7, strN)
                        GJxdata(pLine2, JJ_y, S3, S4, GetDbLineLength(pLine2) * 0.7, strN)

                        For j = 0 To ps.Count - 1
                            ps(j).Erase(True)
                        Next
                        For j = 0 To texts.Count - 1
                            texts(j).Erase(True)
                        Next

                    End If
                End If

                Tr.Commit()
            Else
                Return False
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Reduces a polyline to one axis line. Its vertices are rotated by A about inPt, and the
    ''' result is the centre line of their bounding box along the longer side. Example: X 0 to 5000
    ''' and Y 0 to 400 give a line at Y 200 from 0 to 5000; a square box yields the vertical line.
    ''' </summary>
    Public Shared Function CPolyline(ByVal L As Object, ByVal inPt As Point2d, A As Double) As X_LineD

        Dim Points As New List(Of Point2d)

        ' Polyline2d vertices are separate objects opened by id, which needs an open transaction.
        ' Other inputs are read late-bound through NumberOfVertices and GetPoint2dAt.
        If TypeOf (L) Is Polyline2d Then
            Dim Pline As Polyline2d = L
            For Each VertexId As ObjectId In Pline
                Dim PointT As Point2d
                Dim NewVertex As Vertex2d =
                    VertexId.GetObject(OpenMode.ForRead)
                Dim pt = Pline.VertexPosition(NewVertex)
                PointT = New Point2d(pt.X, pt.Y)
                If A <> 0 Then
                    PointT = PointT.Rotation(inPt, A)
                End If
                Points.Add(PointT)

            Next
        Else
            Dim vertices As Integer = L.NumberOfVertices
            For v As Integer = 0 To vertices - 1
                Dim PointT As Point2d = L.GetPoint2dAt(v)

                If A <> 0 Then
                    PointT = PointT.Rotation(inPt, A)
                End If

                Points.Add(PointT)

            Next

        End If

        ' With no vertices, Points is empty and Min throws.
        Dim MinX = Points.Min(Function(p) p.X)
        Dim MinY = Points.Min(Function(p) p.Y)
        Dim MaxX = Points.Max(Function(p) p.X)
        Dim MaxY = Points.Max(Function(p) p.Y)
        If MaxX - MinX > MaxY - MinY Then
            Dim YA = (MinY + MaxY) / 2
            Return New X_LineD(MinX, YA, MaxX, YA)
        Else
            Dim XA = (MinX + MaxX) / 2
            Return New X_LineD(XA, MinY, XA, MaxY)
        End If

    End Function
    ''' <summary>
    ''' Writes the XData for L. Lg and Rg are hook expressions evaluated with d and D bound to
    ''' JJ.Value1, and the results become the Y values of the two points passed to SetNewXData. 接头计算
    ''' then works on that buffer for the line's length before the buffer is assigned to L.XData.
    ''' </summary>
    Public Shared Sub GJxdata(ByVal L As Line,
                              ByVal JJ As OddsBet,
                              ByVal Lg As String, Rg As String, ByVal textL As Integer, Optional Hao As String = "")
        Dim str As String = Lg
        ' The Double from Val is implicitly converted to Integer, which rounds any fraction.
        Dim Lmid As Integer = Val(Eval(str, "d", JJ.Value1, "D", JJ.Value1))
        str = Rg
        Dim RMid As Integer = Val(Eval(str, "d", JJ.Value1, "D", JJ.Value1))

        Dim Left = New Point3d(0, Lmid, 0)
        Dim Right = New Point3d(0, RMid, 0)
        Dim pt5 = New Point3d(板属性.字高, 板属性.字高, 板属性.字高)

        Dim strN As String = Hao


        ' A non-empty Hao is used as the number as given; otherwise RaiseNO supplies one from
        ' 板属性.编号.
        If Hao = "" Then
            strN = RaiseNO(板属性.编号)
        End If
        平板计算.PropertyGrid.SelectedObject = 板属性
        Dim RB_1 = CalSteelLine.SetNewXData(11, JJ.Text4, strN, JJ.Text3,
                                            Left, Right, textL, pt5)
        Dim Ln As Integer = 0


        ' Only a 接头类型 outside 1 to 3 reads a length: 接头长度 goes through Deformation and Eval. If
        ' that yields 0, the setting itself becomes 接头类型.套筒 and the grid is refreshed; in every
        ' other case Ln stays 0.
        If 板属性.接头类型 < 1 Or 板属性.接头类型 > 3 Then
            str = 板属性.接头长度
            Deformation(str)
            Ln = Val(Eval(str, "d", JJ.Value1, "D", JJ.Value1))
            If Ln = 0 Then
                板属性.接头类型 = 接头类型.套筒
                平板计算.PropertyGrid.SelectedObject = 板属性
            End If
        End If

        接头计算(RB_1, JJ.Value1, 板属性.原材长度, Lmid - 2 * JJ.Value1, RMid - 2 * JJ.Value1,
                                 GetDbLineLength(L),
                             板属性.接头类型, Ln
                             )

        ' RB_1 is assigned after 接头计算 has received it, together with each hook value less twice
        ' Value1, the 原材长度, the line length, the joint type and Ln. For example, Lmid 150 with
        ' Value1 10 passes 130.
        L.XData = RB_1

    End Sub

    ''' <summary>
    ''' Places texts from picked points instead of a selection: four X-direction points, then two or
    ''' four Y-direction points. Cancelling a required prompt returns False before any transaction
    ''' starts. The Count1 values of JJ_x and JJ_y are overwritten.
    ''' </summary>
    Public Shared Function 分步筋() As Boolean
        Dim JJ_x As OddsBet = 平板计算.DJ_Xjj
        Dim JJ_y As OddsBet = 平板计算.DJ_Yjj

        Dim 方向角度 As Double = 0

        Dim L1 As Object = COM_GetPoint("拾取X方向点 1")
        If L1 Is Nothing Then Return False
        Dim L2 As Object = COM_GetPoint(L1, "拾取X方向点 2")
        If L2 Is Nothing Then Return False

        Dim 原点 As Point3d
        Dim LineX As New X_LineD
        Dim LineY As New X_LineD
        ' The first two points set the frame. If their X or Y difference is under 30 the angle
        ' stays 0; otherwise the line's angle and L1 become the rotation and origin.
        If Not (Math.Abs(L1(0) - L2(0)) < 30 Or Math.Abs(L1(1) - L2(1)) < 30) Then
            方向角度 = New X_LineD(L1, L2).GetAngle
            原点 = New Point3d(L1(0), L1(1), 0)
        End If
        Dim L3 As Object = COM_GetPoint(L2, "拾取X方向点 3")
        If L3 Is Nothing Then Return False
        Dim L4 As Object = COM_GetPoint(L3, "拾取X方向点 4")
        If L4 Is Nothing Then Return False
        Dim L5 As Object = COM_GetPoint("拾取Y方向点 1")
        If L5 Is Nothing Then Return False
        Dim L6 As Object = COM_GetPoint(L5, "拾取Y方向点 2")
        If L6 Is Nothing Then Return False

        Dim L7 As Object = COM_GetPoint(L6, "拾取Y方向点 3")
        ' Nothing for the third Y point selects the simpler layout, built from L1, L2, L3, L5 and
        ' L6.
        If L7 Is Nothing Then
            If 方向角度 <> 0 Then
                L1 = Geometry.Rotation(L1(0), L1(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L2 = Geometry.Rotation(L2(0), L2(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L3 = Geometry.Rotation(L3(0), L3(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L5 = Geometry.Rotation(L5(0), L5(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L6 = Geometry.Rotation(L6(0), L6(1), New Double() {原点.X, 原点.Y}, -方向角度)

            End If


            Dim line_1 As New X_LineD(L2, L3)
            Dim line_2 As New X_LineD(L5, L6)


            ' When the first two points differ more in X, LineX runs along X over line_1, widened
            ' by 分布连接 at each end, at the mid height of L5 and L6. Its count comes from the Y
            ' extent of line_2 at JJ_y.Rate. Otherwise LineY is built the same way along Y.
            If Math.Abs(L2(0) - L1(0)) > Math.Abs(L2(1) - L1(1)) Then
                line_2.EndX = line_2.StartX
                Dim pt_2Y = line_2.Middle
                LineX.StartY = pt_2Y(1)
                LineX.EndY = pt_2Y(1)

                LineX.StartX = Math.Min(line_1.StartX, line_1.EndX) - 板属性.分布连接
                LineX.EndX = Math.Max(line_1.StartX, line_1.EndX) + 板属性.分布连接
                JJ_x.Count1 = GetQuantity(line_2.Length, JJ_y.Rate, 板属性.起步距)

            Else
                line_2.EndY = line_2.StartY
                Dim pt_2X = line_2.Middle
                LineY.StartX = pt_2X(0)
                LineY.EndX = pt_2X(0)

                LineY.StartY = Math.Min(line_1.StartY, line_1.EndY) - 板属性.分布连接
                LineY.EndY = Math.Max(line_1.StartY, line_1.EndY) + 板属性.分布连接
                JJ_y.Count1 = GetQuantity(line_2.Length, JJ_x.Rate, 板属性.起步距)

            End If
        Else
            Dim L8 As Object = COM_GetPoint(L7, "拾取Y方向点 4")
            If L8 Is Nothing Then Return False

            If 方向角度 <> 0 Then
                L1 = Geometry.Rotation(L1(0), L1(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L2 = Geometry.Rotation(L2(0), L2(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L3 = Geometry.Rotation(L3(0), L3(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L4 = Geometry.Rotation(L4(0), L4(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L5 = Geometry.Rotation(L5(0), L5(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L6 = Geometry.Rotation(L6(0), L6(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L7 = Geometry.Rotation(L7(0), L7(1), New Double() {原点.X, 原点.Y}, -方向角度)
                L8 = Geometry.Rotation(L8(0), L8(1), New Double() {原点.X, 原点.Y}, -方向角度)
            End If


            ' Full mode takes X of the first four points and Y of the last four when the first
            ' pair is horizontal, and the swapped coordinates otherwise. Each list is sorted so
            ' that indexes 1 and 2 are the inner points.
            Dim Pt_X As New List(Of Double)
            Dim Pt_Y As New List(Of Double)


            If Math.Abs(L2(0) - L1(0)) > Math.Abs(L2(1) - L1(1)) Then
                Pt_X.Add(L1(0)) : Pt_X.Add(L2(0))
                Pt_X.Add(L3(0)) : Pt_X.Add(L4(0))
                Pt_Y.Add(L5(1)) : Pt_Y.Add(L6(1))
                Pt_Y.Add(L7(1)) : Pt_Y.Add(L8(1))
            Else
                Pt_X.Add(L1(1)) : Pt_X.Add(L2(1))
                Pt_X.Add(L3(1)) : Pt_X.Add(L4(1))

                Pt_Y.Add(L5(0)) : Pt_Y.Add(L6(0))
                Pt_Y.Add(L7(0)) : Pt_Y.Add(L8(0))
            End If

            Pt_X = Pt_X.OrderBy(Function(pet) pet).ToList
            Pt_Y = Pt_Y.OrderBy(Function(pet) pet).ToList


            ' LineY spans the inner first-list values widened by 分布连接, placed midway between the
            ' inner second-list values; LineX is the transpose. Example: 0, 1000, 5000, 6000 with
            ' 分布连接 150 gives 850 to 5150, and LineX sits at 3000.
            LineY.StartX = Pt_X(1) - 板属性.分布连接
            LineY.EndX = Pt_X(2) + 板属性.分布连接
            LineY.StartY = Pt_Y(1) + (Pt_Y(2) - Pt_Y(1)) / 2
            LineY.EndY = LineY.StartY


            LineX.StartY = Pt_Y(1) - 板属性.分布连接
            LineX.EndY = Pt_Y(2) + 板属性.分布连接
            LineX.StartX = Pt_X(1) + (Pt_X(2) - Pt_X(1)) / 2
            LineX.EndX = LineX.StartX

            ' Counts come from the two outer gaps: second-list gaps at JJ_x.Rate and first-list
            ' gaps at JJ_y.Rate.
            JJ_x.Count1 = GetFenSL(Pt_Y(0), Pt_Y(1), JJ_x.Rate) + GetFenSL(Pt_Y(2), Pt_Y(3), JJ_x.Rate)
            JJ_y.Count1 = GetFenSL(Pt_X(0), Pt_X(1), JJ_y.Rate) + GetFenSL(Pt_X(2), Pt_X(3), JJ_y.Rate)

        End If

        Using Tr As Transaction = 数据库.TransactionManager.StartTransaction

            Dim pBlockTable As BlockTable = Tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim pSpaceBlock As BlockTableRecord =
            Tr.GetObject(pBlockTable.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim str As String

            str = RaiseNO(板属性.编号)
            平板计算.PropertyGrid.SelectedObject = 板属性

            Dim lenA = LineY.Length
            Dim lenB = LineX.Length

            ' Only a line longer than 100 is rotated back and later labelled.
            If lenA > 100 Then
                板属性.取整(3, lenA)
                If 方向角度 <> 0 Then
                    LineY = LineY.Rotation(原点, 方向角度)
                End If

            End If

            If lenB > 100 Then
                板属性.取整(3, lenB)
                If 方向角度 <> 0 Then
                    LineX = LineX.Rotation(原点, 方向角度)
                End If
            End If

            ' With both lines, the texts sit on either side of their intersection, offset by half
            ' of 字高 + 60 normal to 方向角度. For example, 字高 300 at angle 0 puts them 180 above and
            ' below.
            If lenA > 100 And lenB > 100 Then
                Dim delta = (板属性.字高 + 60) * 0.5
                Dim pint = LineY.IntersectPt(LineX)

                Dim pText As DBText = SetText(New Double() {pint(0) - Math.Sin(方向角度) * delta, pint(1) + Math.Cos(方向角度) * delta}, JJ_x, lenA, 方向角度)
                Dim pText2 As DBText = SetText(New Double() {pint(0) + Math.Sin(方向角度) * delta, pint(1) - Math.Cos(方向角度) * delta}, JJ_y, lenB, 方向角度)


                pSpaceBlock.AppendEntity(pText)
                Tr.AddNewlyCreatedDBObject(pText, True)


                pSpaceBlock.AppendEntity(pText2)
                Tr.AddNewlyCreatedDBObject(pText2, True)


            ElseIf lenA > 100 Or lenB > 100 Then
                ' With one line, the text goes at its middle, and the text for LineY is turned a
                ' quarter turn from 方向角度.
                If lenA > 100 Then
                    Dim Ptxt = LineY.Middle
                    Dim pText As DBText = SetText(New Double() {Ptxt(0), Ptxt(1)}, JJ_y, lenA, 方向角度 + Math.PI / 2)
                    pSpaceBlock.AppendEntity(pText)
                    Tr.AddNewlyCreatedDBObject(pText, True)

                Else
                    Dim Ptxt = LineX.Middle

                    Dim pText As DBText = SetText(New Double() {Ptxt(0), Ptxt(1)}, JJ_x, lenB, 方向角度)
                    pSpaceBlock.AppendEntity(pText)
                    Tr.AddNewlyCreatedDBObject(pText, True)
                End If

            End If

            Tr.Commit()
        End Using


        Return True
    End Function
    ''' <summary>
    ''' Builds an unattached DBText, centred at pt with height 字高, rotation A and the text style
    ''' from GetTextStyle. It holds L, Count1, Kind1 and Value1 after the "[分布筋]" prefix and is
    ''' tagged with "fenvilix" XData on layer E计算_分步筋; callers append it to model space.
    ''' </summary>
    Private Shared Function SetText(ByVal pt() As Double, ByVal jj As OddsBet, ByVal L As Integer, ByVal A As Double) As DBText
        Dim pText As New DBText
        pText.Position = New Point3d(pt(0), pt(1), 0)
        pText.Height = 板属性.字高
        pText.TextString = "[分布筋]" & L & "-" & jj.Count1 & jj.Kind1 & jj.Value1
        pText.HorizontalMode = TextHorizontalMode.TextCenter
        pText.VerticalMode = TextVerticalMode.TextVerticalMid
        ' With centred justification, AutoCAD places the text by AlignmentPoint, so it is set to
        ' the same point as Position.
        pText.AlignmentPoint = pText.Position
        pText.Rotation = A
        pText.TextStyleId = GetTextStyle()

        Dim pBuff As New ResultBuffer()
        ' Group 1001 carries the application name and group 1070 a 16-bit integer, here 12.
        pBuff.Add(New TypedValue(1001, "fenvilix"))
        pBuff.Add(New TypedValue(1070, 12))
        pText.XData = pBuff
        pText.Layer = "E计算_分步筋"
        Return pText
    End Function
    ''' <summary>
    ''' Counts positions across a gap. Half a spacing comes off the gap, the rest is divided by the
    ''' spacing and rounded half up by its fraction, and one is added. Example: gap 1000 with
    ''' spacing 200 gives 900/200 = 4.5, rounded to 5, so 6 is returned; a gap of 50 gives -0.25,
    ''' truncated to 0, so 1 is returned.
    ''' </summary>
    Public Shared Function GetFenSL(ByVal X1 As Double, ByVal X2 As Double, ByVal jj As Integer) As Integer
        Dim L = Math.Abs(X2 - X1)
        L -= jj * 0.5
        Dim a = L / jj
        Dim b = Math.Truncate(a)
        Dim c = a - b
        If c >= 0.5 Then
            b += 1
        End If
        Return Math.Abs(b) + 1
    End Function
    ''' <summary>
    ''' Draws one bar across the selected support lines at a picked base line. An end at a support
    ''' pair is anchored by Eval of 板属性.底筋锚入, and an end at a lone line is held back by 保护层. Bars
    ''' are then counted along every base line as in 盖筋, and a "#" text can supply the number.
    ''' </summary>
    Public Shared Function 底筋单向(ByVal duo As Boolean) As Boolean

        Using Tr As Transaction = 数据库.TransactionManager.StartTransaction
            '选择底筋

            Dim Filter As SelectionFilter, Res As PromptSelectionResult
            Dim values(8 - 1) As TypedValue
            values(0) = New TypedValue(DxfCode.Operator, "<or")
            values(1) = New TypedValue(DxfCode.Start, "LINE")
            values(2) = New TypedValue(DxfCode.Start, "TEXT")
            values(3) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
            values(4) = New TypedValue(DxfCode.Start, "POLYLINE")
            values(5) = New TypedValue(DxfCode.Start, "DIMENSION")
            values(6) = New TypedValue(DxfCode.Start, "INSERT")
            values(7) = New TypedValue(DxfCode.Operator, "or>")
            Filter = New SelectionFilter(values)
            Res = 文档.Editor.GetSelection(Filter)

            If Res.Status = PromptStatus.OK Then


                '获取基线所在轴网

                Dim LinesV As List(Of X_LineD) = GetLineS(duo)
                If LinesV.Count = 0 Then
                    Return False
                End If

                Dim set_r As SelectionSet = Res.Value

                Dim JJ_G = 平板计算.GjLabel

                Dim lines As New List(Of X_LineD)
                Dim db_Label As New 底筋标注
                Dim texts As New List(Of Entity)
                Dim pline As New List(Of Entity)
                Dim strNO As String = ""
                Dim 方向角度 As Double = 0

                Dim 是第一根 As Boolean = True
                Dim 原点 As Point3d


                For Each uid As SelectedObject In set_r
                    If IsDBNull(uid) = False Then
                        Dim Obj As Entity = Tr.GetObject(uid.ObjectId, OpenMode.ForWrite)
                        If TypeOf (Obj) Is Line Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                Dim L As Line = CType(Obj, Line)
                                If NewModule.GetDbLineLength(L) > 300 Then
                                    If 是第一根 = True Then
                                        If Math.Abs(L.StartPoint.X - L.EndPoint.X) < 30 Or
                                            Math.Abs(L.StartPoint.Y - L.EndPoint.Y) < 30 Then
                                        Else
                                            方向角度 = L.Angle
                                            原点 = L.StartPoint
                                        End If

                                        是第一根 = False
                                    End If

                                    If 方向角度 = 0 Then
                                        lines.Add(New X_LineD(L))
                                    Else
                                        lines.Add(New X_LineD(L).Rotation(原点, -方向角度))
                                    End If
                                End If
                            End If
                        ElseIf TypeOf (Obj) Is DBText Then

                            ' A "#" text sets the number as in 底筋. Other texts feed db_Label but
                            ' are not added to texts, so they stay in the drawing.
                            Dim dbt As DBText = Obj
                            Dim strC As String = dbt.TextString
                            If strC.StartsWith("#") Then
                                If strNO = "" Then
                                    strNO = strC.Substring(1)
                                End If
                            Else
                                db_Label.Add(dbt, 板属性)
                            End If

                        ElseIf TypeOf (Obj) Is Polyline Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                pline.Add(Obj)
                            End If
                        ElseIf TypeOf (Obj) Is Polyline2d Then
                            If Obj.GetXDataForApplication("fenvilix") Is Nothing Then
                                pline.Add(Obj)
                            End If
                        ElseIf TypeOf (Obj) Is BlockReference Then
                            Dim blk As BlockReference = Obj
                            Dim ac As AttributeCollection = blk.AttributeCollection
                            If ac.Count = 1 Then
                                Dim attRef As AttributeReference = Tr.GetObject(ac(0), OpenMode.ForRead)
                                db_Label.Add(attRef.TextString, 板属性)
                            End If

                        End If
                    End If
                Next

                ' When db_Label reports isNULL, "?" is passed through the same Add call.
                If db_Label.isNULL Then db_Label.Add("?", 板属性)

                ' GetAnchorBar receives JJ_G before the line check, so it runs even when no lines
                ' qualify.
                db_Label.GetAnchorBar(JJ_G)
                If lines.Count > 0 Then

                    ' 横向 is decided by lines(0), as in 盖筋.
                    Dim 横向 = True : Dim line1 = lines(0)

                    If Math.Abs(line1.StartY - lines(0).EndY) > 50 Then
                        横向 = False
                    End If

                    Dim LSD As New List(Of Double)
                    For i = 0 To lines.Count - 1
                        Dim Lit As X_LineD = lines(i)

                        If 横向 Then
                            If Math.Abs(Lit.StartY - Lit.EndY) < 50 Then
                                LSD.Add(Lit.StartY)
                            End If
                        Else
                            If Math.Abs(Lit.StartX - Lit.EndX) < 50 Then
                                LSD.Add(Lit.StartX)
                            End If
                        End If

                    Next

                    Dim LS_D = LSD.Distinct.OrderBy(Function(p) p).ToList
                    Distinct(LS_D)
                    Dim LenLS As Integer = LS_D.Count
                    If LenLS > 1 Then

                        ' The first base line is turned into the local frame and flattened, so
                        ' Middle gives the crossing position.
                        line1 = LinesV(0)
                        If 方向角度 <> 0 Then
                            line1 = line1.Rotation(原点, -方向角度)
                        End If

                        If 横向 Then
                            line1.EndY = line1.StartY
                        Else
                            line1.EndX = line1.StartX
                        End If
                        Dim pt_ = line1.Middle
                        Dim L1 As Integer = 0
                        Dim bar As X_LineD
                        If 横向 Then

                            ' The bar moves from the base line's midpoint toward lower coordinates
                            ' by 20% of the base line's length; a 3000 line moves it 600.
                            pt_(0) -= line1.Length * 0.2

                            ' With two lines, the bar stops 保护层 inside each. With an odd count
                            ' above two, the narrower outer gap marks the pair. For LS_D 0, 200,
                            ' 4200, LenW 200 < 4000, so the start is anchored at LS_D(1) minus the
                            ' evaluated anchorage and the end stops 保护层 short of 4200. Even counts
                            ' anchor both ends.
                            If LenLS = 2 Then
                                bar = New X_LineD(pt_(0), LS_D(0) + 板属性.保护层, pt_(0), LS_D.Last - 板属性.保护层)
                            Else
                                Dim LenW = LS_D(1) - LS_D(0)
                                Dim LenW1 = LS_D(LS_D.Count - 1) - LS_D(LS_D.Count - 2)
                                If LenLS Mod 2 > 0 Then
                                    If LenW < LenW1 Then
                                        bar = New X_LineD(pt_(0), LS_D(1) - Val(Eval(板属性.底筋锚入, "W", LenW)), pt_(0), LS_D.Last - 板属性.保护层)
                                    Else
                                        bar = New X_LineD(pt_(0), LS_D(0) + 板属性.保护层, pt_(0), LS_D(LS_D.Count - 2) + Val(Eval(板属性.底筋锚入, "W", LenW1)))
                                    End If

                                Else
                                    bar = New X_LineD(pt_(0), LS_D(1) - Val(Eval(板属性.底筋锚入, "W", LenW)), pt_(0), LS_D(LS_D.Count - 2) + Val(Eval(板属性.底筋锚入, "W", LenW1)))

                                End If
                            End If

                            Dim Lx = bar.Length
                            ' Along Y, the end is lengthened by 取整 called with 0; the other
                            ' orientation uses GetInteger instead.
                            bar.EndY += 板属性.取整(0, Lx)
                        Else
                            pt_(1) -= line1.Length * 0.2

                            If LenLS = 2 Then
                                bar = New X_LineD(LS_D(0) + 板属性.保护层, pt_(1), LS_D.Last - 板属性.保护层, pt_(1))
                            Else
                                Dim LenW = LS_D(1) - LS_D(0)
                                Dim LenW1 = LS_D(LS_D.Count - 1) - LS_D(LS_D.Count - 2)
                                If LenLS Mod 2 > 0 Then
                                    If LenW < LenW1 Then

                                        bar = New X_LineD(LS_D(1) - Val(Eval(板属性.底筋锚入, "W", LenW)), pt_(1), LS_D.Last - 板属性.保护层, pt_(1))
                                    Else
                                        bar = New X_LineD(LS_D(0) + 板属性.保护层, pt_(1), LS_D(LS_D.Count - 2) + Val(Eval(板属性.底筋锚入, "W", LenW1)), pt_(1))
                                    End If

                                Else
                                    bar = New X_LineD(LS_D(1) - Val(Eval(板属性.底筋锚入, "W", LenW)), pt_(1), LS_D(LS_D.Count - 2) + Val(Eval(板属性.底筋锚入, "W", LenW1)), pt_(1))

                                End If

                            End If
                            Dim Lx = bar.Length
                            bar.EndX += GetInteger(Lx)

                        End If

                        Select Case L1
                            Case 1
                                L1 = (LS_D(0) - If(横向, bar.StartY, bar.StartX)) / 2
                            Case 2
                                L1 = LS_D(1) - If(横向, bar.StartY, bar.StartX) + (If(横向, bar.EndY, bar.EndX) - LS_D(1)) / 2
                            Case Else
                                L1 = bar.Length * 0.5
                        End Select

                        ' The bar returns to drawing coordinates before it is counted and drawn.
                        If 方向角度 <> 0 Then
                            bar = bar.Rotation(原点, 方向角度)
                        End If

                        Dim JSL As Integer = 0
                        Dim Le = lines(0)

                        If 方向角度 <> 0 Then
                            Le = Le.Rotation(原点, 方向角度)
                        End If

                        ' Each picked base line contributes the count for its ends' RecentlyPt
                        ' segment on lines(0), at JJ_G.Rate with 起步距.
                        For n = 0 To LinesV.Count - 1

                            Dim Le1 = New X_LineD(Le.RecentlyPt(LinesV(n).SPoint),
                                           Le.RecentlyPt(LinesV(n).EPoint))
                            JSL += GetQuantity(Le1.Length, JJ_G.Rate, 板属性.起步距)
                        Next

                        ' A zero count returns True without Commit, so the transaction aborts and
                        ' nothing is drawn or erased.
                        If JSL <= 0 Then
                            Return True
                        Else

                            If JSL > 0 And JJ_G.Value2 > 0 Then
                                Dim jsl1 = CInt(JSL / 2)
                                JJ_G.Count1 = jsl1
                                JJ_G.Count2 = JSL - jsl1
                            Else
                                JJ_G.Count1 = JSL
                                JJ_G.Count2 = 0
                            End If
                            Dim pBlockTable As BlockTable = Tr.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                            Dim pSpaceBlock As BlockTableRecord = Tr.GetObject(pBlockTable.Item(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                            Dim pLine1 As Line = bar.Line
                            pLine1.SetDatabaseDefaults()
                            pSpaceBlock.AppendEntity(pLine1)
                            Tr.AddNewlyCreatedDBObject(pLine1, True)


                            pLine1.Layer = "E计算_板底筋"
                            ' A "#" number takes priority; otherwise RaiseNO supplies one and the
                            ' grid is refreshed.
                            Dim strN As String = strNO
                            If strN = "" Then
                                strN = RaiseNO(板属性.编号)
                                平板计算.PropertyGrid.SelectedObject = 板属性
                            End If
                            ' Both points are zero, and the text length is 70% of the drawn line.
                            pLine1.XData = CalSteelLine.SetNewXData(11,
                                                                JJ_G.Text4,
                                                                strN,
                                                               JJ_G.Text3,
                                                                New Point3d(0, 0, 0),
                                                                New Point3d(0, 0, 0),
                                                                NewModule.GetDbLineLength(pLine1) * 0.7,
                                                                New Point3d(板属性.字高, 板属性.字高, 板属性.字高))
                            ' The selected polylines are erased only after the bar has been drawn.
                            For j = 0 To pline.Count - 1
                                pline(j).Erase(True)
                            Next
                            For j = 0 To texts.Count - 1
                                texts(j).Erase(True)
                            Next

                        End If


                    End If
                End If
                Tr.Commit()
            Else
                Return False
            End If

        End Using

        Return True

    End Function

End Class
