' Builds and maintains polylines that lay out a run of parallel bars between two skewed edges,
' storing the whole layout as fenvilix XData on the polyline. Establish turns four edge lines and
' two points into a local frame whose x axis runs from F1 to F2. It records edges, gaps, offsets
' and spec texts as 14 XData items, then calls GetPlinePt for the vertices. GetPointS makes bar
' endpoints in that frame and GetPlinePt maps them back to world coordinates; ToUpdate reruns this
' path on an existing polyline. GetLine and GetData read a finished polyline back, one for a
' single bar, the other for a schedule row.
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Math
Public Class CalSpecialLine
    ''' <summary>
    ''' Each bar is two consecutive vertices, so bar k sits on vertices 2k-2 and 2k-1, and the Z of
    ''' XData item 13 names k. Example: Z = 3 gives index 5, so the segment from vertex 4 to vertex
    ''' 5. A Z below 1 falls back to the first bar, and an index past the end is clamped to the last
    ''' vertex.
    ''' </summary>
    Public Shared Function GetLine(line As Polyline, Value As ResultBuffer) As X_LineD
        Dim Pt2 = DirectCast(Value(13).Value, Point3d)
        Dim Pt2Z = CInt(Pt2.Z)
        If Pt2Z < 1 Then Pt2Z = 1'默认第一段
        Pt2Z = Pt2Z * 2 - 1 '顶点标记
        If Pt2Z > line.NumberOfVertices - 1 Then Pt2Z = line.NumberOfVertices - 1
        Dim PtA = line.GetPoint3dAt(Pt2Z - 1)
        Dim PtB = line.GetPoint3dAt(Pt2Z)
        Return New X_LineD(PtA, PtB)
    End Function
    ''' <summary>
    ''' Regenerates the points from XData so the polyline follows changed edges, range or spacing;
    ''' fewer than four points (under two bars) leaves it untouched. Vertices are removed from the
    ''' end down to index 1 so that indices still to be removed do not shift, and vertex 0 is moved
    ''' rather than removed so the polyline is never emptied.
    ''' </summary>
    Public Shared Sub ToUpdate(Line As Polyline, XD As ResultBuffer)
        Dim tPts = GetPlinePt(XD)
        If tPts.Count <= 3 Then Exit Sub
        '先删除顶点
        For i = Line.NumberOfVertices - 1 To 1 Step -1
            Line.RemoveVertexAt(i)
        Next
        Line.SetPointAt(0, tPts(0))
        Dim k As Integer = 1
        For t = 1 To tPts.Count - 1
            Line.AddVertexAt(k, tPts(t), 0, 0, 0)
            k += 1
        Next
        ' Z of item 13 holds the middle bar number that GetLine reads. The point count is always
        ' even, and a half rounds up, so 20 points give 5 and 10 points give 3.
        Dim VG = (tPts.Count + 2) \ 4
        Dim Pt2 = DirectCast(XD(13).Value, Point3d)
        Pt2 = New Point3d(Pt2.X, Pt2.Y, VG)
        XD = ModifyXdata(XD, 13, New TypedValue(1010, Pt2))
        ' The item 2 text is reparsed so its kind, value and trailing text survive while its
        ' leading bar count becomes half the point count, one per bar.
        Dim Txt4 As String = XD(2).Value
        Dim JJ1 = New OddsBet(Txt4, False)
        Dim Txt2 = CInt(tPts.Count / 2) & JJ1.Kind1 & JJ1.Value1 & JJ1.Text3
        XD = ModifyXdata(XD, 2, New TypedValue(1000, Txt2))
        ' ModifyXdata returns new buffers, so nothing reaches the polyline until this assignment.
        Line.XData = XD
    End Sub
    ''' <summary>
    ''' Rotates each local point by the angle of item 10 (the F1 to F2 vector) and shifts it by item
    ''' 9 (F1), undoing the frame set up in Establish. GetPointS fills oCo and oSi before the
    ''' projection runs.
    ''' </summary>
    Public Shared Function GetPlinePt(XV As ResultBuffer) As List(Of Point2d)
        Dim oCo, oSi As Double
        Dim P3d = DirectCast(XV(9).Value, Point3d)
        Dim PointS = GetPointS(XV, oCo, oSi)
        Return PointS.Select(Function(u) New Point2d(u(0) * oCo - u(1) * oSi + P3d.X, u(0) * oSi + u(1) * oCo + P3d.Y)).ToList
    End Function
    ''' <summary>
    ''' Makes bar endpoint pairs in a frame with F1 at the origin and F2 on the positive x axis at
    ''' the length of item 10. Items 7 and 8 are formulas evaluated with d and D bound to the spec's
    ''' Value1 and W and w bound to each edge's stored gap, giving how far each end reaches past its
    ''' edge.
    ''' </summary>
    Public Shared Function GetPointS(XV As ResultBuffer, ByRef oCo As Double, ByRef oSi As Double) As List(Of Double())
        Dim P1 = DirectCast(XV(11).Value, Point3d)
        Dim P2 = DirectCast(XV(12).Value, Point3d)
        Dim Txt4 As String = XV(2).Value
        Dim JJ = New OddsBet(Txt4, False)
        Dim DTxt1 As String = XV(7).Value
        Dim DTxt2 As String = XV(8).Value
        Dim Dis1 = Val(NumEval.Eval(DTxt1, "d", JJ.Value1, "D", JJ.Value1, "W", P1.Z, "w", P1.Z))
        Dim Dis2 = Val(NumEval.Eval(DTxt2, "d", JJ.Value1, "D", JJ.Value1, "W", P2.Z, "w", P2.Z))
        Dim P3 = DirectCast(XV(10).Value, Point3d)
        Dim L1 = New X_LineD(0, 0, P3.X, P3.Y)
        Dim oAngle = L1.Angle
        oCo = Cos(oAngle)
        oSi = Sin(oAngle)
        L1.EndX = L1.Length
        L1.EndY = 0
        ' Sliding an edge of direction (cos, sin) along x by Dis/sin moves it a perpendicular
        ' distance Dis, so the left edge goes out to negative x and the right edge past L1's end.
        ' Example: Dis1 = 100 on an edge at 30 degrees (sin 0.5) starts Ly at x = -200.
        Dim xdis = -Abs(Dis1 / P1.Y)
        Dim xdi2 = xdis + P1.X
        Dim Ly = New X_LineD(xdis, 0, xdi2, P1.Y)
        xdis = L1.EndX + Abs(Dis2 / P2.Y)
        xdi2 = xdis + P2.X
        Dim Rx = New X_LineD(xdis, 0, xdi2, P2.Y)
        ' Item 13 X is the start offset across the frame and Y the signed extent, whose sign picks
        ' the walking direction. Rows start 50 in and step by Rate while short of the end; each
        ' row y = T2 crosses both shifted edges, adding the left then the right endpoint. Example:
        ' X = 0, Y = 1000, Rate = 200 gives rows 50, 250, 450, 650, 850, so 10 points.
        Dim P4 = DirectCast(XV(13).Value, Point3d)
        Dim Pt2s As New List(Of Double())
        If P4.Y > 0 Then
            Dim T2 = P4.X + 50
            While T2 < P4.X + P4.Y
                Dim L2 = New X_LineD(0, T2, 10, T2)
                Dim Pi1 = L2.IntersectPt(Ly)
                Dim Pi2 = L2.IntersectPt(Rx)
                Pt2s.Add(Pi1)
                Pt2s.Add(Pi2)
                T2 = T2 + JJ.Rate
                ' With a Rate below 1 the loop stops after a single bar.
                If JJ.Rate < 1 Then Exit While
            End While
        Else
            Dim T2 = P4.X - 50
            While T2 > P4.X + P4.Y
                Dim L2 = New X_LineD(0, T2, 10, T2)
                Dim Pi1 = L2.IntersectPt(Ly)
                Dim Pi2 = L2.IntersectPt(Rx)
                Pt2s.Add(Pi1)
                Pt2s.Add(Pi2)
                T2 = T2 - JJ.Rate
                If JJ.Rate < 1 Then Exit While
            End While
        End If
        Return Pt2s
    End Function
    ''' <summary>
    ''' Interactive path. lg and rg are the distances from the start points of L2 and L4 to the
    ''' points RecentlyPt returns on L1 and L3. F1 and F2 are where the rotated picked line crosses
    ''' L2 and L3. Picking the same line for L2 and L3 ends here with nothing drawn.
    ''' </summary>
    Public Shared Sub Establish(L1 As Line, L2 As Line, L3 As Line, L4 As Line, Pt1 As Point3d, Pt2 As Point3d)
        If L2.Equals(L3) Then Exit Sub
        Dim Line1 = New X_LineD(L1)
        Dim Line2 = New X_LineD(L2)
        Dim Line3 = New X_LineD(L3)
        Dim Line4 = New X_LineD(L4)


        Dim gapLine As New X_LineD(Line1.RecentlyPt(Line2.SPoint), Line2.SPoint)
        Dim lg = CInt(gapLine.Length)
        gapLine = New X_LineD(Line3.RecentlyPt(Line4.SPoint), Line4.SPoint)
        Dim rg = CInt(gapLine.Length)

        Dim L5 = New X_LineD(Pt1, Pt2)
        Dim L6 = L5.Rotation
        '判断是否平行
        If L6.isParallel(Line1) Or L6.isParallel(Line2) Or L6.isParallel(Line3) Or L6.isParallel(Line4) Then Exit Sub
        '两斜面端点
        Dim F1 = L6.IntersectPt(Line2)
        Dim F2 = L6.IntersectPt(Line3)
        '第二次旋转
        L6 = New X_LineD(F1, F2)
        Dim oAngle = L6.Angle
        Dim oCo = Cos(oAngle)
        Dim oSi = Sin(oAngle)
        ' Rotating the edges and the picked line about F1 by the F1 to F2 angle makes items 11 to
        ' 13 hold directions and offsets relative to that axis.
        Line2 = Line2.Clockwise(F1, oSi, oCo)
        Line3 = Line3.Clockwise(F1, oSi, oCo)
        L5 = L5.Clockwise(F1, oSi, oCo)
        Dim Lskm = Line2.Angle
        Dim Rskm = Line3.Angle

        Dim hh = Expression.RaiseNO(钢筋工具.设置.Number)
        钢筋工具.Grid.SelectedObject = 钢筋工具.设置

        Dim XV = New ResultBuffer '创建或修改筋对象的拓展数据

        ' Entry order is fixed because GetPointS, GetLine, ToUpdate and GetData read by index: 0
        ' application name, 2 spec text, 3 number, 4 and 5 hooks, 6 text height, 7 and 8 extension
        ' formulas, 9 F1, 10 F2 minus F1, 11 and 12 edge cos, sin and gap, 13 start offset, extent
        ' and middle bar.
        XV.Add(New TypedValue(1001, "fenvilix"))
        XV.Add(New TypedValue(1070, 11))

        XV.Add(New TypedValue(1000, 钢筋工具.CurrentJJBiao.Text))
        XV.Add(New TypedValue(1000, hh))
        XV.Add(New TypedValue(1010, 钢筋工具.左钩长))
        XV.Add(New TypedValue(1010, 钢筋工具.右钩长))
        Dim th = 钢筋工具.设置.TextHeight
        XV.Add(New TypedValue(1010, New Point3d(th, th, th)))
        Dim V1 = 钢筋工具.设置.伸入支座
        XV.Add(New TypedValue(1000, V1))
        XV.Add(New TypedValue(1000, V1))
        XV.Add(New TypedValue(1011, New Point3d(F1(0), F1(1), 0)))
        XV.Add(New TypedValue(1010, New Point3d(F2(0) - F1(0), F2(1) - F1(1), 0)))
        XV.Add(New TypedValue(1010, New Point3d(Cos(Lskm), Sin(Lskm), lg)))
        XV.Add(New TypedValue(1010, New Point3d(Cos(Rskm), Sin(Rskm), rg)))
        XV.Add(New TypedValue(1010, New Point3d(L5.StartY - F1(1), L5.EndY - L5.StartY, 0)))
        Dim Pts = GetPlinePt(XV)
        ' Fewer than four points means fewer than two bars, so nothing is drawn.
        If Pts.Count < 4 Then Exit Sub
        ' Same middle-bar and count update as in ToUpdate, done here before the polyline exists.
        Dim VG = (Pts.Count + 2) \ 4
        Dim PtV = DirectCast(XV(13).Value, Point3d)
        PtV = New Point3d(PtV.X, PtV.Y, VG)
        XV = ModifyXdata(XV, 13, New TypedValue(1010, PtV))
        Dim Cnt = CInt(Pts.Count / 2)
        Dim Txt2 = Cnt & 钢筋工具.CurrentJJBiao.Kind1 & 钢筋工具.CurrentJJBiao.Value1 & 钢筋工具.CurrentJJBiao.Text3
        XV = ModifyXdata(XV, 2, New TypedValue(1000, Txt2))

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        ' The polyline is added to model space of the active drawing, on the layer that 布置异形板
        ' creates, in one committed transaction.
        Using trans As Transaction = db.TransactionManager.StartTransaction
            Dim block As BlockTable = DirectCast(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim blockrecord As BlockTableRecord = DirectCast(trans.GetObject(block(BlockTableRecord.ModelSpace),
                                                                             OpenMode.ForWrite), BlockTableRecord)
            Dim Line As New Polyline
            Line.SetDatabaseDefaults()
            For i As Int32 = 0 To Pts.Count - 1
                Line.AddVertexAt(i, Pts(i), 0, 0, 0) 'Add Vertex to the line
            Next
            Line.XData = XV
            Line.Layer = "E计算_异形筋"
            blockrecord.AppendEntity(Line)
            trans.AddNewlyCreatedDBObject(Line, True)
            trans.Commit()
        End Using

    End Sub
    ''' <summary>
    ''' Builds a new buffer equal to Data with entry n swapped for V; Data is left as is, so callers
    ''' must keep the returned buffer. An n outside the range copies Data unchanged.
    ''' </summary>
    Public Shared Function ModifyXdata(Data As ResultBuffer, n As Int32, V As TypedValue) As ResultBuffer
        Dim DS = Data.AsArray
        Dim Value = New ResultBuffer
        For i = 0 To DS.Length - 1
            If i = n Then
                Value.Add(V)
            Else
                Value.Add(DS(i))
            End If
        Next
        Return Value

    End Function
    ''' <summary>
    ''' Turns a world vector into the local frame by rotating it by minus the item 10 angle, with no
    ''' translation, reversing the rotation in GetPlinePt. V is replaced by a new two-element array.
    ''' Example: item 10 along +y (90 degrees) maps (1, 0) to (0, -1).
    ''' </summary>
    Public Shared Sub Arrangement(XV As ResultBuffer, ByRef V As Double())
        Dim Pt1 = DirectCast(XV(10).Value, Point3d)
        Dim L1 = New X_LineD(0, 0, Pt1.X, Pt1.Y)
        Dim oAngle = L1.Angle
        Dim oCo = Cos(oAngle)
        Dim oSi = Sin(oAngle)
        Dim X = V(0) * oCo + V(1) * oSi
        Dim Y = V(1) * oCo - V(0) * oSi
        V = New Double() {X, Y}
    End Sub
    ''' <summary>
    ''' Prepares the layer and parses the spacing spec and hook lengths once, then repeats placement
    ''' until 布置异形板2 returns False. A spec whose Rate is 0 ends the command before any pick.
    ''' </summary>
    <CommandMethod("GangJingToolYixing")> _
    Public Shared Sub 布置异形板()
        AddLayer("E计算_异形筋")
        钢筋工具.CurrentJJBiao = New OddsBet(钢筋工具.设置.SpacingSpec, False)
        If 钢筋工具.CurrentJJBiao.Rate = 0 Then Exit Sub
        钢筋工具.左钩长 = CalSteelLine.GetDanPot(钢筋工具.设置.LeftHook)
        钢筋工具.右钩长 = CalSteelLine.GetDanPot(钢筋工具.设置.RightHook)
        Do
        Loop While 布置异形板2()
    End Sub
    ''' <summary>
    ''' Returns False, ending the command loop, when any of the four picks is not a Line or either
    ''' point is cancelled; each accepted line is passed to DrawVector for feedback. True means one
    ''' placement was attempted, whether or not Establish drew anything.
    ''' </summary>
    Private Shared Function 布置异形板2() As Boolean
        Dim AA = Function(Lx As Entity) As Boolean
                     If Not TypeOf Lx Is Line Then Return True
                     Dim Line = DirectCast(Lx, Line)
                     DrawVector(Line.StartPoint, Line.EndPoint, Line.ColorIndex, True)
                     Return False
                 End Function
        Dim L1 = 单选对象("选择边线") : If AA(L1) Then Return False
        Dim L2 = 单选对象("选择边线") : If AA(L2) Then Return False
        Dim L3 = 单选对象("选择边线") : If AA(L3) Then Return False
        Dim L4 = 单选对象("选择边线") : If AA(L4) Then Return False
        Dim PtS1 = COM_GetPoint("布置起点")
        If PtS1 Is Nothing Then Return False
        Dim PtS2 = COM_GetPoint(PtS1, "布置起点")
        If PtS2 Is Nothing Then Return False
        Establish(L1, L2, L3, L4, New Point3d(PtS1(0), PtS1(1), 0), New Point3d(PtS2(0), PtS2(1), 0))
        Return True
    End Function
    ''' <summary>
    ''' Adds one schedule row to OutArr under the number text of item 3, appending when the key
    ''' exists; polylines with fewer than four vertices are skipped. The row is the string "0|kind
    ''' value|shape code|lengths|note" paired with Count1.
    ''' </summary>
    Public Shared Sub GetData(Lx As Polyline, OutArr As Dictionary(Of String, List(Of Object)))
        Dim Num = Lx.NumberOfVertices - 1
        If Num < 3 Then Exit Sub
        Dim RB = Lx.GetXDataForApplication("fenvilix")
        Dim tArr As New List(Of Object)
        Dim Txt4 As String = RB(2).Value
        Dim Txt1 As String = RB(3).Value
        Dim JJ = New OddsBet(Txt4, False)
        Dim Txt2 = JJ.Text3
        ' LgA is the last bar and LgB the first; assigning to Long rounds each distance to a whole
        ' number.
        Dim LgA As Long = Lx.GetPoint2dAt(Num - 1).GetDistanceTo(Lx.GetPoint2dAt(Num))
        Dim LgB As Long = Lx.GetPoint2dAt(0).GetDistanceTo(Lx.GetPoint2dAt(1))
        '根据长度计算起始端钩
        Dim lg = CInt(LgA + GetInteger(LgA))
        Dim Txt3 As String = lg
        ' Bars differing by more than 50 are reported as a length range, and the note gains the
        ' per-bar change: the spread divided by Count1 - 1 gaps.
        If Abs(LgB - LgA) > 50 Then
            Dim GG = CInt(LgB + GetInteger(LgB))
            Txt3 = Txt3 & "~" & GG
            Txt2 = " 变量" & CInt(Abs(GG - lg) / (JJ.Count1 - 1)) & " " & Txt2
        End If

        Dim LW1 = DirectCast(RB(4).Value, Point3d)
        Dim RW1 = DirectCast(RB(5).Value, Point3d)
        '下面求钩子长
        Dim DD1 = CInt(If(LW1.Y = 0, 0, Sqrt(LW1.X ^ 2 + LW1.Y ^ 2)))
        Dim DD2 = CInt(If(RW1.Y = 0, 0, Sqrt(RW1.X ^ 2 + RW1.Y ^ 2)))
        Dim wgi = ""
        If DD1 > 0 Then
            wgi = If(LW1.Z = 0, "", Abs(CInt(LW1.Z)) & ";") & DD1 & ";"
        End If
        Dim wgj = ""
        If DD2 > 0 Then
            wgj = ";" & DD2 & If(RW1.Z = 0, "", ";" & Abs(CInt(RW1.Z)))
        End If
        Txt3 = wgi & Txt3 & wgj

        Dim WG = CalSteelLine.GetWg2(LW1, RW1)
        If WG(0).Length = 1 Then WG(0) = "0" & WG(0)
        If WG(1).Length = 1 Then WG(1) = "0" & WG(1)
        ' The segment count is the number of semicolons plus one. Example: "100;200;3000;200" has
        ' three, so 4, and the shape code is that count followed by the two two-character hook
        ' codes.
        Dim TshA = Txt3.Sum(Function(T) If(T = ";", 1, 0)) + 1

        Dim Tsh = TshA.ToString & WG(0) & WG(1)
        Dim Format = "{0}|{1}|{2}|{3}|{4}"
        tArr.Add(New Object() {String.Format(Format, 0, JJ.Kind1 & JJ.Value1, Tsh, Txt3, Txt2), JJ.Count1})
        If OutArr.ContainsKey(Txt1) Then
            OutArr(Txt1).AddRange(tArr)
        Else
            OutArr.Add(Txt1, tArr)
        End If
    End Sub
    ''' <summary>
    ''' Non-interactive twin of the Sub Establish, with the same frame, gaps and XData layout but
    ''' all inputs from arguments; the polyline is returned without being added to a database.
    ''' Returns Nothing when the picked direction is parallel to an edge or fewer than two bars
    ''' result. Unlike the Sub, it does not compare Lb with Lc.
    ''' </summary>
    Public Shared Function Establish(ByVal jj As OddsBet, ByVal lgo As Point3d, ByVal rgo As Point3d, textH As Point3d,
                                     ByVal Ltb As String, ByVal Rtb As String, ByVal Ho As String,
                                     ByVal La As X_LineD, ByVal Lb As X_LineD, ByVal Lc As X_LineD, ByVal Ld As X_LineD, ByVal Pt1 As Point2d, ByVal Pt2 As Point2d) As Polyline

        Dim gapLine As New X_LineD(La.RecentlyPt(Lb.SPoint), Lb.SPoint)
        Dim lg = CInt(gapLine.Length)
        gapLine = New X_LineD(Lc.RecentlyPt(Ld.SPoint), Ld.SPoint)
        Dim rg = CInt(gapLine.Length)

        Dim L5 = New X_LineD(Pt1, Pt2)
        Dim L6 = L5.Rotation
        '判断是否平行
        If L6.isParallel(La) Or L6.isParallel(Lb) Or L6.isParallel(Lc) Or L6.isParallel(Ld) Then Return Nothing
        '两斜面端点
        Dim F1 = L6.IntersectPt(Lb)
        Dim F2 = L6.IntersectPt(Lc)
        '第二次旋转
        L6 = New X_LineD(F1, F2)
        Dim oAngle = L6.Angle
        Dim oCo = Cos(oAngle)
        Dim oSi = Sin(oAngle)
        Lb = Lb.Clockwise(F1, oSi, oCo)
        Lc = Lc.Clockwise(F1, oSi, oCo)
        L5 = L5.Clockwise(F1, oSi, oCo)
        Dim Lskm = Lb.Angle
        Dim Rskm = Lc.Angle

        Dim XV = New ResultBuffer '创建或修改筋对象的拓展数据
        XV.Add(New TypedValue(1001, "fenvilix"))
        XV.Add(New TypedValue(1070, 11))
        XV.Add(New TypedValue(1000, jj.Text))
        XV.Add(New TypedValue(1000, Ho))
        XV.Add(New TypedValue(1010, lgo))
        XV.Add(New TypedValue(1010, rgo))
        XV.Add(New TypedValue(1010, textH))
        XV.Add(New TypedValue(1000, Ltb))
        XV.Add(New TypedValue(1000, Rtb))
        XV.Add(New TypedValue(1011, New Point3d(F1(0), F1(1), 0)))
        XV.Add(New TypedValue(1010, New Point3d(F2(0) - F1(0), F2(1) - F1(1), 0)))
        XV.Add(New TypedValue(1010, New Point3d(Cos(Lskm), Sin(Lskm), lg)))
        XV.Add(New TypedValue(1010, New Point3d(Cos(Rskm), Sin(Rskm), rg)))
        XV.Add(New TypedValue(1010, New Point3d(L5.StartY - F1(1), L5.EndY - L5.StartY, 0)))
        Dim Pts = GetPlinePt(XV)
        If Pts.Count < 4 Then Return Nothing
        Dim VG = (Pts.Count + 2) \ 4
        Dim PtV = DirectCast(XV(13).Value, Point3d)
        PtV = New Point3d(PtV.X, PtV.Y, VG)
        XV = ModifyXdata(XV, 13, New TypedValue(1010, PtV))
        Dim Cnt = CInt(Pts.Count / 2)
        Dim Txt2 = Cnt & jj.Kind1 & jj.Value1 & jj.Text3
        XV = ModifyXdata(XV, 2, New TypedValue(1000, Txt2))

        Dim Line As New Polyline
        Line.SetDatabaseDefaults()
        For i = 0 To Pts.Count - 1
            Line.AddVertexAt(i, Pts(i), 0, 0, 0) 'Add Vertex to the line
        Next
        Line.XData = XV
        Return Line
    End Function
End Class
