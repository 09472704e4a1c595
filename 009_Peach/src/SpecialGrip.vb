' Supplies and moves grips for the same tagged polylines. For code 11 with at least two vertices,
' GetGripPoints adds grips at the midpoints of the first and last segments (indices 0 and 1). For
' lines not colored 1 it also adds a label grip (index 2), plus a midpoint grip (index −1) when
' the label shift is nonzero. MoveGripPointsAt inspects only the first moved grip: index 0 or 1
' rewrites item 13, while index 2 snaps a slot into item 13 and shifts item 10. Custom grips are
' then stripped so the base call moves only ordinary grips, and code 14 is forwarded to
' LangPolyline in both methods.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Public Class SpecialGrip
    Inherits GripOverrule
    Public Overrides Sub GetGripPoints(entity As Entity, grips As GripDataCollection, curViewUnitSize As Double, gripSize As Integer, curViewDir As Vector3d, bitFlags As GetGripPointsFlags)
        Dim pline As Polyline = entity
        Dim Data As ResultBuffer = pline.GetXDataForApplication("fenvilix")
        If Not Data Is Nothing Then
            If Data(1).Value = 11 Then
                ' This is the vertex count. With exactly 2 vertices, the first and last segments
                ' coincide, so both end grips sit on one point.
                Dim NumOfPoint As Integer = pline.NumberOfVertices
                If NumOfPoint > 1 Then
                    Dim Point1 As Point3d = pline.GetPoint3dAt(0)
                    Dim Point2 As Point3d = pline.GetPoint3dAt(1)
                    Dim Line_L As New X_LineD(Point1, Point2)
                    Dim Line_L_Middle As Double() = Line_L.Middle

                    Point1 = pline.GetPoint3dAt(NumOfPoint - 2)
                    Point2 = pline.GetPoint3dAt(NumOfPoint - 1)
                    Dim Line_R As New X_LineD(Point1, Point2)
                    Dim Line_R_Middle As Double() = Line_R.Middle
                    grips.Add(New LineGrip(New Point3d(Line_L_Middle(0), Line_L_Middle(1), 0), 0))
                    grips.Add(New LineGrip(New Point3d(Line_R_Middle(0), Line_R_Middle(1), 0), 1))
                    ' Color index 1 lines get only the two end grips, matching their
                    ' paired-segment drawing.
                    If pline.ColorIndex = 1 Then Return
                    Dim arrange_G As Point3d = Data(10).Value
                    Dim Line As X_LineD = CalSpecialLine.GetLine(pline, Data)
                    Dim Middle As Double() = Line.Middle
                    Dim Data_S As New CalSteelLine.Data(Line)
                    ' Grip 2 takes the same shift along the line that WorldDraw gives the labels.
                    ' When the shift is zero, this grip carries the hook data itself; otherwise a
                    ' separate index −1 grip at the unshifted middle carries it.
                    Dim GripG As New LineGrip(New Point3d(Middle(0) + Data_S.CosAngle * arrange_G.Z, Middle(1) + Data_S.SinAngle * arrange_G.Z, 0), 2)
                    If arrange_G.Z = 0 Then
                        GripG.GType = LineGrip.GripType.中点
                        GripG.LHook = Data(4).Value
                        GripG.RHook = Data(5).Value
                        GripG.TopHeight = 50
                        GripG.Data = Data_S
                    Else

                        Dim GripB As New LineGrip(New Point3d(Middle(0), Middle(1), 0), LineGrip.GripType.中点, -1)
                        GripB.LHook = Data(4).Value
                        GripB.RHook = Data(5).Value
                        GripB.TopHeight = 50
                        GripB.Data = Data_S
                        grips.Add(GripB)
                    End If
                    grips.Add(GripG)
                    Return
                End If

            ElseIf Data(1).Value = 14 Then
                LangPolyline.GetGripPoints(pline, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
                Return
            End If
        End If
        MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
    End Sub

    Public Overrides Sub MoveGripPointsAt(entity As Entity, grips As GripDataCollection, offset As Vector3d, bitFlags As MoveGripPointsFlags)
        Dim pline As Polyline = entity
        Dim Data As ResultBuffer = pline.GetXDataForApplication("fenvilix")
        If Data Is Nothing Then
            MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)
            Return
        End If
        Dim Arrange_G As Point3d
        Dim new_Data As ResultBuffer
        If Data(1).Value = 11 Then

            ' Only the first grip in the moved set decides the branch.
            If TypeOf grips(0) Is LineGrip Then
                Dim grip1 As LineGrip = grips(0)
                If grip1.Index = 0 Or grip1.Index = 1 Then

                    Dim pos As Double()
                    ' The array is handed to Arrangement and pos(1) is read afterwards. With
                    ' pos(1) = 20 and item 13 at (100,100,z), grip 0 gives (120,80) and grip 1
                    ' gives (100,120).
                    pos = {offset.X, offset.Y}
                    CalSpecialLine.Arrangement(Data, pos)
                    Arrange_G = Data(13).Value
                    If grip1.Index = 0 Then
                        Arrange_G = New Point3d(Arrange_G.X + pos(1), Arrange_G.Y - pos(1), Arrange_G.Z)
                    Else
                        Arrange_G = New Point3d(Arrange_G.X, Arrange_G.Y + pos(1), Arrange_G.Z)
                    End If
                    new_Data = CalSpecialLine.ModifyXdata(Data, 13, New TypedValue(1010, Arrange_G))
                    CalSpecialLine.ToUpdate(pline, new_Data)
                ElseIf grip1.Index = 2 Then
                    Dim dist_x As Double = 0, dist_y As Double = 0
                    Dim data_A As Point3d = Data(9).Value
                    Dim pointS As System.Collections.Generic.List(Of Double()) = CalSpecialLine.GetPointS(Data, dist_x, dist_y)
                    ' dist_along projects the offset onto (dist_x, dist_y) and dist_across takes
                    ' the perpendicular part. With direction (1,0) and offset (30,40), these are
                    ' 30 and 40.
                    Dim dist_along As Double = offset.X * dist_x + offset.Y * dist_y
                    Dim dist_across As Double = offset.Y * dist_x - offset.X * dist_y

                    Arrange_G = Data(13).Value
                    Dim Point1 As Point3d = Data(10).Value
                    Dim cur_slot As Integer = Arrange_G.Z
                    ' More than three points means at least two slots, so pointS(2) exists for
                    ' measuring the spacing.
                    If pointS.Count > 3 Then
                        ' The slot number in Arrange_G.Z is 1-based with two points per slot, so
                        ' slot n starts at index 2n−2. A slot outside the list falls back to the
                        ' first.
                        Dim start_index As Integer = cur_slot * 2 - 2

                        If start_index < 0 Or start_index > pointS.Count - 1 Then start_index = 0
                        Dim target_y As Double = pointS(start_index)(1) + dist_across
                        ' Half the Y spacing of the first two slots is the snap tolerance. The
                        ' first slot within it wins; if none matches, new_slot ends one past the
                        ' last slot. With slot Y values 0, 100 and 200, slot 1 and dist_across 160
                        ' give target 160, and slot 3 is chosen.
                        Dim half_spacing As Double = Math.Abs((pointS(2)(1) - pointS(0)(1))) / 2
                        Dim new_slot As Integer = 1
                        For i = 0 To pointS.Count - 1 Step 2
                            If Math.Abs(target_y - pointS(i)(1)) < half_spacing Then Exit For
                            new_slot += 1
                        Next
                        Arrange_G = New Point3d(Arrange_G.X, Arrange_G.Y, new_slot)
                        Data = CalSpecialLine.ModifyXdata(Data, 13, New TypedValue(1010, Arrange_G))

                        ' Item 10's Z is the label shift WorldDraw reads. Data already holds the
                        ' new item 13, so both changes reach the entity together.
                        Point1 = New Point3d(Point1.X, Point1.Y, Point1.Z + dist_along)
                        pline.XData = CalSpecialLine.ModifyXdata(Data, 10, New TypedValue(1010, Point1))
                    End If
                End If
            End If

        ElseIf Data(1).Value = 14 Then
            If TypeOf grips(0) Is LangGripA Then
                Dim grip1 As LangGripA = grips(0)
                LangPolyline.MoveGripPointsAt(pline, grip1, offset, Data)
            End If
        End If
        ' Walking backwards keeps the indices valid while custom grips are removed, before the
        ' base call moves what remains.
        For i As Integer = grips.Count - 1 To 0 Step -1
            If TypeOf grips(i) Is LangGripA OrElse TypeOf grips(i) Is LineGrip Then
                grips.Remove(grips(i))
            End If
        Next
        MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)
    End Sub
End Class
