' Adds custom grips to polylines that carry "fenvilix" XData, and the second XData value picks the
' behaviour. For code 4, GetGripPoints shows two ArcGrip handles that GetPointS places around the
' first segment's midpoint. Dragging one of them in MoveGripPointsAt moves that handle, rebuilds
' the vertices through SetPoly and writes the new handle distance back into the XData. For code
' 30, one LineDGrip is offset from the first vertex, and dragging it is passed to
' MBClass.SetTextMove. The base class still adds and moves grips, but a handled move empties the
' collection before the base call.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Public Class OverrulePolylineGrip
    Inherits GripOverrule
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        Dim LD As Polyline = entity
        Dim rb_E As ResultBuffer = LD.GetXDataForApplication("fenvilix")
        If rb_E IsNot Nothing Then
            If rb_E(1).Value = 4 Then
                ' The X of the point at XData index 4 is used as the distance between the two
                ' handles, not as a coordinate.
                Dim 缩进 As Integer = rb_E(2).Value, c As Point3d = rb_E(4).Value, 角度 As Double = rb_E(7).Value
                Dim H() As Point3d = GetPointS(LD, c.X, 缩进, 角度)
                If H IsNot Nothing Then
                    grips.Add(New ArcGrip With {.GripPoint = H(0)})
                    grips.Add(New ArcGrip With {.GripPoint = H(1)})
                End If
            ElseIf rb_E(1).Value = 30 Then
                Dim sp As Point3d = LD.GetPoint3dAt(0)
                Dim 位移 As Point3d = rb_E(6).Value
                sp = New Point3d(sp.X + 位移.X, sp.Y + 位移.Y, 0)
                grips.Add(New LineDGrip(sp, 0))
            End If
        End If
        MyBase.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
    End Sub
    ''' <summary>
    ''' Both points lie on a line through the middle of the first segment in direction A, L apart.
    ''' For example, middle (10,0), qb=2, L=10, A=0 gives (8,0) and (18,0).
    ''' </summary>
    Public Shared Function GetPointS(ByVal Line As Polyline, ByVal L As Double, ByVal qb As Integer, ByVal A As Double) As Point3d()
        If Line.NumberOfVertices > 1 Then
            Dim SP As Point3d = Line.GetPoint3dAt(0)
            Dim EP As Point3d = Line.GetPoint3dAt(1)
            Dim X As New X_LineD(SP, EP)
            Dim ZD() As Double = X.Middle
            Dim COS As Double = Math.Cos(A), SIN As Double = Math.Sin(A)
            Dim H(1) As Point3d
            H(0) = New Point3d(ZD(0) - qb * COS, ZD(1) - qb * SIN, 0)
            H(1) = New Point3d(ZD(0) + (L - qb) * COS, ZD(1) + (L - qb) * SIN, 0)
            Return H
        Else
            Return Nothing
        End If
    End Function
    Public Overrides Sub MoveGripPointsAt(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal offset As Vector3d, ByVal bitFlags As MoveGripPointsFlags)
        Dim Line As Polyline = entity
        Dim rb_E As ResultBuffer = Line.GetXDataForApplication("fenvilix")
        If rb_E IsNot Nothing Then
            If rb_E(1).Value = 4 Then
                Dim sp As Point3d = grips(0).GripPoint, 缩进 As Integer = rb_E(2).Value, c As Point3d = rb_E(4).Value, 角度 As Double = rb_E(7).Value
                Dim H() As Point3d = GetPointS(Line, c.X, 缩进, 角度)
                Dim Z As New X_LineD(H(0), H(1))
                Dim q As Integer = 1
                If TypeOf grips(0) Is ArcGrip Then
                    ' Only the first grip is tested. If it matches H(0) within 1e-4, the start
                    ' handle is being dragged; otherwise the end handle is assumed.
                    If H(0).IsEqualTo(sp, New Tolerance(4, 4)) Then q = 0

                    Dim NP As Point3d = H(q) + offset
                    ' When the stored angle equals this constant (3π/2 to the shown precision),
                    ' the raw offset is applied. Otherwise the moved point is replaced by
                    ' Z.RecentlyPt's result for the handle line.
                    If 角度 = 4.71238898038469 Then
                        H(q) += offset
                    Else
                        NP = Z.RecentlyPt(NP)
                        H(q) = NP
                    End If
                    Dim X As New X_LineD(H(0), H(1))
                    ' R starts at the new start handle and runs along the stored angle for twice
                    ' the indent. It is passed to SetPoly, after Rotation, as the cutting line.
                    Dim R As New X_LineD(X.StartX, X.StartY, X.StartX + Math.Cos(角度) * 缩进 * 2, X.StartY + Math.Sin(角度) * 缩进 * 2)
                    R = R.Rotation
                    SetPoly(Line, X, R, rb_E)
                    Using LOCK As Transaction = 数据库.TransactionManager.StartTransaction
                        Dim EP As Point3d = rb_E(4).Value
                        ' Only the X of the index-4 point changes, to the new handle distance, so
                        ' the next GetGripPoints places the handles from it.
                        Dim MG As Point3d = New Point3d(X.Length, EP.Y, EP.Z)
                        Line.XData = EditXData(4, 1071, rb_E(2).Value, 1000, rb_E(3).Value, 1010, MG, 1011, rb_E(5).Value, 1012, rb_E(6).Value, 1040, 角度)
                        LOCK.Commit()
                    End Using
                End If
                ' Removing from the last index backwards keeps the lower indices valid. For code 4
                ' this runs even when no ArcGrip was dragged.
                For AK As Integer = grips.Count - 1 To 0 Step -1
                    grips.Remove(grips(AK))
                Next
            ElseIf rb_E(1).Value = 30 Then
                If TypeOf grips(0) Is LineDGrip Then
                    Call MBClass.SetTextMove(Line, offset)
                    For AK As Integer = grips.Count - 1 To 0 Step -1
                        grips.Remove(grips(AK))
                    Next
                End If
            End If
        End If
        MyBase.MoveGripPointsAt(entity, grips, offset, bitFlags)
    End Sub
    Public Shared Sub SetPoly(ByRef line As Polyline, ByVal xL As X_LineD, ByVal fastL As X_LineD, ByVal Value As ResultBuffer)
        Dim SP As Point3d = Value(4).Value, EP As Point3d = Value(5).Value, FP As Point3d = Value(6).Value
        Dim JJ As Integer = Value(2).Value, LW As String = Value(3).Value
        Dim SX As New X_LineD(EP.X, EP.Y, EP.Z), xx As New X_LineD(FP.X, FP.Y, FP.Z)
        ' LW is a text value parsed for LW, RW and MG entries. A side whose value is zero gets no
        ' extra length.
        Dim L As Integer = Val(Expression.GetValue(LW, "LW", False)), R As Integer = Val(Expression.GetValue(LW, "RW", False))
        Dim CC As String = Expression.GetValue(LW, "MG", False)
        Dim JJL As Integer = If(L <> 0, Val(NumEval.Eval(CC, "W", L, "D", 0)), 0)
        Dim JJr As Integer = If(R <> 0, Val(NumEval.Eval(CC, "W", R, "D", 0)), 0)
        Dim jb As Double = Value(7).Value
        Dim JJB As New OddsBet(LW, False)
        With JJB
            ' L is reused, now as the step between successive cutting lines.
            L = .Rate
        End With
        Dim JL As Double = Math.Cos(jb) * L, JY As Double = Math.Sin(jb) * L
        Dim D As Double = xL.Length
        ' Vertices from index 2 onward are removed, keeping the first two, which the first hit
        ' then overwrites.
        For i As Integer = line.NumberOfVertices - 1 To 0 Step -1
            If i <= 1 Then Exit For
            line.RemoveVertexAt(i)
        Next
        Dim A1 As Double = 0, LL As Double = 0, LR As Double = 0, JS As Integer = 0
        ' Each pass shifts the cutting line by L along jb, so there are ceil((D−JJ)/L) passes. For
        ' example, JJ=0, D=10 and L=3 give passes at 0, 3, 6 and 9.
        While JJ < D
            Dim sps() As Point2d = fastL.Line2D.IntersectWith(SX.Line2D)
            Dim xxs() As Point2d = fastL.Line2D.IntersectWith(xx.Line2D)
            If sps.Length > 0 And xxs.Length > 0 Then
                Dim s As Point2d = sps(0), xxxx As Point2d = xxs(0)
                If JS = 0 Then
                    Dim ZX As New X_LineD(s, xxxx)
                    With ZX
                        A1 = .GetAngle
                    End With
                    ' A1, LL and LR are set once, from the first intersection pair, and reused for
                    ' every later pair.
                    LL = SX.GetAngle - A1
                    LR = xx.GetAngle - A1
                    ' Dividing by the sine means that extending along A1 by LL gives a crosswise
                    ' distance of JJL from SX's line. For example, JJL=5 at 30° gives LL=10.
                    LL = Math.Abs(JJL / Math.Sin(LL))
                    LR = Math.Abs(JJr / Math.Sin(LR))
                End If
                s = New Point2d(s.X - Math.Cos(A1) * LL, s.Y - Math.Sin(A1) * LL)
                xxxx = New Point2d(xxxx.X + Math.Cos(A1) * LR, xxxx.Y + Math.Sin(A1) * LR)
                ' The first pair overwrites vertices 0 and 1, and later pairs are appended in
                ' order. A pass where either intersection is missing adds nothing.
                If JS = 0 Then
                    line.SetPointAt(0, s)
                    line.SetPointAt(1, xxxx)
                    JS += 2
                Else
                    line.AddVertexAt(JS, s, 0, 0, 0)
                    JS += 1
                    line.AddVertexAt(JS, xxxx, 0, 0, 0)
                    JS += 1
                End If
            End If
            JJ += L
            fastL.Move(JL, JY)
        End While
    End Sub
End Class
