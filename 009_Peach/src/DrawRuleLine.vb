' Draws Line entities that carry xdata under the application name "fenvilix" as annotated drawings
' instead of plain lines. WorldDraw reads the xdata and treats the entry after the application
' name as a type code. Codes 3 and 5 are drawn inline, while code 2 goes to DrawWallArc and code 6
' to DrwLine. DrawArc lays rows of small circles, and DrawJtou or DrawJtou2 add ticks or segments
' with their distance labels. The string at index 3 feeds Expression and OddsBet; the points at
' indices 4 and 5 give end-hook offsets and, for code 3, the circle span. When no branch reports
' success or something throws, the base overrule draws the line as usual.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class DrawRuleLine
    Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
    ''' <summary>
    ''' Returning True tells AutoCAD the entity has been fully drawn; every path that does not
    ''' return True reaches the base drawing at the end.
    ''' </summary>
    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        Dim zPoint As New Point3d
        Dim sLine As Line = drawable
        Try
            ' GetXDataForApplication gives Nothing when the line has no xdata for this
            ' application; entry 0 is the application name, so the data starts at index 1.
            Dim Value As ResultBuffer = sLine.GetXDataForApplication("fenvilix")
            ' At least four entries, the name plus three values, are required before any branch is
            ' tried.
            If Not Value Is Nothing AndAlso Value.AsArray.Length > 3 Then
                Dim pp As Vector3d
                Dim H As Integer
                Dim pm As Polyline
                Dim Ang As Double
                Dim p3 As Point3d
                Dim Output As Point3d
                Dim spt As Point3d
                Dim TJs As Integer
                Dim Z() As Double
                Dim j2 As Integer
                Dim qb As Integer
                Dim sSr As Double()
                Dim Ls As List(Of Integer)
                Dim Co As Double
                Dim Si As Double
                Dim LZ As String
                Dim JT As Integer
                Dim dy As Double()
                ' Codes other than 2, 3, 5 and 6 leave the Select without drawing, so the base
                ' overrule draws the line.
                Select Case Value(1).Value
                    Case 2
                        ' If DrawWallArc returns False, control falls out of the Select to the
                        ' base drawing.
                        If DrawWallArc(Value, sLine, wd) Then WorldDraw = True : Exit Function
                    Case 3
                        p3 = sLine.StartPoint
                        spt = sLine.EndPoint
                        ' A missing point entry is read as the origin, so all its offsets are zero
                        ' and the matching hooks are left out.
                        Dim pnt As Point3d = If(Value(4).Value Is Nothing, zPoint, Value(4).Value)
                        Output = pnt
                        Ang = sLine.Angle
                        'Get Vec
                        pp = spt - p3
                        Dim Rx As Integer = 1
                        ' Lines pointing left or straight down get pp reversed so text reads left
                        ' to right, and Rx = -1 flips each perpendicular offset so hooks and
                        ' labels keep the same visual side. Example: a line from (100,0) to (0,0)
                        ' gives pp = (100,0) and Rx = -1.
                        If pp.X <= 0 And Not (pp.X = 0 And pp.Y > 0) Then
                            pp = If(pp.X < 0 And pp.Y > 0, New Vector3d(Math.Abs(pp.X), -pp.Y, pp.Z), New Vector3d(Math.Abs(pp.X), Math.Abs(pp.Y), pp.Z))
                            Rx = -1
                        End If
                        ' Vertices go in path order: optional start hook, start point, end point,
                        ' optional end hook; ptx holds the index of the last vertex added.
                        pm = New Polyline()
                        pm.SetDatabaseDefaults()
                        Dim ptx As Integer = 0
                        If Not Output.Y = 0 Then
                            ' The hook is offset Output.Y to the right of the line direction when
                            ' Rx = 1; with Ang = 0 and Output.Y = 200 it lands 200 below the start
                            ' point.
                            pm.AddVertexAt(ptx, New Point2d(p3.X + Output.Y * Math.Sin(Ang) * Rx, p3.Y - Output.Y * Math.Cos(Ang) * Rx), 0, 35, 35)
                            ptx += 1
                        End If
                        pm.AddVertexAt(ptx, New Point2d(p3.X, p3.Y), 0, 35, 35)
                        ptx += 1
                        pm.AddVertexAt(ptx, New Point2d(spt.X, spt.Y), 0, 35, 35)
                        If Not Output.Z = 0 Then
                            ptx += 1
                            pm.AddVertexAt(ptx, New Point2d(spt.X + Output.Z * Math.Sin(Ang) * Rx, spt.Y - Output.Z * Math.Cos(Ang) * Rx), 0, 35, 35)
                        End If
                        ' The third argument is a segment count, which equals the last vertex
                        ' index, so ptx is passed directly; with both hooks there are four
                        ' vertices and three segments.
                        wd.Geometry.Polyline(pm, 0, ptx)
                        pm.Dispose()
                        Si = Math.Sin(Ang)
                        Co = Math.Cos(Ang)
                        Dim LX As New X_LineD(p3.X, p3.Y, spt.X, spt.Y)
                        Z = LX.Middle
                        Dim i9, j9 As Double
                        ' The start point moves half of Output.X to the left of the midpoint.
                        ' DrawArc then walks along Ang - π/2, so the row of circles crosses the
                        ' bar, centred on it.
                        i9 = Output.X * Co * 0.5
                        j9 = Output.X * Si * 0.5
                        p3 = New Point3d(Z(0) - j9, Z(1) + i9, 0)
                        Dim JJ As New OddsBet(Value(3).Value, False)
                        j2 = JJ.Rate
                        qb = Value(2).Value
                        ' The circles cross the bar for a span of Output.X, spaced by the OddsBet
                        ' rate and inset qb at each end. They are drawn only when the line's
                        ' colour index is 1, but the returned count feeds the label either way.
                        TJs = DrawArc(wd, 20, j2, p3, Output.X, Ang - Math.PI / 2, qb, sLine.Delta, sLine.Normal, sLine.ColorIndex = 1, True)
                        ' Colour 6 applies to all text and ticks from here on; DrawArc set colour
                        ' 5 for the circles.
                        wd.SubEntityTraits.Color = 6
                        ReDim sSr(1)
                        ' Labels are anchored 250 along the bar from its midpoint, in reading
                        ' direction.
                        sSr(0) = Z(0) + Math.Cos(Ang) * 250 * Rx
                        sSr(1) = Z(1) + Math.Sin(Ang) * 250 * Rx
                        ' Val gives 0 for a missing or non-numeric H, so the text height is at
                        ' least 100.
                        H = Math.Max(Val(Expression.GetValue(Value(3).Value, "H", False)), 100)
                        LZ = Expression.GetValue(Value(3).Value, "号", False)
                        ' An empty mark skips only the mark text; the count label below is still
                        ' drawn.
                        If LZ = "" Then GoTo Jump3
                        ' The mark sits H + 80 on the side opposite the hooks, at height H + 50;
                        ' with Ang = 0, Rx = 1 and H = 100 it is 180 above the anchor.
                        wd.Geometry.Text(New Point3d(sSr(0) - Rx * Math.Sin(Ang) * (H + 80), sSr(1) + Rx * Math.Cos(Ang) * (H + 80), 0), sLine.Normal, pp, LZ, True, GetTextStyle(H + 50))
Jump3:
                        ' The circle count is joined to the OddsBet text and drawn 40 from the
                        ' anchor at height |H - 50|.
                        wd.Geometry.Text(New Point3d(sSr(0) - Rx * Math.Sin(Ang) * 40, sSr(1) + Rx * Math.Cos(Ang) * 40, 0), sLine.Normal, pp, TJs & JJ.Text, True, GetTextStyle(Math.Abs(H - 50)))
                        ' With a station list, ticks and their distances replace the single
                        ' overall length label on the hook side.
                        Ls = Expression.GetJtouS(Value(3).Value)
                        If Not Ls Is Nothing Then
                            JT = Val(Expression.GetValue(Value(3).Value, "JC", False))
                            DrawJtou(wd, sLine, Co, Si, JT, Ls, pp, sLine.Normal, Rx, H)
                        Else
                            ' CInt rounds the line length to a whole number for display.
                            wd.Geometry.Text(New Point3d(sSr(0) + Rx * Math.Sin(Ang) * (H + 40), sSr(1) - Rx * Math.Cos(Ang) * (H + 40), 0), sLine.Normal, pp, CInt(GetDbLineLength(sLine)), True, GetTextStyle(H))
                        End If
                        WorldDraw = True : Exit Function
                    Case 5
                        p3 = sLine.StartPoint
                        ' Here Output holds the end point and spt the xdata point, the reverse of
                        ' the code 3 branch.
                        Output = sLine.EndPoint
                        Dim pnt As Point3d = If(Value(4).Value Is Nothing, zPoint, Value(4).Value)
                        spt = pnt
                        Ang = sLine.Angle
                        'Get Vec
                        pp = Output - p3
                        Dim Rx As Integer = 1
                        If pp.X <= 0 And Not (pp.X = 0 And pp.Y > 0) Then
                            pp = If(pp.X < 0 And pp.Y > 0, New Vector3d(Math.Abs(pp.X), -pp.Y, pp.Z), New Vector3d(Math.Abs(pp.X), Math.Abs(pp.Y), pp.Z))
                            Rx = -1
                        End If
                        pm = New Polyline()
                        pm.SetDatabaseDefaults()
                        Dim ptx As Integer = 0
                        ' Unlike code 3, this polyline always has four vertices, because a zero
                        ' offset draws a default tick instead of leaving the hook out.
                        If Not spt.Y = 0 Then
                            pm.AddVertexAt(ptx, New Point2d(p3.X + spt.Y * Math.Sin(Ang) * Rx, p3.Y - spt.Y * Math.Cos(Ang) * Rx), 0, 35, 35)
                        Else
                            ' The default start tick lies 175 along the line and 100 to its left
                            ' for Rx = 1, giving (p3.X + 175, p3.Y + 100) when Ang = 0.
                            pm.AddVertexAt(ptx, New Point2d(p3.X + Math.Cos(Ang) * 175 - Math.Sin(Ang) * 100 * Rx, p3.Y + Math.Sin(Ang) * 175 + Math.Cos(Ang) * 100 * Rx), 0, 35, 35)
                        End If
                        ptx += 1
                        pm.AddVertexAt(ptx, New Point2d(p3.X, p3.Y), 0, 35, 35)
                        ptx += 1
                        pm.AddVertexAt(ptx, New Point2d(Output.X, Output.Y), 0, 35, 35)
                        ptx += 1
                        If Not spt.Z = 0 Then
                            pm.AddVertexAt(ptx, New Point2d(Output.X + spt.Z * Math.Sin(Ang) * Rx, Output.Y - spt.Z * Math.Cos(Ang) * Rx), 0, 35, 35)
                        Else
                            ' This mirrors the start default: 175 back from the end point and 100
                            ' to the same side.
                            pm.AddVertexAt(ptx, New Point2d(Output.X - Math.Cos(Ang) * 175 - Math.Sin(Ang) * 100 * Rx, Output.Y - Math.Sin(Ang) * 175 + Math.Cos(Ang) * 100 * Rx), 0, 35, 35)
                        End If
                        wd.Geometry.Polyline(pm, 0, ptx)
                        pm.Dispose()
                        Si = Math.Sin(Ang)
                        Co = Math.Cos(Ang)
                        ' Labels are anchored at the SPoint that X_LineD reports after Extension
                        ' with the xdata point's X, not at the midpoint.
                        Dim LX As New X_LineD(sLine)
                        LX.Extension(spt.X, 0)
                        dy = LX.SPoint
                        wd.SubEntityTraits.Color = 6
                        H = Math.Max(Val(Expression.GetValue(Value(3).Value, "H", False)), 100)
                        LZ = Expression.GetValue(Value(3).Value, "号", False)
                        If LZ = "" Then GoTo Jump5
                        wd.Geometry.Text(New Point3d(dy(0) - Rx * Math.Sin(Ang) * (H + 80), dy(1) + Rx * Math.Cos(Ang) * (H + 80), 0), sLine.Normal, pp, LZ, True, GetTextStyle(H + 50))
Jump5:
                        Dim JJ As New OddsBet(Value(3).Value, False)
                        ' Only OddsBet.Text2 is shown; this branch draws no circles and so has no
                        ' count.
                        wd.Geometry.Text(New Point3d(dy(0) - Rx * Math.Sin(Ang) * 40, dy(1) + Rx * Math.Cos(Ang) * 40, 0), sLine.Normal, pp, JJ.Text2, True, GetTextStyle(Math.Abs(H - 50)))

                        Ls = Expression.GetJtouS(Value(3).Value)
                        If Not Ls Is Nothing Then
                            JT = Val(Expression.GetValue(Value(3).Value, "JC", False))
                            DrawJtou(wd, sLine, Co, Si, JT, Ls, pp, sLine.Normal, Rx, H)
                        Else
                            wd.Geometry.Text(New Point3d(dy(0) + Rx * Math.Sin(Ang) * (H + 40), dy(1) - Rx * Math.Cos(Ang) * (H + 40), 0), sLine.Normal, pp, CInt(GetDbLineLength(sLine)), True, GetTextStyle(H))
                        End If
                        WorldDraw = True : Exit Function
                    Case 6
                        ' DrwLine returns True unless it throws, and the Catch then leads to the
                        ' base drawing.
                        WorldDraw = DrwLine(sLine, wd, Value) : Exit Function
                End Select
            End If
        Catch ex As Exception
        End Try
        Return MyBase.WorldDraw(drawable, wd)
    End Function
    ''' <summary>
    ''' Returns the number of circles in the row, Dx + 1, whether or not they are drawn; isV
    ''' switches the drawing on and isColor the colour 5 override.
    ''' </summary>
    Private Function DrawArc(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal Sz As Integer, ByVal JJ As Integer, ByVal Spt As Point3d, ByVal len As Double, ByVal A As Double, ByVal qb As Integer, ByVal delta As Vector3d, ByVal Normal As Vector3d, Optional ByVal isV As Boolean = True, Optional ByVal isColor As Boolean = True) As Integer
        ' The usable span excludes qb at each end. Example: len 1000, qb 25 and JJ 200 give Cx =
        ' 4.75 and Dx = 4; the fraction 0.75 exceeds 0.25, so Dx becomes 5.
        Dim Cx As Double = (len - (qb * 2)) / JJ
        ' A JJ of zero makes Cx infinite, so the count cannot be converted to Integer, and the
        ' exception ends in the caller's Catch.
        Dim Dx As Double = Math.Truncate(Cx)
        Dim B As Double = Cx - Dx
        ' Only a remainder above a quarter adds a gap; smaller remainders are absorbed by widening
        ' the existing gaps.
        If B > 0.25 Then Dx += 1
        If isV = True Then
            ' Spacing is recomputed so the gaps fill the span exactly. In the example 950 / 5 =
            ' 190, putting circles at 25, 215 and so on up to 975 from Spt.
            Cx = (len - (qb * 2)) / Dx
            Dim Si As Double = Math.Sin(A)
            Dim Co As Double = Math.Cos(A)
            Spt = New Point3d(Spt.X + qb * Co, Spt.Y + qb * Si, 0)
            If isColor = True Then
                wd.SubEntityTraits.Color = 5
            End If
            ' A full 2π sweep from the Delta direction draws a closed circle of radius Sz.
            wd.Geometry.CircularArc(Spt, Sz, Normal, delta, 2 * Math.PI, Autodesk.AutoCAD.GraphicsInterface.ArcType.ArcChord)
            For L1 As Integer = 1 To Dx
                Spt = New Point3d(Spt.X + Cx * Co, Spt.Y + Cx * Si, 0)
                wd.Geometry.CircularArc(Spt, Sz, Normal, delta, 2 * Math.PI, Autodesk.AutoCAD.GraphicsInterface.ArcType.ArcChord)
            Next
        End If
        Return Dx + 1
    End Function
    ''' <summary>
    ''' 标绘箭头
    ''' </summary>
    ''' <param name="wd">墙面参数</param>
    ''' <param name="Line">墙面对象</param>
    ''' <param name="Co">墙角度cos</param>
    ''' <param name="Si">墙角度sin</param>
    ''' <param name="Len">需要标绘出的箭头长度</param>
    ''' <param name="Ls">箭头排列数据</param>
    ''' <param name="pp">文字方向</param>
    ''' <param name="Normal">法向</param>
    ''' <param name="H">字体高度</param>
    Private Sub DrawJtou(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal Line As Line, ByVal Co As Double, ByVal Si As Double, ByVal Len As Integer, ByVal Ls As List(Of Integer), ByVal pp As Vector3d, ByVal Normal As Vector3d, ByVal t As Integer, ByVal H As Integer)
        ' Each entry of Ls is measured from where the previous tick or segment ended and is
        ' labelled with its distance; a final label gives what is left to the end point.
        Dim spt As Point3d = Line.StartPoint
        Dim p3 As New Point2d(spt.X, spt.Y)
        '理论墙起点
        Dim p31 As New Point2d(spt.X + 50 * Si, spt.Y - 50 * Co)
        '理论墙文字起点
        Dim Lp As New Point3d(spt.X + (H + 50) * Si * t, spt.Y - (H + 50) * Co * t, 0)

        ' p3 runs on the line, p31 on a parallel 50 to the right, and Lp on the label row, and all
        ' three advance together by each station.
        For Each TJ As Integer In Ls
            Dim pm As New Polyline()
            pm.SetDatabaseDefaults()
            p3 = New Point2d(p3.X + TJ * Co, p3.Y + TJ * Si)
            ' Len = 0 draws a 100-long cross tick of width 150 straddling the line at the station.
            If Len = 0 Then
                p31 = New Point2d(p31.X + TJ * Co, p31.Y + TJ * Si)
                pm.AddVertexAt(0, New Point2d(p3.X - 50 * Si, p3.Y + 50 * Co), 0, 150, 150)
                pm.AddVertexAt(1, p31, 0, 150, 150)
            Else
                ' Len > 0 draws a Len-long segment ending at the station and running back toward
                ' the start, 50 right of the line; the next station counts from its start.
                ' Example: Ls = {1000, 2000}, Len 200 and Ang 0 from the origin give segments
                ' 800–1000 and 2600–2800, leaving p3 at 2600.
                p31 = New Point2d(p31.X + TJ * Co, p31.Y + TJ * Si)
                Dim p32 As New Point2d(p31.X - Len * Co, p31.Y - Len * Si)
                pm.AddVertexAt(0, p31, 0, 100, 100)
                pm.AddVertexAt(1, p32, 0, 100, 100)
                p31 = p32
                p3 = New Point2d(p3.X - Len * Co, p3.Y - Len * Si)
            End If
            wd.Geometry.Polyline(pm, 0, 1)
            pm.Dispose()
            Lp = New Point3d(Lp.X + TJ * Co, Lp.Y + TJ * Si, 0)
            ' The distance text is centred on the interval just walked, half of TJ back from Lp,
            ' then moved a further 300 back in reading direction.
            wd.Geometry.Text(New Point3d(Lp.X - (TJ * 0.5 + 300 * t) * Co, Lp.Y - (TJ * 0.5 + 300 * t) * Si, 0), Normal, pp, CStr(TJ), True, GetTextStyle(H))
            If Len > 0 Then
                Lp = New Point3d(Lp.X - Len * Co, Lp.Y - Len * Si, 0)
            End If
        Next
        ' A1 is the distance from the last segment start or tick to the end point; its label sits
        ' midway along that remainder, moved 250 back.
        Dim Lx As New X_LineD(p3, Line.EndPoint)
        Dim A1 As Long = Lx.Length
        wd.Geometry.Text(New Point3d(Lp.X + (A1 * 0.5 - 250 * t) * Co, Lp.Y + (A1 * 0.5 - 250 * t) * Si, 0), Normal, pp, CStr(A1), True, GetTextStyle(H))
    End Sub
    ''' <summary>
    ''' Draws the code 6 layout: the bar with optional two-leg hooks at each end, each leg labelled
    ''' with its length, then the mark, the OddsBet text and either stations or the overall length.
    ''' </summary>
    Private Function DrwLine(ByVal line As Line, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal Value As ResultBuffer) As Boolean
        Dim sp1 As Point3d = line.StartPoint
        Dim ep1 As Point3d = line.EndPoint
        Dim Lx As New X_LineD(line)
        Dim Ang As Double = line.Angle
        Dim Si As Double = Math.Sin(Ang)
        Dim Co As Double = Math.Cos(Ang)
        Dim Rx As Integer = 1
        Dim pp As Vector3d = Lx.GetVec(Rx)
        Dim pm As New Polyline()
        pm.SetDatabaseDefaults()
        Dim ptx As Integer = 0
        ' At each end, X pushes the hook foot out along the line, Y is the perpendicular leg to
        ' the left of the line direction, and Z adds a final outward leg parallel to the line. A
        ' zero Y drops that end's hook, Z included.
        Dim pot As Point3d = If(Value(4).Value Is Nothing, New Point3d, Value(4).Value)
        Dim x As Double = pot.X
        Dim y As Double = pot.Y
        Dim z As Double = pot.Z
        Dim p2 As Point2d
        If Not y = 0 Then
            ' Example: Ang 0, start at the origin and point (100, 200, 300) give p2 = (-100, 200)
            ' and p3 = (-400, 200), with legs labelled 300 and 224.
            Dim dy() As Double = {sp1.X - x * Co, sp1.Y - x * Si}
            p2 = New Point2d(dy(0) - y * Si, dy(1) + y * Co)
            ' The outer leg is added first, so the vertices run from the far end of the start hook
            ' to the far end of the end hook.
            If Not z = 0 Then
                Dim p3 As New Point2d(p2.X - z * Co, p2.Y - z * Si)

                pm.AddVertexAt(ptx, p3, 0, 35, 35)
                ptx += 1
                Dim Line0 As New X_LineD(p3, p2)
                Dim Z0 As Long = Line0.Length
                Dim Rx0 As Integer = 1
                Dim pX0 As Vector3d = Line0.GetVec(Rx0)
                DrawMText(Line0, Z0, 100, 50, pX0, Rx0, wd)
            End If
            pm.AddVertexAt(ptx, p2, 0, 35, 35)
            ptx += 1
            Dim Line1 As New X_LineD(p2, sp1)
            Dim Z1 As Long = Line1.Length
            Dim Rx1 As Integer = 1
            Dim pX1 As Vector3d = Line1.GetVec(Rx1)
            DrawMText(Line1, Z1, 100, 50, pX1, Rx1, wd)
        End If

        ' ptx finishes at the last vertex index, which is the segment count the Polyline call
        ' needs.
        pm.AddVertexAt(ptx, New Point2d(sp1.X, sp1.Y), 0, 35, 35)
        ptx += 1
        pm.AddVertexAt(ptx, New Point2d(ep1.X, ep1.Y), 0, 35, 35)
        pot = If(Value(5).Value Is Nothing, New Point3d, Value(5).Value)
        x = pot.X
        y = pot.Y
        z = pot.Z
        If Not y = 0 Then
            ptx += 1
            ' The end hook mirrors the start: X extends past the end point, Y goes to the left,
            ' and Z continues outward.
            Dim dy() As Double = {ep1.X + x * Co, ep1.Y + x * Si}
            p2 = New Point2d(dy(0) - y * Si, dy(1) + y * Co)
            pm.AddVertexAt(ptx, p2, 0, 35, 35)
            Dim Line1 As New X_LineD(ep1, p2)
            Dim Z1 As Long = Line1.Length
            Dim Rx1 As Integer = 1
            Dim pX1 As Vector3d = Line1.GetVec(Rx1)
            DrawMText(Line1, Z1, 100, 50, pX1, Rx1, wd)
            If Not z = 0 Then
                ptx += 1
                Dim p3 As New Point2d(p2.X + z * Co, p2.Y + z * Si)
                pm.AddVertexAt(ptx, p3, 0, 35, 35)
                Dim Line0 As New X_LineD(p2, p3)
                Dim Z0 As Long = Line0.Length
                Dim pX0 As Vector3d = Line0.GetVec(Rx1)
                DrawMText(Line0, Z0, 100, 50, pX0, Rx1, wd)
            End If
        End If
        wd.Geometry.Polyline(pm, 0, ptx)
        pm.Dispose()

        ' Index 2 is the extension given to X_LineD.Extension, whose SPoint then anchors the
        ' labels.
        Dim Wall As Double = Value(2).Value
        Lx.Extension(Wall, 0)
        Dim SPt() As Double = Lx.SPoint
        wd.SubEntityTraits.Color = 6
        Dim JJ As String = Expression.GetValue(Value(3).Value, "H", False)
        Dim H As Integer = Math.Max(Val(JJ), 100)
        Dim LZ = Expression.GetValue(Value(3).Value, "号", False)
        If LZ = "" Then GoTo Jump
        wd.Geometry.Text(New Point3d(SPt(0) - Rx * Math.Sin(Ang) * (H + 80), SPt(1) + Rx * Math.Cos(Ang) * (H + 80), 0), line.Normal, pp, LZ, True, GetTextStyle(H + 50))
Jump:
        Dim bg As New OddsBet(Value(3).Value, False)
        wd.Geometry.Text(New Point3d(SPt(0) - Rx * Math.Sin(Ang) * 40, SPt(1) + Rx * Math.Cos(Ang) * 40, 0), line.Normal, pp, bg.Text2, True, GetTextStyle(Math.Abs(H - 50)))

        Dim Ls As List(Of Integer) = Expression.GetJtouS(Value(3).Value)
        If Not Ls Is Nothing Then
            Dim JT As Integer = Val(Expression.GetValue(Value(3).Value, "JC", False))
            ' Code 6 uses DrawJtou2, which labels along the segments and adds hook totals.
            DrawJtou2(wd, line, Co, Si, JT, Ls, pp, Value, Rx, H)
        Else
            wd.Geometry.Text(New Point3d(SPt(0) + Rx * Math.Sin(Ang) * (H + 40), SPt(1) - Rx * Math.Cos(Ang) * (H + 40), 0), line.Normal, pp, GetDbLineLength(line), True, GetTextStyle(H))
        End If
        Return True
    End Function
    ''' <summary>
    ''' Walks Ls like DrawJtou, but labels each interval with DrawMText along it. When the first or
    ''' last interval adjoins a hook, a second label in brackets gives the length including that
    ''' hook.
    ''' </summary>
    Private Sub DrawJtou2(ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw, ByVal Line As Line, ByVal Co As Double, ByVal Si As Double, ByVal Len As Integer, ByVal Ls As List(Of Integer), ByVal pp As Vector3d, ByVal Value As ResultBuffer, ByVal t As Integer, ByVal H As Integer)
        Dim spt As Point3d = Line.StartPoint
        Dim p3 As New Point2d(spt.X, spt.Y)
        '理论墙起点
        Dim p31 As New Point2d(spt.X + 50 * Si, spt.Y - 50 * Co)
        '理论墙文字起点
        Dim Lp As New Point3d(spt.X, spt.Y, spt.Z)
        ' JJ, OddsBet.Value1 as an integer, scales the deductions taken from the hook lengths.
        Dim W As New OddsBet(Value(3).Value, False)
        Dim JJ As Integer = CInt(W.Value1)
        Dim JT As Integer = 1
        Dim Pvec As Vector3d = New X_LineD(Line).GetVec(JT)
        Dim zPoint As New Point3d
        If Ls.Count > 0 Then
            Dim llz As Long = 0
            Dim dzj As Point3d = If(Value(4).Value Is Nothing, zPoint, Value(4).Value)
            If dzj.Y <> 0 Then
                ' llz is the start hook's length: the slanted X–Y leg plus the Z leg, less
                ' CalSteelLine.YanShen times JJ, with each step rounded because llz is a Long. It
                ' stays zero without a Y leg.
                llz = Math.Abs(Math.Sqrt(dzj.X ^ 2 + dzj.Y ^ 2))
                llz += Math.Abs(dzj.Z)
                llz -= CalSteelLine.YanShen(dzj) * JJ
            End If
            For L1 As Integer = 0 To Ls.Count - 1
                Dim TJ As Long = Ls(L1)

                Dim pm As New Polyline()
                pm.SetDatabaseDefaults()
                p3 = New Point2d(p3.X + TJ * Co, p3.Y + TJ * Si)
                If Len = 0 Then
                    p31 = New Point2d(p31.X + TJ * Co, p31.Y + TJ * Si)
                    pm.AddVertexAt(0, New Point2d(p3.X - 50 * Si, p3.Y + 50 * Co), 0, 150, 150)
                    pm.AddVertexAt(1, p31, 0, 150, 150)
                Else
                    p31 = New Point2d(p31.X + TJ * Co, p31.Y + TJ * Si)
                    Dim p32 As New Point2d(p31.X - Len * Co, p31.Y - Len * Si)
                    pm.AddVertexAt(0, p31, 0, 100, 100)
                    pm.AddVertexAt(1, p32, 0, 100, 100)
                    p31 = p32
                    p3 = New Point2d(p3.X - Len * Co, p3.Y - Len * Si)
                End If
                wd.Geometry.Polyline(pm, 0, 1)
                pm.Dispose()
                Dim xz As Point3d = Lp
                Lp = New Point3d(Lp.X + TJ * Co, Lp.Y + TJ * Si, 0)
                Dim Line0 As New X_LineD(xz, Lp)

                DrawMText(Line0, CStr(TJ), H, -H - 50, Pvec, JT, wd)
                ' Only the first interval touches the start hook, so TJ + llz, summed as numbers
                ' before the concatenation, is drawn once, in a second row further out.
                If L1 = 0 And llz > 0 Then
                    Dim Str As String = "(" & TJ + llz & ")"
                    Line0 = New X_LineD(xz, Lp)
                    DrawMText(Line0, Str, H, (-H) * 2 - 80, Pvec, JT, wd)
                End If
                If Len > 0 Then
                    Lp = New Point3d(Lp.X - Len * Co, Lp.Y - Len * Si, 0)
                End If
            Next
        End If
        Dim Lx As New X_LineD(p3, Line.EndPoint)
        Dim A1 As Long = Lx.Length
        DrawMText(Lx, CStr(A1), H, -H - 50, Pvec, JT, wd)
        If Ls.Count > 0 Then
            Dim llz As Long = 0
            Dim dzj As Point3d = If(Value(5).Value Is Nothing, zPoint, Value(5).Value)
            If dzj.Y <> 0 Then
                llz = Math.Abs(Math.Sqrt(dzj.X ^ 2 + dzj.Y ^ 2))
                llz += Math.Abs(dzj.Z)
                ' The end deduction is fixed: 2 × JJ for a hook with X = 0 and 0.5 × JJ otherwise,
                ' taken again when a Z leg exists. Example: point (0, 200, 0) with JJ 10 gives llz
                ' = 180 and the bracketed label A1 + 180.
                If dzj.X = 0 Then
                    llz -= 2 * JJ
                    If dzj.Z <> 0 Then llz -= 2 * JJ
                Else
                    llz -= 0.5 * JJ
                    If dzj.Z <> 0 Then llz -= 0.5 * JJ
                End If
            End If
            If llz > 0 Then
                Dim Str As String = "(" & A1 + llz & ")"
                DrawMText(Lx, Str, H, (-H) * 2 - 80, Pvec, JT, wd)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Code 2 draws only the circle row, along the line from its start point, inset by index 2 at
    ''' both ends and spaced by the OddsBet rate, keeping the current colour.
    ''' </summary>
    Private Function DrawWallArc(ByVal Value As ResultBuffer, ByVal Line As Line, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        Try
            Dim JJ As New OddsBet(Value(3).Value, False)
            Dim j2 As Integer = JJ.Rate
            Dim Spt As Point3d = Line.StartPoint
            ' Co holds the line angle itself, passed as the walking direction.
            Dim Co As Double = Line.Angle
            Dim TJs As Integer = Value(2).Value
            Dim Len As Double = GetDbLineLength(Line)
            ' Example: length 3000, inset 50 and rate 150 give 2900 / 150 = 19.33, rounded up to
            ' 20 gaps of 145, so 21 circles.
            DrawArc(wd, 20, j2, Spt, Len, Co, TJs, Line.Delta, Line.Normal, True, False)
            Return True
        Catch ex As Exception
            ' False sends WorldDraw on to the base drawing of the line.
            Return False
        End Try
    End Function
End Class
