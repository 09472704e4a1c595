' Turns lines tagged with "fenvilix" extended data into drawing entities when they are exploded,
' and leaves untagged lines to the default explode. The second entry of that data is a type code
' that picks a routine: 5, 6 and 3 go to their own methods, and 11 is handled inline. Each routine
' adds a width-bearing polyline and positioned DBText labels to the caller's entitySet. DrawJtou
' and DrawJtou2 are shared by these routines to draw and label segments along the line. In every
' handled case the source line is opened for write, its XData is replaced, the output is built,
' and the line is erased.
Imports Peach.NewModule
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' A TransformOverrule whose only override is Explode; which entities reach it depends on how it is
''' registered.
''' </summary>
Public Class LineExplode
    Inherits Autodesk.AutoCAD.DatabaseServices.TransformOverrule

    Public Overrides Sub Explode(entity As Autodesk.AutoCAD.DatabaseServices.Entity, entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)
        ' Implicit narrowing conversion: any entity that is not a Line throws InvalidCastException
        ' here.
        Dim Line As Line = entity
        ' In the buffer from GetXDataForApplication, index 0 holds the registered application
        ' name, so the routine's own values start at index 1.
        Dim resBuf As ResultBuffer = Line.GetXDataForApplication("fenvilix")
        If resBuf Is Nothing Then
            MyBase.Explode(entity, entitySet)
            Return
        End If
        ' Index 1 is the type code, and each branch then reads fixed positions from index 2 on. A
        ' type code none of the branches handles falls through to the default explode at the end
        ' of the method.
        If resBuf(1).Value = 5 Then
            ' Explode receives the entity open for read, so it must be upgraded before its XData
            ' can be changed or it can be erased.
            Line.UpgradeOpen()
            Line.XData = NullXData()
            ExplodeLine_5(Line, resBuf, entitySet)
            Line.Erase(True)
            Return
        ElseIf resBuf(1).Value = 6 Then
            Line.UpgradeOpen()
            Line.XData = NullXData()
            ExplodeLine_6(Line, resBuf, entitySet)
            Line.Erase(True)
            Return
        ElseIf resBuf(1).Value = 3 Then
            Line.UpgradeOpen()
            Line.XData = NullXData()
            ExplodeLine_3(Line, resBuf, entitySet)
            Line.Erase(True)
            Return
        ElseIf resBuf(1).Value = 11 Then
            Line.UpgradeOpen()
            Line.XData = NullXData()
            Dim Data As New CalSteelLine.Data(Line)
            Dim Red As Boolean = True
            Dim Green As Boolean = True
            Dim Sx As Double = Data.SP.X, Sy As Double = Data.SP.Y
            Dim VP As Point3d = resBuf(7).Value
            Dim k As Double = resBuf(8).Value
            ' Label anchor: k units along the line from its start, then 50 * Scale to the left of
            ' it. Example: angle 0, start (0,0), k 1000, Scale 1 gives (1000, 50).
            Dim Txs As Double = Data.SP.X + Data.CosAngle * k - Data.SinAngle * 50 * Data.Scale
            Dim Tys As Double = Data.SP.Y + Data.SinAngle * k + Data.CosAngle * 50 * Data.Scale

            Dim Yj As String = resBuf(2).Value
            Expression.RaiseA(Yj)
            Yj &= resBuf(3).Value
            Dim Bj As String = resBuf(4).Value
            ' A trailing "&" moves Bj in front of Yj on the same label and clears Bj, so the
            ' second label below is skipped. Example: Bj "2&", Yj "AB" gives Yj "2 AB".
            If Bj.EndsWith("&") Then Bj = Bj.Substring(0, Bj.Length - 1) : Yj = Bj & " " & Yj : Bj = ""

            ' Each VP component is used twice: as the threshold that switches a label on (above
            ' 50) and as the third argument passed to AddText.
            If VP.Y > 50 Then
                Dim Text As DBText = AddText(Yj, New Point3d(Txs, Tys, 0), VP.Y, Data.ViewDirection, Line.Layer, Line.Color, 1)
                Text.WidthFactor = 0.7
                entitySet.Add(Text)
            End If

            ' The second label moves further left by (VP.Y + 10) * Scale, so it sits beyond the
            ' first one.
            If Bj <> "" AndAlso VP.Z > 50 Then
                Txs -= Data.SinAngle * (VP.Y + 10) * Data.Scale
                Tys += Data.CosAngle * (VP.Y + 10) * Data.Scale
                Dim Text As DBText = AddText(Bj, New Point3d(Txs, Tys, 0), VP.Z, Data.ViewDirection, Line.Layer, Line.Color, 1)
                Text.WidthFactor = 0.7
                entitySet.Add(Text)
            End If


            ' The anchor is reset to the right side of the start point, (VP.X + 50) * Scale away,
            ' for the length labels below.
            Txs = Sx + Data.SinAngle * (VP.X + 50) * Data.Scale
            Tys = Sy - Data.CosAngle * (VP.X + 50) * Data.Scale
            Dim zj As Double = CalSteelLine.GetZJ(resBuf(2).Value)

            Dim Jh1 As Integer = CalSteelLine.HookLen(resBuf(5).Value, zj)
            Dim Jh2 As Integer = CalSteelLine.HookLen(resBuf(6).Value, zj)

            Dim arr As TypedValue() = resBuf.AsArray()
            ' Entries from index 9 on are optional; only the ones with type code 1010 (points) are
            ' read. Each point's X is the distance from the previous point, and its Z is the width
            ' of that mark along the line.
            If arr.Length > 9 Then
                Dim ds As Double = 0
                Dim num As Integer = 0
                For a = 9 To arr.Length - 1
                    If arr(a).TypeCode = 1010 Then
                        Dim Po As Point3d = arr(a).Value
                        ' Red is cleared only when the first point lies less than 300 from the
                        ' start; it is passed to the work-line polyline at the end.
                        If num = 0 And Po.X < 300 Then Red = False
                        '------------布置图------------
                        Sx += Data.CosAngle * Po.X
                        ' Sx and Sy accumulate along the line without Scale, unlike the
                        ' perpendicular offsets.
                        Sy += Data.SinAngle * Po.X
                        Dim ls() As Polyline = CalSteelLine.GetPolyline(Data, Sx, Sy, Po)
                        For v = 0 To ls.Length - 1
                            ls(v).SetDatabaseDefaults()
                            ls(v).ColorIndex = Line.ColorIndex
                            ls(v).Layer = Line.Layer
                            entitySet.Add(ls(v))
                        Next
                        '-----------标注段长-------------
                        If VP.X > 50 Then
                            Dim ddH As Double = Po.Z / 2
                            Txs += Data.CosAngle * Po.X
                            Tys += Data.SinAngle * Po.X
                            ' The segment runs from half the previous Z before the previous point
                            ' to half the current Z past this point. Example: points (1000, _,
                            ' 200) then (2000, _, 300) give d = 1100, then 2000 + 100 + 150 =
                            ' 2250.
                            Dim d As Integer = Po.X + ds + ddH
                            ' This shifts the label from the current point back to the segment's
                            ' midpoint. In the example, dH = 100 - 550 = -450, which puts the
                            ' label at 550, halfway along 0..1100.
                            Dim dH As Double = ddH - d / 2
                            ds = ddH
                            If d > 0 Then
                                Dim Text As DBText = AddText(d, New Point3d(Txs + Data.CosAngle * dH, Tys + Data.SinAngle * dH, 0), VP.X, Data.ViewDirection, Line.Layer, Line.Color, 1)
                                Text.WidthFactor = 0.7
                                entitySet.Add(Text)
                            End If
                        End If
                        num += 1
                    End If
                Next
                ' The tail length runs from half the last Z before the last point to the line's
                ' end point. If no 1010 entries were found, Sx and Sy are still the start point
                ' and ds is 0, so this is the full length.
                Dim l As Integer = CInt(Data.EP.DistanceTo(New Point3d(Sx - Data.CosAngle * ds, Sy - Data.SinAngle * ds, 0)))
                ' Green is cleared when the tail beyond the last mark is shorter than 300.
                If l - ds < 300 Then Green = False
                ' Txs and Tys sit at the last point, so l / 2 - ds lands on the middle of the tail
                ' span.
                Dim lMid As Double = l / 2 - ds
                If l > 0 AndAlso VP.X > 50 Then
                    Dim Text As DBText = AddText(l, New Point3d(Txs + Data.CosAngle * lMid, Tys + Data.SinAngle * lMid, 0), VP.X, Data.ViewDirection, Line.Layer, Line.Color, 1)
                    Text.WidthFactor = 0.7
                    entitySet.Add(Text)
                End If
            Else
                If VP.X > 50 Then
                    ' With no optional entries, one label shows the whole line length, placed k
                    ' further along the right-side anchor.
                    Dim l = CLng(Data.EP.DistanceTo(Data.SP))
                    Txs += Data.CosAngle * k
                    Tys += Data.SinAngle * k
                    Dim Text As DBText = AddText(l, New Point3d(Txs, Tys, 0), VP.X, Data.ViewDirection, Line.Layer, Line.Color, 1)
                    Text.WidthFactor = 0.7
                    entitySet.Add(Text)
                End If
            End If
            '--------------加工线-----------
            Dim workLine = CalSteelLine.GetPolyline(Data, arr, {Red, Green})
            workLine.SetDatabaseDefaults()
            workLine.ColorIndex = Line.ColorIndex
            workLine.Layer = Line.Layer
            entitySet.Add(workLine)
            ' The source line is erased only after every output entity has been added. The other
            ' type codes erase it in the same way, after their helper returns.
            Line.Erase(True)
            Return
        End If
        ' Reached for an unhandled type code; in that case the line's XData is left unchanged.
        MyBase.Explode(entity, entitySet)
    End Sub

    ''' <summary>
    ''' Draws a polyline from the start point to the end point with a leg at each end. It then adds
    ''' a number label, a label from OddsBet, and either segment labels from DrawJtou or one
    ''' whole-length label.
    ''' </summary>
    Private Sub ExplodeLine_5(Line As Line, Value As ResultBuffer, entitySet As DBObjectCollection)
        Dim p As Point3d = Line.StartPoint '起点
        Dim Jd As Point3d = Line.EndPoint '加工点
        Dim VP As Point3d = Value(4).Value
        Dim ang = Line.Angle, k As Integer
        Dim 作图向量方向 = Jd - p
        ' The result is always Jd - p or its reverse, whichever points right or straight up. k
        ' becomes -1 when it is reversed, so the perpendicular offsets below stay on the same side
        ' as seen on screen.
        If 作图向量方向.X <= 0 And Not (作图向量方向.X = 0 And 作图向量方向.Y > 0) Then
            If (作图向量方向.X < 0 And 作图向量方向.Y > 0) Then
                作图向量方向 = New Vector3d(Math.Abs(作图向量方向.X), -作图向量方向.Y, 作图向量方向.Z)
            Else
                作图向量方向 = New Vector3d(Math.Abs(作图向量方向.X), Math.Abs(作图向量方向.Y), 作图向量方向.Z)
            End If
            k = -1
        Else
            k = 1
        End If

        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = Line.Layer
        pl.Color = Line.Color
        Dim num As Integer = 0
        ' A nonzero VP.Y sets the start leg's length, on the right side times k. At zero, a
        ' default leg is used instead: 175 along the line and 100 to the left. Example: angle 0, k
        ' 1, start (0,0) gives (0, -300) for VP.Y 300, or (175, 100) by default.
        If VP.Y <> 0 Then
            pl.AddVertexAt(num, New Point2d(p.X + VP.Y * Math.Sin(ang) * k, p.Y - VP.Y * Math.Cos(ang) * k), 0, 35, 35)
        Else
            pl.AddVertexAt(num, New Point2d(p.X + Math.Cos(ang) * 175 - Math.Sin(ang) * 100 * k, p.Y + Math.Sin(ang) * 175 + Math.Cos(ang) * 100 * k), 0, 35, 35)
        End If
        num += 1
        pl.AddVertexAt(num, New Point2d(p.X, p.Y), 0, 35, 35)
        num += 1
        pl.AddVertexAt(num, New Point2d(Jd.X, Jd.Y), 0, 35, 35)
        num += 1
        ' The end leg follows the same rule, with the default stepping 175 back from Jd. So this
        ' polyline always has exactly four vertices, each 35 wide.
        If VP.Z <> 0 Then
            pl.AddVertexAt(num, New Point2d(Jd.X + VP.Z * Math.Sin(ang) * k, Jd.Y - VP.Z * Math.Cos(ang) * k), 0, 35, 35)
        Else
            pl.AddVertexAt(num, New Point2d(Jd.X - Math.Cos(ang) * 175 - Math.Sin(ang) * 100 * k, Jd.Y - Math.Sin(ang) * 175 + Math.Cos(ang) * 100 * k), 0, 35, 35)
        End If

        entitySet.Add(pl)
        Dim ii As Double = Math.Sin(ang), jj As Double = Math.Cos(ang)
        Dim lineD As New X_LineD(Line)
        lineD.Extension(VP.X, 0)
        Dim zp = lineD.SPoint
        '--------------------------------------------------------
        Dim J1 As Integer = Val(Expression.GetValue(Value(3).Value, "H", False))
        J1 = Math.Max(J1, 100)
        Dim da = Expression.GetValue(Value(3).Value, "号", False)
        Dim da2 As Point3d
        If da <> "" Then
            ' The number label goes J1 + 80 to the left, the OddsBet text 40 to the left, and the
            ' length label J1 + 40 to the right. All are measured from zp, with k fixing the side.
            da2 = New Point3d(zp(0) - k * Math.Sin(ang) * (J1 + 80), zp(1) + k * Math.Cos(ang) * (J1 + 80), 0)
            entitySet.Add(AddText(da, da2, J1 + 50, 作图向量方向, Line.Layer, Line.Color, 0))
        End If

        Dim JJB As New OddsBet(Value(3).Value, False)
        Dim t1 As Point3d = New Point3d(zp(0) - k * Math.Sin(ang) * (40), zp(1) + k * Math.Cos(ang) * (40), 0)

        entitySet.Add(AddText(JJB.Text2, t1, Math.Abs(J1 - 50), 作图向量方向, Line.Layer, Line.Color, 0))
        '---------------------加弯---------------------------
        Dim Jt = Expression.GetJtouS(Value(3).Value)
        If Jt IsNot Nothing Then
            Dim JC = Val(Expression.GetValue(Value(3).Value, "JC", False))
            Call DrawJtou(Line, jj, ii, JC, Jt, 作图向量方向, k, Value, J1, entitySet)
        Else
            Dim t2 As Point3d = New Point3d(zp(0) + k * Math.Sin(ang) * (J1 + 40), zp(1) - k * Math.Cos(ang) * (J1 + 40), 0)
            entitySet.Add(AddText(CInt(GetDbLineLength(Line)), t2, J1, 作图向量方向, Line.Layer, Line.Color, 0))
        End If
    End Sub


    ''' <summary>
    ''' Like ExplodeLine_5, but both end legs are built from stored offsets and k is fixed at 1, so
    ''' everything offsets to the left of the line direction. Segment labels come from DrawJtou2.
    ''' </summary>
    Private Sub ExplodeLine_6(Line As Line, Value As ResultBuffer, entitySet As DBObjectCollection)
        Dim p As Point3d = Line.StartPoint '起点
        Dim Jd As Point3d = Line.EndPoint '加工点
        Dim lineD As New X_LineD(Line)
        Dim ang = Line.Angle
        Dim ii As Double = Math.Sin(ang), jj As Double = Math.Cos(ang)
        Dim k As Integer = 1
        Dim 作图向量方向 = lineD.GetVec(k)
        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = Line.Layer
        pl.Color = Line.Color
        Dim num As Integer = 0

        Dim LJ As Point3d = Value(4).Value
        '--------------加工线-----------
        Dim x = LJ.X, y = LJ.Y, z = LJ.Z
        ' The start leg is drawn only when its Y offset is nonzero. X steps back from the start
        ' point along the line, Y goes left, and Z steps further back. Example: angle 0, start
        ' (0,0), LJ (50, 200, 100) adds (-150, 200), then (-50, 200).
        If Not y = 0 Then
            Dim ps As Double() = {p.X - x * jj, p.Y - x * ii}
            Dim ps1 As New Point2d(ps(0) - y * ii, ps(1) + y * jj)
            If Not z = 0 Then
                pl.AddVertexAt(num, New Point2d(ps1.X - z * jj, ps1.Y - z * ii), 0, 35, 35)
                num += 1
            End If
            pl.AddVertexAt(num, ps1, 0, 35, 35)
            num += 1
        End If
        pl.AddVertexAt(num, New Point2d(p.X, p.Y), 0, 35, 35)
        num += 1
        pl.AddVertexAt(num, New Point2d(Jd.X, Jd.Y), 0, 35, 35)

        ' The end leg mirrors the start leg from Jd, stepping forward instead of back. Its
        ' vertices are appended after the end point, so num only advances when one is added.
        LJ = Value(5).Value
        x = LJ.X : y = LJ.Y : z = LJ.Z
        If Not y = 0 Then
            num += 1
            Dim ps As Double() = {Jd.X + x * jj, Jd.Y + x * ii}
            Dim ps1 As New Point2d(ps(0) - y * ii, ps(1) + y * jj)
            pl.AddVertexAt(num, ps1, 0, 35, 35)
            If Not z = 0 Then
                num += 1
                pl.AddVertexAt(num, New Point2d(ps1.X + z * jj, ps1.Y + z * ii), 0, 35, 35)
            End If
        End If

        entitySet.Add(pl)

        '--------------基本标注-------------------------
        Dim CD As Double = Value(2).Value
        ' Value(2) is used here as the extension distance; ExplodeLine_3 reads the same index as a
        ' diameter.
        lineD.Extension(CD, 0)
        Dim zp = lineD.SPoint

        '是否起加工标准截距   
        Dim J1 As Integer = Val(Expression.GetValue(Value(3).Value, "H", False))
        J1 = Math.Max(J1, 100)
        Dim da = Expression.GetValue(Value(3).Value, "号", False)
        Dim da2 As Point3d
        If da <> "" Then
            da2 = New Point3d(zp(0) - k * Math.Sin(ang) * (J1 + 80), zp(1) + k * Math.Cos(ang) * (J1 + 80), 0)
            entitySet.Add(AddText(da, da2, J1 + 50, 作图向量方向, Line.Layer, Line.Color, 0))
        End If
        '标注截距
        Dim JJB As New OddsBet(Value(3).Value, False)
        Dim t1 As Point3d = New Point3d(zp(0) - k * Math.Sin(ang) * (40), zp(1) + k * Math.Cos(ang) * (40), 0)

        entitySet.Add(AddText(JJB.Text2, t1, Math.Abs(J1 - 50), 作图向量方向, Line.Layer, Line.Color, 0))
        '---------------------加弯---------------------------
        Dim Jt = Expression.GetJtouS(Value(3).Value)
        If Jt IsNot Nothing Then
            Dim JC = Val(Expression.GetValue(Value(3).Value, "JC", False))
            Call DrawJtou2(Line, jj, ii, JC, Jt, 作图向量方向, k, Value, J1, entitySet)
        Else
            Dim t2 As Point3d = New Point3d(zp(0) + k * Math.Sin(ang) * (J1 + 40), zp(1) - k * Math.Cos(ang) * (J1 + 40), 0)
            entitySet.Add(AddText(CInt(GetDbLineLength(Line)), t2, J1, 作图向量方向, Line.Layer, Line.Color, 0))
        End If

    End Sub

    ''' <summary>
    ''' Splits the line into consecutive segments whose lengths come from Ls. It draws a marker at
    ''' each split and labels each segment, then labels the remainder up to the end point. Len is
    ''' the overlap between neighbouring segments.
    ''' </summary>
    Private Sub DrawJtou(Line As Line, Co As Double, Si As Double, Len As Integer, Ls As List(Of Integer), pp As Vector3d, p As Integer, Value As ResultBuffer, H As Integer, entitySet As DBObjectCollection)
        Dim sp = Line.StartPoint
        Dim zp As New Point2d(sp.X, sp.Y)
        ' mp runs parallel to the walking position zp, 50 to the right of the line.
        Dim mp As New Point2d(sp.X + 50 * Si, sp.Y - 50 * Co)
        ' The labels run on a parallel track (H + 50) away, with p choosing the side.
        Dim ep2d = New Point3d(sp.X + (H + 50) * Si * p, sp.Y - (H + 50) * Co * p, 0)

        For Each LD In Ls
            Dim pl As New Polyline
            pl.SetDatabaseDefaults()
            pl.Layer = Line.Layer
            pl.Color = Line.Color
            zp = New Point2d(zp.X + LD * Co, zp.Y + LD * Si)
            ' With no overlap, each split gets a 150-wide tick that crosses the line from 50 on
            ' the left to 50 on the right.
            If Len = 0 Then
                mp = New Point2d(mp.X + LD * Co, mp.Y + LD * Si)
                pl.AddVertexAt(0, New Point2d(zp.X - 50 * Si, zp.Y + 50 * Co), 0, 150, 150)
                pl.AddVertexAt(1, mp, 0, 150, 150)
            Else
                ' With an overlap, a 100-wide bar runs from the split back by Len, and the walk
                ' restarts from there. Example: Ls {6000, 6000}, Len 500 give bars over 5500..6000
                ' and 11000..11500.
                mp = New Point2d(mp.X + LD * Co, mp.Y + LD * Si)
                Dim mp2 = New Point2d(mp.X - Len * Co, mp.Y - Len * Si)
                pl.AddVertexAt(0, mp, 0, 100, 100)
                pl.AddVertexAt(1, mp2, 0, 100, 100)
                mp = mp2
                zp = New Point2d(zp.X - Len * Co, zp.Y - Len * Si)
            End If
            entitySet.Add(pl)

            ' The label sits midway between the track point before and after this segment. The
            ' track then steps back by Len, so the next label starts where the overlap begins.
            Dim lp = ep2d
            ep2d = New Point3d(ep2d.X + LD * Co, ep2d.Y + LD * Si, 0)
            Dim lineD As New X_LineD(lp, ep2d)
            Dim ce = lineD.Middle
            entitySet.Add(AddText(LD, New Point3d(ce(0), ce(1), 0), H, pp, Line.Layer, Line.Color, 1))

            If Len > 0 Then ep2d = New Point3d(ep2d.X - Len * Co, ep2d.Y - Len * Si, 0)
        Next
        '-----------------------------------------------
        Dim zz As New X_LineD(zp, Line.EndPoint)
        ' The remainder runs from the last walked point to the line's end point, rounded to a
        ' whole number.
        Dim len2 = CLng(zz.Length)
        Dim ss = New Point3d(ep2d.X + len2 * 0.5 * Co, ep2d.Y + len2 * 0.5 * Si, 0)
        entitySet.Add(AddText(len2, ss, H, pp, Line.Layer, Line.Color, 1))

    End Sub

    ''' <summary>
    ''' Walks the segments the way DrawJtou does, but keeps the label track on the line and offsets
    ''' each label from its segment's middle. When there is a start or end leg, it also adds a
    ''' bracketed total that includes the leg.
    ''' </summary>
    Private Sub DrawJtou2(Line As Line, Co As Double, Si As Double, Len As Integer, Ls As List(Of Integer), pp As Vector3d, p As Integer, Value As ResultBuffer, H As Integer, entitySet As DBObjectCollection)
        Dim sp = Line.StartPoint
        Dim zp As New Point2d(sp.X, sp.Y)
        Dim mp As New Point2d(sp.X + 50 * Si, sp.Y - 50 * Co)
        Dim ep2d = sp
        Dim JJB As New OddsBet(Value(3).Value, False)
        ' ZJ1 is the bend value that the hook deductions below are scaled by.
        Dim ZJ1 As Integer = CInt(JJB.Value1)

        If Ls.Count > 0 Then
            Dim N As Long = 0
            Dim LJ As Point3d = Value(4).Value
            If Not LJ.Y = 0 Then
                ' The start hook's length is the diagonal of its X and Y offsets plus Z, minus
                ' YanShen(LJ) times ZJ1. N is a Long, so the Double result is rounded on
                ' assignment.
                N = Math.Abs(Math.Sqrt(LJ.X ^ 2 + LJ.Y ^ 2))
                N += Math.Abs(LJ.Z)
                N -= CalSteelLine.YanShen(LJ) * ZJ1
            End If
            For i = 0 To Ls.Count - 1
                Dim LD As Long = Ls(i)
                Dim pl As New Polyline
                pl.SetDatabaseDefaults()
                pl.Layer = Line.Layer
                pl.Color = Line.Color
                zp = New Point2d(zp.X + LD * Co, zp.Y + LD * Si)
                If Len = 0 Then
                    mp = New Point2d(mp.X + LD * Co, mp.Y + LD * Si)
                    pl.AddVertexAt(0, New Point2d(zp.X - 50 * Si, zp.Y + 50 * Co), 0, 150, 150)
                    pl.AddVertexAt(1, mp, 0, 150, 150)
                Else
                    mp = New Point2d(mp.X + LD * Co, mp.Y + LD * Si)
                    Dim mp2 = New Point2d(mp.X - Len * Co, mp.Y - Len * Si)
                    pl.AddVertexAt(0, mp, 0, 100, 100)
                    pl.AddVertexAt(1, mp2, 0, 100, 100)
                    mp = mp2
                    zp = New Point2d(zp.X - Len * Co, zp.Y - Len * Si)
                End If
                entitySet.Add(pl)

                Dim lp = ep2d
                ep2d = New Point3d(ep2d.X + LD * Co, ep2d.Y + LD * Si, 0)
                Dim lineD As New X_LineD(lp, ep2d)
                Dim ce = lineD.Middle
                ' The label moves (H + 50) to the side given by p, away from the line.
                ce(0) += (H + 50) * Si * p : ce(1) -= (H + 50) * Co * p
                entitySet.Add(AddText(LD, New Point3d(ce(0), ce(1), 0), H, pp, Line.Layer, Line.Color, 1))
                ' Only the first segment carries the start hook, so only it gets the bracketed
                ' total.
                If i = 0 And N > 0 Then
                    ' "+" binds tighter than "&", so this is a numeric sum. Example: LD 6000, N
                    ' 250 gives "(6250)".
                    Dim da = "(" & LD + N & ")"
                    ' The bracketed total goes another H + 30 out, beyond the plain segment label.
                    ce(0) += (H + 30) * Si * p : ce(1) -= (H + 30) * Co * p
                    entitySet.Add(AddText(da, New Point3d(ce(0), ce(1), 0), H, pp, Line.Layer, Line.Color, 1))
                End If


                If Len > 0 Then ep2d = New Point3d(ep2d.X - Len * Co, ep2d.Y - Len * Si, 0)
            Next
        End If
        '-----------------------------------------------
        Dim zz As New X_LineD(zp, Line.EndPoint)
        Dim len2 = CLng(zz.Length)
        Dim ss = zz.Middle
        ss(0) += (H + 50) * Si * p : ss(1) -= (H + 50) * Co * p
        entitySet.Add(AddText(len2, New Point3d(ss(0), ss(1), 0), H, pp, Line.Layer, Line.Color, 1))

        ' The end-hook total is only added when there are segments; an empty Ls skips it even if
        ' an end leg exists.
        If Ls.Count > 0 Then
            Dim N As Long = 0
            Dim LJ As Point3d = Value(5).Value
            ' End hook length is the leg lengths minus a bend deduction: 2 * ZJ1 per bend when
            ' LJ.X is 0, otherwise 0.5 * ZJ1. The second deduction applies when there is a Z
            ' leg. Example: LJ (0, 300, 0) and ZJ1 20 give N = 300 - 40 = 260.
            If Not LJ.Y = 0 Then
                N = Math.Abs(Math.Sqrt(LJ.X ^ 2 + LJ.Y ^ 2))
                N += Math.Abs(LJ.Z)
                If LJ.X = 0 Then
                    N -= 2 * ZJ1
                    If LJ.Z <> 0 Then N -= 2 * ZJ1
                Else
                    N -= 0.5 * ZJ1
                    If LJ.Z <> 0 Then N -= 0.5 * ZJ1
                End If
            End If
            If N > 0 Then
                ' The bracketed total combines the remainder with the end hook and is placed H +
                ' 30 beyond the remainder label.
                Dim da = "(" & len2 + N & ")"
                ss(0) += (H + 30) * Si * p : ss(1) -= (H + 30) * Co * p
                entitySet.Add(AddText(da, New Point3d(ss(0), ss(1), 0), H, pp, Line.Layer, Line.Color, 1))
            End If
        End If

    End Sub


    ''' <summary>
    ''' Draws the line with optional legs at each end. The labels are anchored 250 past the midpoint
    ''' along the drawing direction. The middle label puts a count from GetQuantity in front of the
    ''' OddsBet text.
    ''' </summary>
    Private Sub ExplodeLine_3(Line As Line, Value As ResultBuffer, entitySet As DBObjectCollection)
        Dim p As Point3d = Line.StartPoint '起点
        Dim Jd As Point3d = Line.EndPoint '加工点
        Dim VP As Point3d = Value(4).Value '偏心尺寸
        Dim ang = Line.Angle, k As Integer
        '----计算方向------⑥
        Dim 作图向量方向 = Jd - p
        ' Same direction rule as ExplodeLine_5: the vector is reversed when it points left or
        ' straight down, and k is set to -1.
        If 作图向量方向.X <= 0 And Not (作图向量方向.X = 0 And 作图向量方向.Y > 0) Then
            If (作图向量方向.X < 0 And 作图向量方向.Y > 0) Then
                作图向量方向 = New Vector3d(Math.Abs(作图向量方向.X), -作图向量方向.Y, 作图向量方向.Z)
            Else
                作图向量方向 = New Vector3d(Math.Abs(作图向量方向.X), Math.Abs(作图向量方向.Y), 作图向量方向.Z)
            End If
            k = -1
        Else
            k = 1
        End If

        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = Line.Layer
        pl.Color = Line.Color
        Dim num As Integer = 0
        ' Unlike ExplodeLine_5, a zero VP.Y or VP.Z adds no leg at all, so the polyline has
        ' between two and four vertices.
        If VP.Y <> 0 Then
            pl.AddVertexAt(num, New Point2d(p.X + VP.Y * Math.Sin(ang) * k, p.Y - VP.Y * Math.Cos(ang) * k), 0, 35, 35)
            num += 1
        End If
        pl.AddVertexAt(num, New Point2d(p.X, p.Y), 0, 35, 35)
        num += 1
        pl.AddVertexAt(num, New Point2d(Jd.X, Jd.Y), 0, 35, 35)
        If VP.Z <> 0 Then
            num += 1
            pl.AddVertexAt(num, New Point2d(Jd.X + VP.Z * Math.Sin(ang) * k, Jd.Y - VP.Z * Math.Cos(ang) * k), 0, 35, 35)
        End If
        entitySet.Add(pl)

        Dim Sin = Math.Sin(ang), Cos = Math.Cos(ang)
        Dim lineD As New X_LineD(p.X, p.Y, Jd.X, Jd.Y)
        Dim cc = lineD.Middle '中点
        Dim dz As Double = VP.X * Cos * 0.5, dw As Double = VP.X * Sin * 0.5
        Dim dxp1 = New Point3d(cc(0) - dw, cc(1) + dz, 0)
        Dim YJB As New OddsBet(Value(3).Value, False)
        Dim n As Integer = YJB.Rate '勾数
        Dim V2 As Integer = Value(2).Value  '钢筋直径
        Dim ss As Boolean = Line.ColorIndex = 1 '加工线区分颜色

        '计算加工的个数
        Dim SL = GetQuantity(VP.X, n, V2)

        ' Anchor for all three labels: the midpoint moved 250 along the line, in the direction
        ' chosen by k.
        Dim pp As Double() = {cc(0) + Math.Cos(ang) * 250 * k, cc(1) + Math.Sin(ang) * 250 * k}
        Dim J1 As Integer = Val(Expression.GetValue(Value(3).Value, "H", False))
        J1 = Math.Max(J1, 100)
        Dim da = Expression.GetValue(Value(3).Value, "号", False)
        Dim da2 As Point3d
        If da <> "" Then
            da2 = New Point3d(pp(0) - k * Math.Sin(ang) * (J1 + 80), pp(1) + k * Math.Cos(ang) * (J1 + 80), 0)
            entitySet.Add(AddText(da, da2, J1 + 50, 作图向量方向, Line.Layer, Line.Color, 0))
        End If
        Dim t2 As Point3d = New Point3d(pp(0) - k * Math.Sin(ang) * (40), pp(1) + k * Math.Cos(ang) * (40), 0)
        entitySet.Add(AddText(SL & YJB.Text, t2, Math.Abs(J1 - 50), 作图向量方向, Line.Layer, Line.Color, 0))
        '---------------------加弯---------------------------
        Dim Jt = Expression.GetJtouS(Value(3).Value)
        ' Uses DrawJtou, not DrawJtou2, so the segment labels are placed on the offset track and
        ' no hook totals are added.
        If Jt IsNot Nothing Then
            Dim JC = Val(Expression.GetValue(Value(3).Value, "JC", False))
            Call DrawJtou(Line, Cos, Sin, JC, Jt, 作图向量方向, k, Value, J1, entitySet)
        Else
            Dim t3 As Point3d = New Point3d(pp(0) + k * Math.Sin(ang) * (J1 + 40), pp(1) - k * Math.Cos(ang) * (J1 + 40), 0)
            entitySet.Add(AddText(CInt(GetDbLineLength(Line)), t3, J1, 作图向量方向, Line.Layer, Line.Color, 0))
        End If
    End Sub
End Class
