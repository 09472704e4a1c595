' Shows custom grips on Line entities that carry "fenvilix" xdata, and turns drags of those grips
' back into new xdata values. GetGripPoints reads a type code from xdata(1), which is 3, 5 or 6.
' From the stored widths, distances and offsets it places ArcGrip, TickGrip and OffsetGrip markers
' around the line. MoveGripPointsAt identifies the dragged marker by its class, by its position or
' by its OffsetGrip number, then recomputes the values and rewrites the xdata. Both passes derive
' tick positions through GetJtouS, so the drawn ticks and the re-measured ticks agree. Custom
' grips are removed before the base overrule is called.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD
Imports System.Math
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Controls
Imports Autodesk.AutoCAD.Runtime.Exception


''' <summary>
''' Each method reads the "fenvilix" xdata first; lines without it go straight to the base overrule
''' and keep only its grips.
''' </summary>
Public Class OverrulelineGrip
    Inherits GripOverrule
    
    ''' <summary>
    ''' Grips are added in a fixed order for each type code. MoveGripPointsAt tells them apart only
    ''' by class, by a matching point or by the Num given to OffsetGrip, so positions computed here
    ''' must match those recomputed there.
    ''' </summary>
    Overloads Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        Dim Line As Line = entity
        Dim xdata As ResultBuffer = Line.GetXDataForApplication("fenvilix")
        If xdata IsNot Nothing Then
            ' Type 3: xdata(4).X is a width across the line. One ArcGrip goes on each side of the
            ' midpoint, half that width away, plus one TickGrip for each tick in the expression
            ' string.
            If xdata(1).Value = 3 Then
                Dim DM As Point3d = xdata(4).Value
                Dim Ends As Point3d() = GetPointS(Line, DM.X)
                Dim GripT As New ArcGrip
                GripT.GripPoint = Ends(0)
                grips.Add(GripT)
                Dim GripT2 As New ArcGrip
                GripT2.GripPoint = Ends(1)
                grips.Add(GripT2)

                Dim Jtous As List(Of Point3d) = GetJtouS(Line, xdata)
                If Jtous IsNot Nothing Then
                    For Each Jtou As Point3d In Jtous
                        Dim JT As New TickGrip
                        JT.GripPoint = Jtou
                        grips.Add(JT)
                    Next
                End If
            ElseIf xdata(1).Value = 5 Then
                ' Type 5: xdata(4).X is a distance measured along the line. A single ArcGrip marks
                ' it, and ticks are added as for type 3.
                Dim Dx As Point3d = xdata(4).Value
                ' The helper line is extended by the stored distance and its start is taken as V1.
                ' After a further extension of 100, the segment from V1 to the new start is
                ' rotated about V1, and its end point becomes the grip.
                Dim X_Line As New X_LineD(Line)
                X_Line.Extension(Dx.X, 0)
                Dim V1 As Double() = X_Line.SPoint
                X_Line.Extension(100, 0)

                Dim X_Line2 As New X_LineD(V1, X_Line.SPoint)
                X_Line2 = X_Line2.Rotation(V1)
                Dim V2 As New Point3d(X_Line2.EndX, X_Line2.EndY, 0)
                Dim GripT3 As New ArcGrip
                GripT3.GripPoint = V2
                grips.Add(GripT3)

                Dim Jtous As List(Of Point3d) = GetJtouS(Line, xdata)
                If Jtous IsNot Nothing Then
                    For Each Jtou As Point3d In Jtous
                        Dim JT As New TickGrip
                        JT.GripPoint = Jtou
                        grips.Add(JT)
                    Next
                End If
            ElseIf xdata(1).Value = 6 Then
                ' Type 6: the along-line distance is stored in xdata(2) (written with group code
                ' 1041). xdata(4) and xdata(5) hold (DX, DY, DZ) offsets for the start side and
                ' the end side.
                Dim Z1 As Double = Line.Angle
                Dim sin1 As Double = Sin(Z1)
                Dim cos1 As Double = Cos(Z1)
                Dim dx1 As Double = xdata(2).Value
                Dim X_Line As New X_LineD(Line)
                X_Line.Extension(dx1, 0)
                Dim V1 As New Point3d(X_Line.StartX, X_Line.StartY, 0)
                X_Line.Extension(100, 0)
                Dim X_Line2 As New X_LineD(V1, X_Line.SPoint)
                ' Same construction as type 5, but with an explicit rotation of PI / 2.
                X_Line2 = X_Line2.Rotation(V1, PI / 2)
                Dim V2 As New Point3d(X_Line2.EndX, X_Line2.EndY, 0)
                Dim GripT3 As New ArcGrip
                GripT3.GripPoint = V2
                grips.Add(GripT3)
                Dim Jtous As List(Of Point3d) = GetJtouS(Line, xdata)
                If Jtous IsNot Nothing Then
                    For Each Jtou As Point3d In Jtous
                        Dim JT As New TickGrip
                        JT.GripPoint = Jtou
                        grips.Add(JT)
                    Next
                End If

                Dim V1_V2 As Vector3d = Line.EndPoint - Line.StartPoint
                Dim DX_DY_DZ As Point3d = xdata(4).value
                Dim DX As Double = DX_DY_DZ.X
                Dim DY As Double = DX_DY_DZ.Y
                Dim Dz As Double = DX_DY_DZ.Z
                ' Start side: V3 is DX back from the start along the line, and V4 is DY from V3
                ' along (-sin, cos). Grip 0 sits DZ further back from V4. When DZ is zero it sits
                ' 50 beyond V4 in the direction of DY's sign, so it never covers grip 1. E.g. a
                ' line at angle 0 from (0,0) with (200, 300, 0) gives grip 0 at (-200,350) and
                ' grip 1 at (-200,300).
                If DY <> 0 Then
                    Dim V3(1) As Double
                    V3(0) = Line.StartPoint.X - DX * cos1
                    V3(1) = Line.StartPoint.Y - DX * sin1
                    Dim V4 As Point3d = New Point3d(V3(0) - DY * sin1, V3(1) + DY * cos1, 0)
                    If Dz <> 0 Then
                        Dim V5 As Point3d = New Point3d(V4.X - Dz * cos1, V4.Y - Dz * sin1, 0)

                        grips.Add(New OffsetGrip(V5, 0))
                    Else
                        Dim CB As Integer = 50
                        If DY < 0 Then
                            CB = CB * -1
                        End If
                        Dim V5 As Point3d = New Point3d(V3(0) - (DY + CB) * sin1, V3(1) + (DY + CB) * cos1, 0)

                        grips.Add(New OffsetGrip(V5, 0))
                    End If
                    grips.Add(New OffsetGrip(V4, 1))
                Else
                    ' With no perpendicular offset only grip 1 is shown, 100 back from the start
                    ' along the line.
                    Dim V4 As Point3d = New Point3d(Line.StartPoint.X - 100 * cos1, Line.StartPoint.Y - 100 * sin1, 0)
                    grips.Add(New OffsetGrip(V4, 1))
                End If

                ' The end side mirrors the start side, adding the along-line terms instead of
                ' subtracting them; grips 2 and 3 play the roles of grips 1 and 0.
                DX_DY_DZ = xdata(5).value
                DX = DX_DY_DZ.X
                DY = DX_DY_DZ.Y
                Dz = DX_DY_DZ.Z
                If DY <> 0 Then
                    Dim V3(1) As Double
                    V3(0) = Line.EndPoint.X + DX * cos1
                    V3(1) = Line.EndPoint.Y + DX * sin1
                    Dim V4 As Point2d = New Point2d(V3(0) - DY * sin1, V3(1) + DY * cos1)
                    grips.Add(New OffsetGrip(V4, 2))
                    If Dz <> 0 Then
                        Dim V5 As Point3d = New Point3d(V4.X + Dz * cos1, V4.Y + Dz * sin1, 0)
                        grips.Add(New OffsetGrip(V5, 3))
                    Else
                        Dim CB As Integer = 50
                        If DY < 0 Then
                            CB = CB * -1
                        End If
                        Dim V5 As Point3d = New Point3d(V3(0) - (DY + CB) * sin1, V3(1) + (DY + CB) * cos1, 0)

                        grips.Add(New OffsetGrip(V5, 3))
                    End If
                Else
                    ' When DY is zero only grip 2 appears, 100 past the end point.
                    Dim V4 As Point3d = New Point3d(Line.EndPoint.X + 100 * cos1, Line.EndPoint.Y + 100 * sin1, 0)
                    grips.Add(New OffsetGrip(V4, 2))
                End If
            End If
        End If

        ' The base overrule adds the line's own grips after the custom ones.
        MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
    End Sub

    ''' <summary>
    ''' Returns the two points on the perpendicular through the midpoint, each L / 2 away: index 0
    ''' on the (sin, -cos) side and index 1 on the other. For a line along +X with midpoint (500,0)
    ''' and L = 400, the result is (500,-200) and (500,200).
    ''' </summary>
    Private Function GetPointS(ByVal Line As Line, ByVal L As Double) As Point3d()
        Dim X_Line As New X_LineD(Line.StartPoint, Line.EndPoint)
        Dim V1() As Double = X_Line.Middle

        Dim J_ As Double = Line.Angle
        Dim DX As Double = L * Cos(J_) * 0.5
        Dim Dy As Double = L * Sin(J_) * 0.5
        Dim Points As Point3d() = New Point3d(1) {}
        Points(0) = New Point3d(V1(0) + Dy, V1(1) - DX, 0)
        Points(1) = New Point3d(V1(0) - Dy, V1(1) + DX, 0)
        Return Points
    End Function

    ''' <summary>
    ''' Turns the tick list parsed from xdata(3) into points. The walk starts 50 to the (sin, -cos)
    ''' side of the start point. Each value moves the walk forward along the line, a tick is placed
    ''' JC / 2 behind that spot, and the walk then steps back by JC. With angle 0, start (0,0),
    ''' values 300 and 400 and JC = 20, ticks land at (290,-50) and (670,-50). Returns Nothing when
    ''' no list is parsed, and callers check for that.
    ''' </summary>
    Private Function GetJtouS(ByVal Line As Line, ByVal Value As ResultBuffer) As List(Of Point3d)
        Dim PTL As List(Of Integer) = Expression.GetJtouS(Value(3).Value)
        If PTL IsNot Nothing Then
            Dim JtouPtS As New List(Of Point3d)

            ' Val yields 0 for a missing or non-numeric JC; ticks then sit exactly at the
            ' accumulated values.
            Dim JC As Integer = Val(Expression.GetValue(Value(3).Value, "JC"))

            Dim V1 As Point3d = Line.StartPoint
            Dim Jd As Double = Line.Angle
            Dim sin1 As Double = Sin(Jd)
            Dim cos1 As Double = Cos(Jd)
            V1 = New Point3d(V1.X + 50 * sin1, V1.Y - 50 * cos1, 0)
            For Each Jt As Integer In PTL
                V1 = New Point3d(V1.X + Jt * cos1, V1.Y + Jt * sin1, 0)
                JtouPtS.Add(New Point3d(V1.X - (JC * 0.5) * cos1, V1.Y - (JC * 0.5) * sin1, 0))

                V1 = New Point3d(V1.X - JC * cos1, V1.Y - JC * sin1, 0)
            Next
            Return JtouPtS
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Applies a TickGrip drag for types 3 and 5. It then re-measures every tick into rounded
    ''' segment lengths and writes them under key J of the expression string.
    ''' </summary>
    Private Sub MoveJtouPt(ByVal line As Line, ByVal Value As ResultBuffer, ByVal Ptx As Point3d, ByVal offset As Vector3d)
        Dim JJZ As String = ""
        Dim JtouPtS As List(Of Point3d) = GetJtouS(line, Value)
        If JtouPtS IsNot Nothing Then
            Dim JC As Integer = Val(Expression.GetValue(Value(3).Value, "JC"))
            Dim Line2 As New X_LineD(line)
            For i As Integer = 0 To JtouPtS.Count - 1
                ' The grip carries no index, so the dragged tick is found by position with a
                ' tolerance of 2; only the first match is handled.
                If Ptx.IsEqualTo(JtouPtS(i), New Tolerance(2, 2)) Then
                    Dim PT1 As Point3d = JtouPtS(i) + offset
                    ' The moved point is passed through RecentlyPt on the helper line. If the
                    ' result is not contained in the line, the tick is removed instead of moved.
                    PT1 = Line2.RecentlyPt(PT1)
                    If Line2.Contains(PT1) Then
                        JtouPtS(i) = PT1
                        Exit For
                    Else
                        JtouPtS.RemoveAt(i)
                        Exit For
                    End If
                End If
            Next
            ' Each segment is the distance from the previous tick (or the line start) plus JC
            ' (half JC for the first) plus the carry bc. This adds back the JC steps that GetJtouS
            ' subtracted.
            Dim ST As Point3d = line.StartPoint
            Dim bc As Integer = 0
            For i As Integer = 0 To JtouPtS.Count - 1
                Dim LenL As New X_LineD(ST, JtouPtS(i))
                Dim dw_L As Long = LenL.Length + (If(i = 0, 0.5 * JC, JC)) + bc
                If dw_L > 0 Then
                    ' Rounds to a multiple of 50: a fractional hundred below 0.3 rounds down, 0.3
                    ' to 0.7 becomes the 50, and above 0.7 rounds up. E.g. 334 gives 350 with
                    ' carry -16, and 385 gives 400 with carry -15.
                    Dim Dd As Double = dw_L / 100
                    Dim d1 As Long = Truncate(Dd)
                    Dd -= d1
                    d1 = d1 * 100
                    If (Dd) >= 0.3 And Dd <= 0.7 Then
                        d1 = d1 + 50
                    ElseIf Dd > 0.7 Then
                        d1 = d1 + 100
                    End If

                    ' The rounding remainder is carried into the next segment so errors do not
                    ' build up along the line. Segments of zero or less are skipped but still
                    ' advance ST.
                    bc = dw_L - d1
                    JJZ = JJZ & d1 & " "

                End If

                ST = JtouPtS(i)
            Next
            Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction
                Dim YY_DM As String = Value(3).Value
                Expression.SetValue(YY_DM, "J", JJZ)
                ' The type code comes first, then each DXF group code (1071 integer, 1000 string,
                ' 1010 point) is followed by its value; the original type and xdata(2) are kept.
                line.XData = GetXData(Value(1).Value, 1071, Value(2).Value, 1000, YY_DM, 1010, Value(4).Value)
                transaction.Commit()
            End Using

        End If
    End Sub



    ''' <summary>
    ''' Type 6 variant of MoveJtouPt. The tick move and 50-rounding are the same, but the first
    ''' segment is rounded together with the start-side offset DXX. The xdata is written with type 6
    ''' codes and both offset points.
    ''' </summary>
    Private Sub MoveJtouPt2(ByVal line As Line, ByVal Value As ResultBuffer, ByVal Ptx As Point3d, ByVal offset As Vector3d)
        Dim JJZ As String = ""
        Dim JtouPtS As List(Of Point3d) = GetJtouS(line, Value)
        If JtouPtS IsNot Nothing Then
            Dim JC As Integer = Val(Expression.GetValue(Value(3).Value, "JC"))
            Dim Line2 As New X_LineD(line)
            For i As Integer = 0 To JtouPtS.Count - 1
                If Ptx.IsEqualTo(JtouPtS(i), New Tolerance(2, 2)) Then
                    Dim PT1 As Point3d = JtouPtS(i) + offset
                    PT1 = Line2.RecentlyPt(PT1)
                    If Line2.Contains(PT1) Then
                        JtouPtS(i) = PT1
                        Exit For
                    Else
                        JtouPtS.RemoveAt(i)
                        Exit For
                    End If
                End If
            Next
            Dim ST As Point3d = line.StartPoint
            Dim bc As Integer = 0
            Dim DXX As Long = 0
            Dim ZJ As Integer = New OddsBet(Value(3).Value, False).Value1
            Dim Xyzs As Point3d = Value(4).value

            ' DXX applies only when the start side has a perpendicular offset. It is the diagonal
            ' of DX and DY plus |DZ|, reduced by 2 * ZJ when DX is zero or 0.5 * ZJ otherwise, and
            ' the reduction is applied twice when DZ is nonzero. E.g. (300, 400, 0) with ZJ = 20
            ' gives 500 - 10 = 490.
            If Xyzs.Y <> 0 Then

                DXX = Abs(Sqrt(Xyzs.X ^ 2 + Xyzs.Y ^ 2))
                DXX += Abs(Xyzs.Z)
                If Xyzs.X = 0 Then
                    DXX -= 2 * ZJ
                    If Xyzs.Z <> 0 Then
                        DXX -= 2 * ZJ
                    End If
                Else
                    DXX -= 0.5 * ZJ
                    If Xyzs.Z <> 0 Then
                        DXX -= 0.5 * ZJ
                    End If
                End If
            End If

            For i As Integer = 0 To JtouPtS.Count - 1
                Dim LenL As New X_LineD(ST, JtouPtS(i))
                Dim dw_L As Long = LenL.Length + (If(i = 0, 0.5 * JC, JC)) + bc
                If i = 0 Then dw_L += DXX
                If dw_L > 0 Then
                    Dim Dd As Double = dw_L / 100
                    Dim d1 As Long = Truncate(Dd)
                    Dd -= d1
                    d1 = d1 * 100
                    If (Dd) >= 0.3 And Dd <= 0.7 Then
                        d1 = d1 + 50
                    ElseIf Dd > 0.7 Then
                        d1 = d1 + 100
                    End If

                    bc = dw_L - d1
                    ' The carry is taken before DXX is removed, so rounding applies to the
                    ' combined length while the stored first value excludes the offset.
                    If i = 0 Then d1 -= DXX

                    JJZ = JJZ & d1 & " "

                End If

                ST = JtouPtS(i)
            Next
            Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction
                Dim YY_DM As String = Value(3).Value
                Expression.SetValue(YY_DM, "J", JJZ)
                ' The type code is written as 6 and xdata(2) as a 1041 distance, matching what
                ' MoveGripPointsAt writes for type 6.
                line.XData = GetXData(6, 1041, Value(2).Value, 1000, YY_DM, 1012, Value(4).Value, 1013, Value(5).Value)
                transaction.Commit()
            End Using

        End If
    End Sub


    ''' <summary>
    ''' Only grips(0) is interpreted, and its class decides which stored value changes. The custom
    ''' grips are then removed before the base call.
    ''' </summary>
    Overloads Overrides Sub MoveGripPointsAt(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal offset As Vector3d, ByVal bitFlags As MoveGripPointsFlags)

        Dim Line As Line = entity
        Dim xdata As ResultBuffer = Line.GetXDataForApplication("fenvilix")
        If Not (xdata Is Nothing) Then
            If xdata(1).Value = 3 Then
                ' PTX is the grip's position before the drag, and offset is the drag vector.
                Dim PTX As Point3d = grips(0).GripPoint

                Dim DM As Point3d = xdata(4).Value
                Dim Ends As Point3d() = GetPointS(Line, DM.X)
                Dim X_Line As New X_LineD(Ends(0), Ends(1))
                Dim n As Integer = 1
                ' The dragged ArcGrip is treated as end 1 unless its point matches end 0.
                If TypeOf (grips(0)) Is ArcGrip Then
                    If Ends(0).IsEqualTo(PTX, New Tolerance(2, 2)) Then n = 0
                    Ends(n) = Ends(n) + offset
                    Dim End1 As Double() = X_Line.RecentlyPt(New Double() {Ends(0).X, Ends(0).Y})
                    Dim End2 As Double() = X_Line.RecentlyPt(New Double() {Ends(1).X, Ends(1).Y})
                    Dim Mid1 As Double() = New X_LineD(Line.StartPoint, Line.EndPoint).Middle
                    Dim Xline3 As New X_LineD(End1, End2)
                    Dim Mid2 As Double() = Xline3.Middle
                    Dim Delta As New Vector3d(Mid2(0) - Mid1(0), Mid2(1) - Mid1(1), 0)
                    Line.StartPoint += Delta
                    Line.EndPoint += Delta
                    Dim L As Double = Xline3.Length
                    ' The new width is stored only when it exceeds 100; a smaller result still
                    ' moves the line but keeps the old width.
                    If L > 100 Then
                        Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction

                            Line.XData = GetXData(3, 1071, xdata(2).Value, 1000, xdata(3).Value, 1010, New Point3d(L, DM.Y, DM.Z))

                            transaction.Commit()
                        End Using
                    End If
                ElseIf TypeOf (grips(0)) Is TickGrip Then
                    MoveJtouPt(Line, xdata, PTX, offset)

                End If
            ElseIf xdata(1).Value = 5 Then
                Dim PTX As Point3d = grips(0).GripPoint
                Dim DM As Point3d = xdata(4).Value
                ' The dragged position is passed through RecentlyPt, and its distance from the
                ' start becomes the new xdata(4).X; Y and Z are kept.
                If TypeOf (grips(0)) Is ArcGrip Then
                    PTX += offset
                    Dim Line2 As New X_LineD(Line)
                    Dim Ptxy As Point3d = Line2.RecentlyPt(PTX)

                    Dim LenL As New X_LineD(Line.StartPoint, Ptxy)
                    Dim L As Double = LenL.Length
                    Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction
                        Line.XData = GetXData(5, 1071, xdata(2).Value, 1000, xdata(3).Value, 1010, New Point3d(L, DM.Y, DM.Z))
                        transaction.Commit()
                    End Using
                ElseIf TypeOf (grips(0)) Is TickGrip Then
                    MoveJtouPt(Line, xdata, PTX, offset)
                End If
            ElseIf xdata(1).Value = 6 Then
                Dim PTX As Point3d = grips(0).GripPoint
                ' For type 6 the same distance is written into xdata(2) instead.
                If TypeOf (grips(0)) Is ArcGrip Then
                    PTX += offset

                    Dim Line2 As New X_LineD(Line)
                    Dim Ptxy As Point3d = Line2.RecentlyPt(PTX)
                    Dim LenL As New X_LineD(Line.StartPoint, Ptxy)
                    Dim L As Double = LenL.Length
                    Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction
                        Line.XData = GetXData(6, 1041, L, 1000, xdata(3).Value, 1012, xdata(4).Value, 1013, xdata(5).Value)
                        transaction.Commit()
                    End Using
                ElseIf TypeOf (grips(0)) Is OffsetGrip Then
                    ' Num selects the offset component to edit: 0 and 3 set DZ of the start and
                    ' end points, while 1 and 2 set DX and DY.
                    PTX += offset

                    Dim Z1 As Double = Line.Angle
                    Dim sin1 As Double = Sin(Z1)
                    Dim cos1 As Double = Cos(Z1)
                    Dim Grip1 As OffsetGrip = CType(grips(0), OffsetGrip)
                    Dim Num As Integer = Grip1.Num

                    Dim DXYZ As Point3d = xdata(4).value

                    Dim DXYZ2 As Point3d = xdata(5).value
                    Dim Line2 As New X_LineD(Line)
                    Dim Ptxy As Point3d = Line2.RecentlyPt(PTX)

                    Select Case Num
                        Case 0
                            ' Grip 0: the new DZ is the distance from the adjusted point to the
                            ' start minus DX, and it collapses to 0 below 50. When DX is zero, the
                            ' sign comes from CrossProduct against the helper line after
                            ' RotationS.
                            Dim DW_L As Double = New X_LineD(Ptxy, Line.StartPoint).Length - DXYZ.X
                            If DW_L < 50 Then
                                DW_L = 0
                            Else
                                DW_L += GetInteger(DW_L)
                                If DXYZ.X = 0 Then
                                    Dim Xilne As New X_LineD(Line)
                                    Xilne.RotationS()
                                    If Xilne.CrossProduct(PTX) = -1 Then
                                        DW_L *= -1
                                    End If
                                End If
                            End If
                            DXYZ = New Point3d(DXYZ.X, DXYZ.Y, DW_L)
                        Case 1
                            ' Grip 1: DX becomes the distance along the line and DY the distance
                            ' from the line to the drag point. A DY under 50 clears both, so
                            ' GetGripPoints falls back to the single grip 100 back from the start.
                            Dim DW_L As Double = New X_LineD(Ptxy, Line.StartPoint).Length
                            Dim DW_m As Double = New X_LineD(Ptxy, PTX).Length
                            If DW_m < 50 Then
                                DW_L = 0
                                DW_m = 0
                            Else
                                ' The sign of DY follows the side reported by CrossProduct.
                                If Line2.CrossProduct(PTX) = 1 Then
                                    DW_m = DW_m * -1
                                End If
                                ' An along-line distance under 100 is dropped, leaving a purely
                                ' perpendicular offset, and DY gets the GetInteger adjustment.
                                If DW_L < 100 Then
                                    DW_L = 0
                                    DW_m += GetInteger(DW_m)
                                End If
                            End If
                            ' DZ is kept, and is forced positive while a nonzero DX exists.
                            Dim Z As Double = DXYZ.Z
                            If DW_L <> 0 Then
                                Z = Abs(Z)
                            End If
                            DXYZ = New Point3d(DW_L, DW_m, Z)
                        Case 2
                            ' Grip 2 repeats grip 1 for the end point and writes xdata(5).
                            Dim DW_L As Double = New X_LineD(Ptxy, Line.EndPoint).Length
                            Dim DW_m As Double = New X_LineD(Ptxy, PTX).Length
                            If DW_m < 50 Then
                                DW_L = 0
                                DW_m = 0
                            Else
                                If Line2.CrossProduct(PTX) = 1 Then
                                    DW_m = DW_m * -1
                                End If
                                If DW_L < 100 Then
                                    DW_L = 0
                                    DW_m += GetInteger(DW_m)
                                End If
                            End If
                            Dim Z As Double = DXYZ2.Z
                            If DW_L <> 0 Then
                                Z = Abs(Z)
                            End If
                            DXYZ2 = New Point3d(DW_L, DW_m, Z)

                        Case 3
                            ' Grip 3 repeats grip 0 for the end, with the helper line reversed
                            ' before RotationS.
                            Dim DW_L As Double = New X_LineD(Ptxy, Line.EndPoint).Length - DXYZ2.X
                            If DW_L < 50 Then
                                DW_L = 0
                            Else
                                DW_L += GetInteger(DW_L)
                                If DXYZ2.X = 0 Then
                                    Dim Xilne As New X_LineD(Line.EndPoint, Line.StartPoint)
                                    Xilne.RotationS()
                                    If Xilne.CrossProduct(PTX) = -1 Then
                                        DW_L *= -1
                                    End If
                                End If
                            End If
                            DXYZ2 = New Point3d(DXYZ2.X, DXYZ2.Y, DW_L)
                    End Select
                    ' Both offset points are written back even though only one changed, along with
                    ' the unchanged distance and expression.
                    Using transaction As Transaction = Module1.数据库.TransactionManager.StartTransaction
                        Line.XData = GetXData(6, 1041, xdata(2).Value, 1000, xdata(3).Value, 1012, DXYZ, 1013, DXYZ2)
                        transaction.Commit()
                    End Using
                ElseIf TypeOf (grips(0)) Is TickGrip Then
                    MoveJtouPt2(Line, xdata, PTX, offset)
                End If
            End If
        End If
        ' Walking backwards keeps the remaining indices valid while removing, so the base call
        ' only receives grips the base overrule created itself.
        For i As Integer = grips.Count - 1 To 0 Step -1
            If TypeOf (grips(i)) Is ArcGrip Or TypeOf (grips(i)) Is TickGrip Or TypeOf (grips(i)) Is OffsetGrip Then
                grips.Remove(grips(i))
            End If
        Next
        MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)

    End Sub
End Class
