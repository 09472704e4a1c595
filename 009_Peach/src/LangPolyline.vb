' Draws annotation texts and marks along the wide segments of a polyline, supplies grips for
' editing them, and stores all of this data in the polyline's "fenvilix" extended data. WorldDraw
' and GetGripPoints both load that data into LData and walk the vertices. Each keeps a running
' count of segments that have width, and that count picks the matching entry in LData's parallel
' lists. MoveGripPointsAt applies a dragged grip to the vertices or the data, then writes the data
' back through GetXData. A grip's ShapeKind selects the action: 0 for a vertex, 1 to 5 for a text
' slot filled from TEXT entities under the drop point, and 6 or more for a mark label. LData also
' writes the stored texts and the measured segment lengths out as tagged text for export.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class LangPolyline
    ''' <summary>
    ''' These bounds are 3π/4 (135°) and 7π/4 (315°) in radians, on the same [0, 2π) scale as
    ''' Vector2d.Angle. A segment direction in [FlipAngleMin, FlipAngleMax) gets IsReverse = -1. Its
    ''' offsets are then mirrored to the other side and its text direction is negated.
    ''' </summary>
    Public Const FlipAngleMin As Double = 2.356194490192345
    Public Const FlipAngleMax As Double = 5.497787143782138

    ''' <summary>
    ''' Draws the annotations of every segment whose end width is nonzero. fj is passed as the LData
    ''' index, so the n-th wide segment uses entry n whatever its vertex index.
    ''' </summary>
    Public Shared Function WorldDraw(drawable As Drawable, wd As WorldDraw) As Boolean
        ' An error here, or one raised inside TextInPoint, resumes at the next statement of this
        ' method. A segment whose drawing fails is skipped and the loop goes on to the next one.
        On Error Resume Next

        ' The implicit narrowing from Drawable to Polyline needs Option Strict Off.
        Dim pline As Autodesk.AutoCAD.DatabaseServices.Polyline = drawable
        Dim n As Integer = pline.NumberOfVertices
        ' Polylines with fewer than three vertices get no annotation drawing and return at once.
        If n < 3 Then Return True

        ' LData reads buffer items 2 to 9. Items 0 and 1 are the application name and the 1070
        ' value that GetXData writes first.
        Dim data As LData = New LData(pline.GetXDataForApplication("fenvilix"))
        ' Example: with end widths 0, 400, 0, 400, segment 1 draws entry 0 and segment 3 draws
        ' entry 1.
        Dim fj As Integer = 0

        For i As Integer = 0 To n - 2
            Dim kW As Double = pline.GetEndWidthAt(i)
            ' A zero-width segment carries no annotations and does not advance fj.
            If kW = 0 Then Continue For
            Dim SP As Point2d = pline.GetPoint2dAt(i)
            Dim EP As Point2d = pline.GetPoint2dAt(i + 1)
            TextInPoint(SP, EP, kW, data, fj, wd)
            fj += 1
        Next

        Return True

    End Function

    ''' <summary>
    ''' Lays out one segment in its own frame. The unit direction is (COSA, Sina) and the side
    ''' normal is (-Sina, COSA), both scaled by IsReverse. TL is drawn at the start and TR at the
    ''' end, each 10 beyond the edge. TC and TB are centred on the midpoint at 150 and 500 beyond
    ''' the edge. Byan lines are drawn on the opposite side, and marks are drawn last in colour 1. V
    ''' is a structure copy, but it shares the same List objects.
    ''' </summary>
    Private Shared Sub TextInPoint(SP As Point2d, EP As Point2d, W As Double, V As LData, i As Integer, wd As WorldDraw)
        ' W is now half the polyline width, the distance from the centreline to either edge. Every
        ' offset below starts from that edge.
        W = W / 2

        Dim ANG = SP.GetVectorTo(EP).Angle
        Dim Sina = Math.Sin(ANG)
        Dim COSA = Math.Cos(ANG)
        ' Example: (0,0)→(1000,0) has angle 0, so IsReverse is 1. (0,0)→(-1000,0) has angle π ≈
        ' 3.14, which lies inside the range, so IsReverse is -1.
        Dim IsReverse As Double = If(ANG >= FlipAngleMin And ANG < FlipAngleMax, -1, 1)

        ' One style serves both drawing and TextLen, so the measured lengths match the drawn text.
        ' It is disposed at End Using, including on the early Exit Sub below.
        Using tp As New Autodesk.AutoCAD.GraphicsInterface.TextStyle
            ' Size 300 applies to the four slots and to the Byan lines. The marks switch to 150
            ' further down.
            tp.TextSize = 300 '字体大小
            tp.FileName = "tssdeng.shx" '英文提示字体样式
            tp.BigFontFileName = "gbcbig.shx"
            tp.XScale = 0.7 '宽度比例

            ' This is the text baseline direction. When reversed it points from EP back to SP.
            Dim VX As Double = (EP.X - SP.X) * IsReverse
            Dim VY As Double = (EP.Y - SP.Y) * IsReverse
            '绘制 文字
            Dim STX As String

            Dim X As Double, Y As Double

            ' Example: for (0,0)→(1000,0) with width 400 (W = 200), the TL anchor is (0, 210).
            STX = V.ItemTL(i)
            If STX <> "" Then
                X = SP.X - Sina * (W + 10) * IsReverse
                Y = SP.Y + COSA * (W + 10) * IsReverse
                ' A reversed text runs back toward SP. Moving the anchor forward by its length L
                ' makes the text end at the start of the segment instead of before it.
                If IsReverse = -1 Then
                    Dim L = TextLen(tp, STX, wd)
                    X = X + COSA * L
                    Y = Y + Sina * L
                End If
                wd.Geometry.Text(New Point3d(X, Y, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), STX, False, tp)
            End If


            Dim MX As Double, MY As Double

            ' The TR anchor sits beside EP. When not reversed, the text is pulled back by its
            ' length so that it ends at EP.
            STX = V.ItemTR(i)
            If STX <> "" Then
                MX = EP.X - Sina * (W + 10) * IsReverse
                MY = EP.Y + COSA * (W + 10) * IsReverse
                If IsReverse = 1 Then
                    Dim L = TextLen(tp, STX, wd)
                    MX = MX - COSA * L
                    MY = MY - Sina * L
                End If
                wd.Geometry.Text(New Point3d(MX, MY, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), STX, False, tp)
            End If

            ' The centred slots move half the text length against the text direction. Multiplying
            ' by IsReverse keeps them centred in both directions.
            Dim MidX As Double = (SP.X + EP.X) / 2, MidY As Double = (SP.Y + EP.Y) / 2
            Dim CX As Double, CY As Double

            STX = V.ItemTC(i)
            If STX <> "" Then
                CX = MidX - Sina * (W + 150) * IsReverse
                CY = MidY + COSA * (W + 150) * IsReverse

                ' Example: (0,0)→(2000,0), W = 200, text length 600: CX = 1000 − 300 = 700 and CY
                ' = 350, so the text spans x 700 to 1300.
                Dim L = TextLen(tp, STX, wd) / 2
                CX = CX - COSA * L * IsReverse
                CY = CY - Sina * L * IsReverse
                wd.Geometry.Text(New Point3d(CX, CY, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), STX, False, tp)
            End If

            Dim BotX As Double, BotY As Double

            STX = V.ItemTB(i)
            If STX <> "" Then
                BotX = MidX - Sina * (W + 500) * IsReverse
                BotY = MidY + COSA * (W + 500) * IsReverse

                Dim L = TextLen(tp, STX, wd) / 2
                BotX = BotX - COSA * L * IsReverse
                BotY = BotY - Sina * L * IsReverse
                wd.Geometry.Text(New Point3d(BotX, BotY, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), STX, False, tp)
            End If

            ' ItemB splits the Byan entry at CRLF and returns Nothing for an empty entry, so an
            ' empty entry draws nothing.
            Dim ByanLines() As String = V.ItemB(i)

            If ByanLines IsNot Nothing Then
                ' The sign of the normal is flipped here, which puts the Byan lines on the side
                ' opposite the slot texts, starting 310 beyond the edge.
                Dim ByanX As Double = MidX + Sina * (W + 310) * IsReverse
                Dim ByanY As Double = MidY - COSA * (W + 310) * IsReverse
                For Each ByanLine As String In ByanLines

                    Dim L = TextLen(tp, ByanLine, wd) / 2
                    Dim LineX As Double = ByanX - COSA * L * IsReverse
                    Dim LineY As Double = ByanY - Sina * L * IsReverse


                    wd.Geometry.Text(New Point3d(LineX, LineY, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), ByanLine, False, tp)

                    ' Each further line moves 300 (the text size) further away from the segment.
                    ByanX = ByanX + Sina * 300 * IsReverse
                    ByanY = ByanY - COSA * 300 * IsReverse
                Next
            End If

            ' The mark labels below use half the slot text size.
            tp.TextSize = 150 '字体大小

            Dim Marks() As String = V.ItemK(i)
            If Marks Is Nothing Then Exit Sub

            ' The current trait colour is saved, all marks are drawn in colour index 1, and the
            ' saved colour is restored after the loop.
            Dim OldColor As Integer = wd.SubEntityTraits.Color
            wd.SubEntityTraits.Color = 1
            For Each Mark As String In Marks

                ' Each mark is "offset,size[,label]". Lines with fewer than two fields are
                ' skipped. DX, DY is the point OD along (COSA, Sina)·IsReverse from SP.
                Dim DS() As String = Split(Mark, ",")
                If DS.Length < 2 Then Continue For
                ' Val reads a leading number and gives 0 for text that has none.
                Dim OD As Double = Val(DS(0))
                Dim DX As Double = SP.X + COSA * OD * IsReverse '预定轴距点
                Dim DY As Double = SP.Y + Sina * OD * IsReverse '预定轴距点
                Dim OC As Double = Val(DS(1))
                ' Example: a size of 300 gives OC = 300/2 + 50 = 200. A size of 20 is below 50, is
                ' replaced by 200, and gives OC = 150.
                If OC < 50 Then OC = 200
                OC = OC / 2 + 50

                ' The labelled figure is drawn only when the mark has a third field and the width
                ' exceeds 100 (W > 50).
                If DS.Length > 2 And W > 50 Then '画树形
                    ' OW1 insets the figure by 20 from each edge.
                    Dim OW1 = W - 20 '绘制最外层的半边宽

                    Dim AX1 As Double = DX - Sina * OW1 * IsReverse
                    Dim AY1 As Double = DY + COSA * OW1 * IsReverse
                    Dim AX2 As Double = DX + Sina * OW1 * IsReverse
                    Dim AY2 As Double = DY - COSA * OW1 * IsReverse

                    Dim FX11 As Double = AX1 - COSA * (OC + 2 * OW1 + 200) * IsReverse
                    Dim FY11 As Double = AY1 - Sina * (OC + 2 * OW1 + 200) * IsReverse
                    Dim FX12 As Double = AX1 - COSA * (OC + 2 * OW1) * IsReverse
                    Dim FY12 As Double = AY1 - Sina * (OC + 2 * OW1) * IsReverse

                    Dim FX13 As Double = AX2 - COSA * OC * IsReverse
                    Dim FY13 As Double = AY2 - Sina * OC * IsReverse
                    Dim FX14 As Double = AX2 + COSA * OC * IsReverse
                    Dim FY14 As Double = AY2 + Sina * OC * IsReverse

                    Dim FX15 As Double = AX1 + COSA * (OC + 2 * OW1) * IsReverse
                    Dim FY15 As Double = AY1 + Sina * (OC + 2 * OW1) * IsReverse
                    Dim FX16 As Double = AX1 + COSA * (OC + 2 * OW1 + 200) * IsReverse
                    Dim FY16 As Double = AY1 + Sina * (OC + 2 * OW1 + 200) * IsReverse

                    ' This polyline is built only for display. It is never added to a database and
                    ' is disposed after drawing. Its six points run along the +normal inset edge,
                    ' cross to the opposite inset edge at ±OC, and return, with a 200 tail at each
                    ' end.
                    Using FlagLine As New Autodesk.AutoCAD.DatabaseServices.Polyline
                        FlagLine.AddVertexAt(0, New Point2d(FX11, FY11), 0, 10, 10)
                        FlagLine.AddVertexAt(1, New Point2d(FX12, FY12), 0, 10, 10)
                        FlagLine.AddVertexAt(2, New Point2d(FX13, FY13), 0, 10, 10)
                        FlagLine.AddVertexAt(3, New Point2d(FX14, FY14), 0, 10, 10)
                        FlagLine.AddVertexAt(4, New Point2d(FX15, FY15), 0, 10, 10)
                        FlagLine.AddVertexAt(5, New Point2d(FX16, FY16), 0, 10, 10)
                        ' Starting at vertex 0, five segments cover all six vertices.
                        wd.Geometry.Polyline(FlagLine, 0, 5)
                    End Using
                    Dim FXT As Double = OC + 2 * OW1, FYT = -75
                    ' Local (FXT, FYT) is rotated by the segment angle: x = FXT·cos − FYT·sin and
                    ' y = FYT·cos + FXT·sin. The result is then scaled by IsReverse and moved to
                    ' DX, DY. FYT = −75 puts the label on the −normal side.
                    Dim LX = (FXT * COSA - FYT * Sina) * IsReverse + DX, LY = (FYT * COSA + FXT * Sina) * IsReverse + DY

                    wd.Geometry.Text(New Point3d(LX, LY, 0), New Vector3d(0, 0, 1), New Vector3d(VX, VY, 1), DS(2), False, tp)

                End If


                ' Every mark, with or without a label, gets two groups of three full-width cross
                ' lines at ±W from the centreline. Example with OC = 200: the lines fall at −200,
                ' −250, −300 and +200, +250, +300 along the segment from DX.
                Dim FX1 As Double = DX - Sina * W * IsReverse
                Dim FY1 As Double = DY + COSA * W * IsReverse
                Dim FX2 As Double = DX + Sina * W * IsReverse
                Dim FY2 As Double = DY - COSA * W * IsReverse
                Dim YX As Double = COSA * OC * IsReverse
                Dim YY As Double = Sina * OC * IsReverse
                Dim WY1 As Double = COSA * 50 * IsReverse
                Dim WY2 As Double = Sina * 50 * IsReverse


                Dim XS1 As Double = FX1 - YX
                Dim YS1 As Double = FY1 - YY
                Dim XS2 As Double = FX2 - YX
                Dim YS2 As Double = FY2 - YY

                ' The Exit For after the third line stops the loop before a fourth 50 step is
                ' applied.
                For iu As Integer = 0 To 2

                    wd.Geometry.WorldLine(New Point3d(XS1, YS1, 0), New Point3d(XS2, YS2, 0))

                    If iu >= 2 Then Exit For

                    XS1 -= WY1
                    YS1 -= WY2
                    XS2 -= WY1
                    YS2 -= WY2
                Next

                ' The second group restarts at +OC and steps outward in the opposite direction.
                XS1 = FX1 + YX
                YS1 = FY1 + YY
                XS2 = FX2 + YX
                YS2 = FY2 + YY

                For iu As Integer = 0 To 2

                    wd.Geometry.WorldLine(New Point3d(XS1, YS1, 0), New Point3d(XS2, YS2, 0))

                    If iu >= 2 Then Exit For

                    XS1 += WY1
                    YS1 += WY2
                    XS2 += WY1
                    YS2 += WY2
                Next
            Next

            wd.SubEntityTraits.Color = OldColor
        End Using
    End Sub

    ''' <summary>
    ''' Returns the X extent of the text's extents box for the given style. TextInPoint treats this
    ''' as the text length along its baseline.
    ''' </summary>
    Private Shared Function TextLen(Style As Autodesk.AutoCAD.GraphicsInterface.TextStyle, txt As String, wd As WorldDraw) As Double
        Dim BOX = Style.ExtentsBox(txt, False, False, wd)
        Return BOX.MaxPoint.X - BOX.MinPoint.X
    End Function

    ''' <summary>
    ''' Adds a kind 0 grip for every vertex. For each segment with a positive start width it adds
    ''' text slot grips through AddGpoint, plus one kind 6 grip for each mark. MoveGripPointsAt
    ''' later reads GP.Flags as the LData index and GP.Index as the vertex or mark index.
    ''' </summary>
    Public Shared Sub GetGripPoints(line As Autodesk.AutoCAD.DatabaseServices.Polyline, grips As GripDataCollection, curViewUnitSize As Double, _
                              gripSize As Integer, curViewDir As Vector3d, bitFlags As GetGripPointsFlags)

        Dim data As LData = New LData(line.GetXDataForApplication("fenvilix"))

        Dim V As Integer = line.NumberOfVertices '顶点个数
        Dim FJ As Integer = 0


        ' The last vertex still gets its vertex grip before the Continue skips the segment part.
        For F As Integer = 0 To V - 1

            grips.Add(New LangGripA(line.GetPoint3dAt(F), 0, F, 0))

            If F > V - 2 Then Continue For

            ' This loop tests start width to decide which segments count. Segments that fail the
            ' test get no text grips and do not advance FJ.
            If line.GetStartWidthAt(F) <= 0 Then Continue For
            ' The first segment of the polyline gets no TL grip and the last gets no TR grip. The
            ' TC grip needs both, so a polyline with a single segment gets only the TB and Byan
            ' grips.
            Dim islJ As Boolean = True, isrJ As Boolean = True
            If F = 0 Then islJ = False
            If F = V - 2 Then isrJ = False
            Dim kW As Double = line.GetStartWidthAt(F)

            AddGpoint(line.GetPoint2dAt(F), line.GetPoint2dAt(F + 1), grips, F, FJ, islJ, isrJ, kW)

            Dim Marks() As String = data.ItemK(FJ)

            If Marks IsNot Nothing Then

                ' The frame and the mark parsing repeat TextInPoint's steps, so each grip lands at
                ' the along-segment distance where its label is drawn.
                Dim SP = line.GetPoint2dAt(F), EP = line.GetPoint2dAt(F + 1), W = kW / 2

                Dim th = SP.GetVectorTo(EP).Angle
                Dim Sina = Math.Sin(th)
                Dim COSA = Math.Cos(th)
                Dim IsReverse As Double = If(th >= FlipAngleMin And th < FlipAngleMax, -1, 1)

                For U As Integer = 0 To Marks.Length - 1
                    Dim DS() As String = Split(Marks(U), ",")
                    If DS.Length < 2 Then Continue For
                    Dim OD As Double = Val(DS(0))
                    Dim DX As Double = SP.X + COSA * OD * IsReverse '预定轴距点
                    Dim DY As Double = SP.Y + Sina * OD * IsReverse '预定轴距点
                    Dim OC As Double = Val(DS(1))
                    If OC < 50 Then OC = 200
                    OC = OC / 2 + 50

                    ' The grip needs only W > 50, so marks without a label field also get a grip.
                    ' It sits on the segment line at distance OC + 2·OW1 from DX.
                    If W > 50 Then

                        Dim OW1 = W - 20 '绘制最外层的半边宽
                        Dim FXT As Double = OC + 2 * OW1
                        Dim LX = FXT * COSA * IsReverse + DX, LY = FXT * Sina * IsReverse + DY
                        ' U counts every line of the entry, malformed ones included. ChangTextAt
                        ' counts the same way, so both index the same mark.
                        grips.Add(New LangGripA(New Point3d(LX, LY, 0), 6, U, FJ))
                    End If

                Next


            End If


            ' FJ counts only the segments that passed the width test above.
            FJ += 1

        Next

    End Sub

    ''' <summary>
    ''' Applies a grip drag. An end vertex can be pulled along its neighbour segment, and within 50
    ''' of that neighbour the segment collapses. A middle vertex moves between its neighbours and
    ''' merges into one of them within 50. Text grips replace slot text with TEXT found at the drop
    ''' point, and mark grips rewrite a mark label. Every data change is written back to line.XData.
    ''' </summary>
    Public Shared Sub MoveGripPointsAt(line As Autodesk.AutoCAD.DatabaseServices.Polyline, GP As LangGripA, offset As Vector3d, Xdata As ResultBuffer)
        ' DropPt is the grip's position plus the drag offset.
        Dim DropPt = GP.GripPoint + offset '转换到３D点

        Dim V As Integer = line.NumberOfVertices '顶点个数

        ' W is the width at the dragged vertex. For middle vertices it decides whether a collapse
        ' merges data.
        Dim W As Double = line.GetEndWidthAt(GP.Index)

        ' Two-vertex polylines only move the vertex and do not touch the data.
        If V < 3 Then
            line.SetPointAt(GP.Index, New Point2d(DropPt.X, DropPt.Y))
            Exit Sub
        End If


        If GP.ShapeKind = 0 Then '顶点

            ' The start vertex is compared against vertex 1 (SP), using the drop point as returned
            ' by POL.Positive. If PP.X lies beyond SP.X the drag is ignored.
            If GP.Index = 0 Then

                Dim SP As Point3d = line.GetPoint3dAt(1)
                Dim POL As New XLine2D(SP, line.GetPoint3dAt(2))
                Dim PP As Point2d = POL.Positive(New Point2d(DropPt.X, DropPt.Y))
                If PP.X > SP.X Then Exit Sub
                '开始端顶点

                Dim DATA As New LData(Xdata)


                ' When the drop comes within 50 of vertex 1, vertex 0 is removed. A zero-width
                ' first segment has no entry of its own, so only entry 0's TL and TC are cleared.
                ' Otherwise entry 0 is removed from every list.
                If SP.X - PP.X < 50 Then
                    '需要删除第一隔，第一段变成一根线
                    If W = 0 Then
                        DATA.ItemTL(0) = ""
                        DATA.ItemTC(0) = ""
                    Else
                        DATA.RemoveAt(0)
                    End If

                    line.XData = DATA.GetXData
                    line.RemoveVertexAt(0)
                    Exit Sub
                End If

                ' Marks are measured from the start of the segment, which has moved. Shifting them
                ' by the length change R2 − R1 keeps them at the same world position. Example: a
                ' 3000 segment stretched to 3500 moves a mark at 2800 to 3300, which is kept. A
                ' mark at 2950 moves to 3450, which passes 3500 − 100 and is dropped.
                Dim R1 As Double = (New XLine2D(SP, GP.GripPoint)).Length, R2 As Double = (New XLine2D(SP, DropPt)).Length

                If W <> 0 Then DATA.MoveKouAllAt(0, R2 - R1, R2)

                line.XData = DATA.GetXData

            ElseIf GP.Index = V - 1 Then

                '结束端顶点
                Dim SP As Point3d = line.GetPoint3dAt(GP.Index - 1)
                ' The end vertex is handled like the start vertex, using the segment back from the
                ' previous vertex toward the one before it.
                Dim POL As New XLine2D(SP, line.GetPoint3dAt(GP.Index - 2))
                Dim PP As Point2d = POL.Positive(New Point2d(DropPt.X, DropPt.Y))
                If PP.X > SP.X Then Exit Sub
                Dim DATA As New LData(Xdata)
                ' A collapse removes the last vertex. It clears TR and TC of the last entry when
                ' the last segment is zero-width, and otherwise removes that entry.
                If SP.X - PP.X < 50 Then
                    If line.GetEndWidthAt(GP.Index - 1) = 0 Then
                        DATA.ItemTR(DATA.LastItem) = ""
                        DATA.ItemTC(DATA.LastItem) = ""
                    Else
                        DATA.RemoveAt(DATA.LastItem)
                    End If

                    line.XData = DATA.GetXData
                    line.RemoveVertexAt(GP.Index)
                    Exit Sub
                End If


                ' The start does not move, so offsets stay the same (shift 0). Only marks that now
                ' lie within 100 of the new end R1 are dropped.
                Dim R1 As Double = (New XLine2D(SP, DropPt)).Length
                If line.GetEndWidthAt(GP.Index - 1) <> 0 Then DATA.MoveKouAllAt(DATA.FujaS.Count - 1, 0, R1)

                line.XData = DATA.GetXData

            Else

                '中间顶点
                Dim SP As Point3d = line.GetPoint3dAt(GP.Index - 1)
                ' A middle vertex is bounded by its previous and next vertices on the line between
                ' them. Dropping it before SP or past the next vertex is ignored.
                Dim EP As Point3d = line.GetPoint3dAt(GP.Index + 1)

                Dim POL As New XLine2D(SP, EP)
                Dim PP As Point2d = POL.Positive(New Point2d(DropPt.X, DropPt.Y))
                If PP.X < SP.X Then Exit Sub

                ' Within 50 of the previous vertex, the grip's wide segment absorbs the previous
                ' segment. Without width nothing changes.
                If PP.X - SP.X < 50 Then
                    Dim DATA As New LData(Xdata)
                    If W > 0 Then
                        If GP.Index = 1 Then
                            DATA.ItemTL(0) = ""
                            DATA.ItemTC(0) = ""

                            line.SetPointAt(1, line.GetPoint2dAt(0))
                            line.RemoveVertexAt(0)

                        Else
                            ' FindItem gives this segment's entry. It inherits the TL text of the
                            ' previous entry, and that previous entry is removed. The higher
                            ' vertex index is removed first, so the lower index still names the
                            ' right vertex.
                            Dim I = FindItem(line, GP.Index)
                            DATA.ItemTL(I) = DATA.ItemTL(I - 1)
                            DATA.RemoveAt(I - 1)
                            line.RemoveVertexAt(GP.Index)
                            line.RemoveVertexAt(GP.Index - 1)
                        End If
                        line.XData = DATA.GetXData
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                End If

                '开始结束检测
                Dim POL2 As New XLine2D(SP, EP)
                ' PP2 is the next vertex's position on the same line. It bounds the drag from the
                ' far side.
                Dim PP2 As Point2d = POL2.Positive(New Point2d(EP.X, EP.Y))
                If PP.X > PP2.X Then Exit Sub

                If PP2.X - PP.X < 50 Then

                    Dim DATA As New LData(Xdata)

                    If line.GetEndWidthAt(GP.Index) = 0 Then
                        If GP.Index = V - 2 Then
                            DATA.ItemTR(DATA.LastItem) = ""
                            DATA.ItemTC(DATA.LastItem) = ""

                            line.SetPointAt(GP.Index, line.GetPoint2dAt(GP.Index + 1))
                            line.RemoveVertexAt(GP.Index + 1)

                        Else
                            Dim I = FindItem(line, GP.Index)
                            DATA.ItemTR(I) = DATA.ItemTR(I + 1)
                            DATA.RemoveAt(I + 1)
                            ' Again the higher index is removed first so that GP.Index stays
                            ' valid.
                            line.RemoveVertexAt(GP.Index + 1)
                            line.RemoveVertexAt(GP.Index)
                        End If

                        line.XData = DATA.GetXData
                        Exit Sub

                    Else
                        Exit Sub

                    End If

                End If


            End If

            ' Every vertex drag that did not exit or collapse above ends here by moving the
            ' vertex.
            line.SetPointAt(GP.Index, New Point2d(DropPt.X, DropPt.Y))

        ElseIf GP.ShapeKind < 6 Then

            Dim DATA As New LData(Xdata)

            ' Kinds 1 to 4 take one TEXT entity near the drop point. Kind 5 collects every TEXT
            ' along the drag path into Byan as CRLF-joined lines. An empty search result clears
            ' the slot.
            Select Case GP.ShapeKind
                Case 1
                    DATA.ItemTL(GP.Flags) = FindText(DropPt)
                Case 2
                    DATA.ItemTR(GP.Flags) = FindText(DropPt)
                Case 3
                    DATA.ItemTC(GP.Flags) = FindText(DropPt)
                Case 4
                    DATA.ItemTB(GP.Flags) = FindText(DropPt)
                Case 5
                    DATA.ItemBS(GP.Flags) = FindText(GP.GripPoint, DropPt)
            End Select

            line.XData = DATA.GetXData
        Else

            Dim DATA As New LData(Xdata)
            ' The found text is passed through Symbol and parsed by LGjing. A zero Count removes
            ' the label. Otherwise the label is rebuilt from Count, ToSymbol(Kind) and Value.
            Dim STX As String = Symbol(FindText(DropPt))
            Dim VW As New LGjing(STX, False)
            If VW.Count = 0 Then

                STX = ""

            Else

                STX = VW.Count & ToSymbol(VW.Kind) & VW.Value

            End If

            ' GP.Flags selects the entry and GP.Index selects the mark inside it.
            DATA.ChangTextAt(GP.Flags, GP.Index, STX)

            line.XData = DATA.GetXData

        End If
    End Sub
    ''' <summary>
    ''' Returns the LData index of the first wide segment that touches vertex n, as the segment
    ''' starting or ending there. Example: end widths 400, 0, 400, 400 with n = 3. Segment 0 is not
    ''' adjacent, segment 1 is skipped, and segment 2 ends at vertex 3, so the result is 1.
    ''' </summary>
    Private Shared Function FindItem(pline As Autodesk.AutoCAD.DatabaseServices.Polyline, n As Integer) As Integer
        Dim V As Integer = pline.NumberOfVertices '顶点个数

        If V < 3 Then Return 0

        Dim FJ As Integer = 0

        For F As Integer = 0 To V - 2

            Dim kW As Double = pline.GetEndWidthAt(F)
            If kW = 0 Then Continue For
            If F = n OrElse n - 1 = F Then Return FJ

            FJ += 1

        Next
        ' If no wide segment touches n, the count of all wide segments is returned.
        Return FJ
    End Function

    ''' <summary>
    ''' Grip positions come from the same frame as TextInPoint. TL sits 150 out and 100 in from SP,
    ''' and TR sits 150 out and 100 back from EP. TC is at the midpoint 300 out, TB at the midpoint
    ''' 650 out, and Byan 50 out on the opposite side. They are kinds 1 to 5 in that order.
    ''' </summary>
    Private Shared Sub AddGpoint(SP As Point2d, EP As Point2d, grips As GripDataCollection, inx As Integer, lk As Integer, isL As Boolean, isR As Boolean, W As Double)

        W = W / 2

        Dim ANG = SP.GetVectorTo(EP).Angle
        Dim Sina = Math.Sin(ANG)
        Dim COSA = Math.Cos(ANG)
        Dim IsReverse As Double = If(ANG >= FlipAngleMin And ANG < FlipAngleMax, -1, 1)

        Dim MidX As Double = (SP.X + EP.X) / 2, MidY As Double = (SP.Y + EP.Y) / 2
        Dim X As Double, Y As Double

        If isL Then
            X = SP.X - Sina * (W + 150) * IsReverse
            Y = SP.Y + COSA * (W + 150) * IsReverse
            X = X + COSA * 100 * IsReverse
            Y = Y + Sina * 100 * IsReverse
            grips.Add(New LangGripA(New Point3d(X, Y, 0), 1, inx, lk))
        End If

        Dim MX As Double, MY As Double

        If isR Then
            MX = EP.X - Sina * (W + 150) * IsReverse
            MY = EP.Y + COSA * (W + 150) * IsReverse
            MX = MX - COSA * 100 * IsReverse
            MY = MY - Sina * 100 * IsReverse
            grips.Add(New LangGripA(New Point3d(MX, MY, 0), 2, inx, lk))
        End If


        Dim CX As Double, CY As Double

        ' The TC grip needs both neighbours present. The TB and Byan grips are added for every
        ' wide segment.
        If isL And isR Then
            CX = MidX - Sina * (W + 300) * IsReverse
            CY = MidY + COSA * (W + 300) * IsReverse
            grips.Add(New LangGripA(New Point3d(CX, CY, 0), 3, inx, lk))

        End If


        Dim BotX As Double, BotY As Double

        BotX = MidX - Sina * (W + 650) * IsReverse
        BotY = MidY + COSA * (W + 650) * IsReverse

        grips.Add(New LangGripA(New Point3d(BotX, BotY, 0), 4, inx, lk))

        Dim ByanX As Double, ByanY As Double

        ByanX = MidX + Sina * (W + 50) * IsReverse
        ByanY = MidY - COSA * (W + 50) * IsReverse

        grips.Add(New LangGripA(New Point3d(ByanX, ByanY, 0), 5, inx, lk))


    End Sub

    ''' <summary>
    ''' Searches a 200 by 200 square around pt for TEXT entities and returns the string of the first
    ''' one selected, or "" when nothing is found.
    ''' </summary>
    Public Shared Function FindText(pt As Point3d) As String

        Dim OD As New Autodesk.AutoCAD.Geometry.Point3dCollection
        OD.Add(New Point3d(pt.X - 100, pt.Y - 100, 0))
        OD.Add(New Point3d(pt.X - 100, pt.Y + 100, 0))
        OD.Add(New Point3d(pt.X + 100, pt.Y + 100, 0))
        OD.Add(New Point3d(pt.X + 100, pt.Y - 100, 0))
        ' Sele returns Nothing for an empty or failed selection, so SS(0) is only reached when
        ' there is at least one object.
        Dim SS As SelectionSet = Sele(OD)

        If SS Is Nothing Then Return ""

        Using tr = 数据库.TransactionManager.StartTransaction()
            If Not IsDBNull(SS(0)) Then

                ' The filter in Sele admits only TEXT entities, so the cast to DBText matches. The
                ' transaction is only read from and is disposed without a commit.
                Dim Txt = CType(tr.GetObject(SS(0).ObjectId, OpenMode.ForRead), DBText)
                Return Txt.TextString

            End If
        End Using

        Return ""
    End Function

    ''' <summary>
    ''' Collects all TEXT entities inside a band 140 wide (±70) around the line from SP to EP and
    ''' returns their strings joined with CRLF.
    ''' </summary>
    Public Shared Function FindText(SP As Point3d, EP As Point3d) As String


        '获取一个 绝定方向的 矩形选择窗口
        Dim POL As New XLine2D(SP, EP)
        '矩形四个点坐标

        Dim POL2 As XLine2D = POL.Positive
        ' The corners are laid out in an axis-aligned frame from POL2's coordinates. They are then
        ' turned by POL's angle about its start point, so the band follows the drag direction.
        Dim C1 As Point2d = New Point2d(POL2.X1, POL2.Y1 - 70)
        Dim C2 As Point2d = New Point2d(POL2.X1, POL2.Y1 + 70)
        Dim C3 As Point2d = New Point2d(POL2.X2, POL2.Y1 + 70)
        Dim C4 As Point2d = New Point2d(POL2.X2, POL2.Y1 - 70)
        '进行坐标反向旋转

        Dim ANG As Double = POL.Angle
        Dim COSA As Double = Math.Cos(ANG), Sina As Double = Math.Sin(ANG)
        C1 = Geometry.Rotation(C1, POL.StartPoint, Sina, COSA)
        C2 = Geometry.Rotation(C2, POL.StartPoint, Sina, COSA)
        C3 = Geometry.Rotation(C3, POL.StartPoint, Sina, COSA)
        C4 = Geometry.Rotation(C4, POL.StartPoint, Sina, COSA)
        Dim Op As New Point3dCollection
        Op.Add(New Point3d(C1.X, C1.Y, 0))
        Op.Add(New Point3d(C2.X, C2.Y, 0))
        Op.Add(New Point3d(C3.X, C3.Y, 0))
        Op.Add(New Point3d(C4.X, C4.Y, 0))
        '执行选择文字对象

        Dim SS As SelectionSet = Sele(Op)
        If SS Is Nothing Then Return ""

        '如果有 最后处理

        Dim STS As String = ""

        Using tr = 数据库.TransactionManager.StartTransaction()

            ' The strings are joined in selection order, with CRLF only between them.
            For Each Obj As SelectedObject In SS
                If Not IsDBNull(Obj) Then

                    Dim Txt = CType(tr.GetObject(Obj.ObjectId, OpenMode.ForRead), DBText)
                    STS = STS & If(STS = "", "", vbCrLf) & Txt.TextString

                End If
            Next


        End Using
        Return STS


    End Function

    ''' <summary>
    ''' Runs a crossing-polygon selection in the current editor, limited to entities whose DXF type
    ''' (group code 0) is TEXT. It returns Nothing unless the prompt succeeds with at least one
    ''' object.
    ''' </summary>
    Public Shared Function Sele(PS As Point3dCollection) As SelectionSet

        Dim DD(0) As TypedValue
        DD(0) = New TypedValue(0, "TEXT")
        '创建一个过滤器
        Dim filter As New SelectionFilter(DD)
        Dim Res = 文档.Editor.SelectCrossingPolygon(PS, filter)

        If Res.Status = PromptStatus.OK Then
            Dim SS As SelectionSet = Res.Value
            If SS.Count = 0 Then Return Nothing
            Return SS
        End If
        Return Nothing

    End Function

    '预定轴距-文字高-文字字符串
    Public Structure LData
        ''' <summary>
        ''' Holds one segment's worth of data per list index. The lists are parallel and indexed by
        ''' wide-segment order. JiZong and the origin point apply to the whole polyline. LData is a
        ''' structure, but copies share these List objects, so edits through a copy are visible in
        ''' the original.
        ''' </summary>
        Public OriginX, OriginY, OriginZ As Double
        Public JiZong As String
        Public TopLeftTexts As List(Of String)
        Public TopRightTexts As List(Of String)
        Public CenterTexts As List(Of String)
        Public BottomTexts As List(Of String)
        Public Byan As List(Of String)
        ''' <summary>
        ''' Each FujaS entry holds CRLF-separated marks of the form "offset,size[,label]". Byan
        ''' entries are CRLF-separated lines of text.
        ''' </summary>
        Public FujaS As List(Of String)

        ''' <summary>
        ''' 删除指定元素，0表示第一个元素
        ''' </summary>
        ''' <param name="i"></param>
        ''' <remarks></remarks>
        Public Sub RemoveAt(i As Integer)
            ' Removes index i from each list that is long enough. The lists stay aligned if they
            ' had equal lengths.
            If i < 0 Then Exit Sub
            If i < TopLeftTexts.Count Then TopLeftTexts.RemoveAt(i)
            If i < TopRightTexts.Count Then TopRightTexts.RemoveAt(i)
            If i < CenterTexts.Count Then CenterTexts.RemoveAt(i)
            If i < BottomTexts.Count Then BottomTexts.RemoveAt(i)
            If i < Byan.Count Then Byan.RemoveAt(i)
            If i < FujaS.Count Then FujaS.RemoveAt(i)
        End Sub

        ''' <summary>
        ''' Shifts every mark of entry i by mL along the segment. Marks whose new offset falls below
        ''' 100 or above Ln − 100 are dropped, as are lines with fewer than two fields. If none
        ''' remain the entry becomes "".
        ''' </summary>
        Public Sub MoveKouAllAt(i As Integer, mL As Double, Ln As Double)
            If i < 0 Then Exit Sub
            If i >= FujaS.Count Then Exit Sub
            If ItemKS(i) = "" Then Exit Sub

            Dim STXT As String = ""
            Dim Marks() As String = ItemK(i)
            If Marks Is Nothing Then Exit Sub
            For Each Mark As String In Marks

                Dim DS() As String = Split(Mark, ",")
                If DS.Length < 2 Then Continue For

                ' Example: offset 400 with mL = −350 gives 50, which is below 100, so that mark is
                ' removed.
                Dim DX = Val(DS(0)) + mL
                If DX < 100 Then Continue For
                If DX > Ln - 100 Then Continue For
                DS(0) = DX
                Mark = Join(DS, ",")

                STXT = STXT & If(STXT = "", "", vbCrLf) & Mark

            Next

            ItemKS(i) = STXT
        End Sub

        ''' <summary>
        ''' Rebuilds entry i. The mark at position f gets label DT, or loses its label when DT is
        ''' "". j counts every line, matching the U index used for the grips in GetGripPoints.
        ''' Malformed lines are dropped from the result.
        ''' </summary>
        Public Sub ChangTextAt(i As Integer, f As Integer, DT As String)
            If i < 0 Then Exit Sub
            If i >= FujaS.Count Then Exit Sub
            If ItemKS(i) = "" Then Exit Sub

            Dim STXT As String = ""
            Dim Marks() As String = ItemK(i)
            If Marks Is Nothing Then Exit Sub
            For j As Integer = 0 To Marks.Length - 1

                Dim Mark = Marks(j)
                Dim DS() As String = Split(Mark, ",")
                If DS.Length < 2 Then Continue For

                If f = j Then

                    If DT = "" Then
                        DS = New String() {DS(0), DS(1)}
                    Else
                        DS = New String() {DS(0), DS(1), DT}
                    End If

                End If
                Mark = Join(DS, ",")

                STXT = STXT & If(STXT = "", "", vbCrLf) & Mark

            Next
            ItemKS(i) = STXT
        End Sub

        ''' <summary>
        ''' Reads buffer items 2 to 9 in the order GetXData writes them. It fails when xdata is
        ''' Nothing or has fewer items.
        ''' </summary>
        Public Sub New(xdata As Autodesk.AutoCAD.DatabaseServices.ResultBuffer)
            Byan = New List(Of String)
            TopLeftTexts = New List(Of String)
            TopRightTexts = New List(Of String)
            CenterTexts = New List(Of String)
            BottomTexts = New List(Of String)
            FujaS = New List(Of String)

            JiZong = xdata(2).Value '集中标注

            Dim gg As Object = xdata(3).Value
            ' A missing point value gives an origin of (0, 0, 0).
            Dim dd As Point3d = If(gg Is Nothing, New Point3d(), CType(gg, Point3d))
            OriginX = dd.X
            OriginY = dd.Y
            OriginZ = dd.Z

            '获取字符串
            Dim sg As String = xdata(4).Value
            Dim sy As String = xdata(5).Value
            Dim fj As String = xdata(6).Value
            Dim by As String = xdata(7).Value

            ' VB Split of an empty string yields one empty element, so each list holds at least
            ' one entry after loading.
            TopLeftTexts.AddRange(Split(sg, vbCrLf))
            TopRightTexts.AddRange(Split(sy, vbCrLf))
            CenterTexts.AddRange(Split(fj, vbCrLf))
            BottomTexts.AddRange(Split(by, vbCrLf))

            ' Byan and FujaS were joined with tab because their entries themselves contain CRLF.
            Dim bL = CStr(xdata(8).Value) '布置
            Byan.AddRange(Split(bL, vbTab))

            '附加文字
            Dim FS = CStr(xdata(9).Value)
            FujaS.AddRange(Split(FS, vbTab))
        End Sub

        ''' <summary>
        ''' 空构造函数
        ''' </summary>
        ''' <param name="n">个数</param>
        ''' <remarks></remarks>
        Public Sub New(n As Integer)
            ' Creates n empty entries in every list, so the indexed setters accept indexes 0 to n
            ' − 1.
            JiZong = ""
            Byan = New List(Of String)
            TopLeftTexts = New List(Of String)
            TopRightTexts = New List(Of String)
            CenterTexts = New List(Of String)
            BottomTexts = New List(Of String)
            FujaS = New List(Of String)
            OriginX = 0
            OriginY = 0
            OriginZ = 0

            For i As Integer = 0 To n - 1
                TopLeftTexts.Add("")
                TopRightTexts.Add("")
                CenterTexts.Add("")
                BottomTexts.Add("")
                Byan.Add("")
                FujaS.Add("")
            Next

        End Sub

        ''' <summary>
        ''' The output layout is the one the xdata constructor reads. Changing the order or the
        ''' separators here also requires changing that constructor.
        ''' </summary>
        Public Function GetXData() As Autodesk.AutoCAD.DatabaseServices.ResultBuffer

            Dim Re As New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Re.Add(New TypedValue(1001, "fenvilix"))
            Re.Add(New TypedValue(1070, 14))
            Re.Add(New TypedValue(1000, JiZong))
            Re.Add(New TypedValue(1010, New Point3d(OriginX, OriginY, OriginZ)))

            Dim SG = Join(TopLeftTexts.ToArray, vbCrLf)
            Dim SY = Join(TopRightTexts.ToArray, vbCrLf)
            Dim FJ = Join(CenterTexts.ToArray, vbCrLf)
            Dim BC = Join(BottomTexts.ToArray, vbCrLf)
            Re.Add(New TypedValue(1000, SG))
            Re.Add(New TypedValue(1000, SY))
            Re.Add(New TypedValue(1000, FJ))
            Re.Add(New TypedValue(1000, BC))

            Dim BL = Join(Byan.ToArray, vbTab)
            Re.Add(New TypedValue(1000, BL))

            Dim FS = Join(FujaS.ToArray, vbTab)
            Re.Add(New TypedValue(1000, FS))

            Return Re
        End Function

        ''' <summary>
        ''' The last index is taken from TopLeftTexts alone, so it assumes the lists have equal
        ''' lengths.
        ''' </summary>
        Public ReadOnly Property LastItem As Integer
            Get
                Return TopLeftTexts.Count - 1
            End Get
        End Property

        '布置
        Default Public Property ItemB(i As Integer) As String()
            Get
                ' Out-of-range and empty entries both give Nothing. The setter ignores indexes out
                ' of range and stores "" for Nothing.
                If i < 0 OrElse i >= Byan.Count Then Return Nothing
                Dim STS = Byan.Item(i)
                If STS = "" Then Return Nothing
                Return Split(STS, vbCrLf)
            End Get
            Set(value As String())
                If i < 0 Then Exit Property
                If i >= Byan.Count Then Exit Property
                If value Is Nothing Then Byan.Item(i) = "" Else Byan.Item(i) = Join(value, vbCrLf)
            End Set
        End Property

        '布置 字符串
        Public Property ItemBS(i As Integer) As String
            Get
                ' This returns the raw CRLF-joined entry. The setter accepts a multi-line string
                ' directly.
                If i < 0 OrElse i >= Byan.Count Then Return ""
                Dim STS = Byan.Item(i)
                If STS = "" Then Return ""
                Return STS
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= Byan.Count Then Exit Property
                Byan.Item(i) = value
            End Set
        End Property


        '顶部左侧
        Public Property ItemTL(i As Integer) As String
            Get
                ' The four slot properties return "" out of range and ignore writes out of range.
                ' Callers such as MoveGripPointsAt rely on this rather than checking bounds.
                If i < 0 OrElse i >= TopLeftTexts.Count Then Return ""
                Return TopLeftTexts.Item(i)
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= TopLeftTexts.Count Then Exit Property
                TopLeftTexts.Item(i) = value
            End Set
        End Property
        '顶部右侧
        Public Property ItemTR(i As Integer) As String
            Get
                If i < 0 OrElse i >= TopRightTexts.Count Then Return ""
                Return TopRightTexts.Item(i)
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= TopRightTexts.Count Then Exit Property
                TopRightTexts.Item(i) = value
            End Set
        End Property
        '顶部中间
        Public Property ItemTC(i As Integer) As String
            Get
                If i < 0 OrElse i >= CenterTexts.Count Then Return ""
                Return CenterTexts.Item(i)
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= CenterTexts.Count Then Exit Property
                CenterTexts.Item(i) = value
            End Set
        End Property
        '顶部对齐
        Public Property ItemTB(i As Integer) As String
            Get
                If i < 0 OrElse i >= BottomTexts.Count Then Return ""
                Return BottomTexts.Item(i)
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= BottomTexts.Count Then Exit Property
                BottomTexts.Item(i) = value
            End Set
        End Property

        '预定轴距 字符串
        Public Property ItemK(i As Integer) As String()
            Get
                ' This mirrors ItemB for FujaS: each CRLF line is one mark, and an empty entry
                ' gives Nothing.
                If i < 0 OrElse i >= FujaS.Count Then Return Nothing
                Dim STS = FujaS.Item(i)
                If STS = "" Then Return Nothing
                Return Split(STS, vbCrLf)
            End Get
            Set(value As String())
                If i < 0 Then Exit Property
                If i >= FujaS.Count Then Exit Property
                If value Is Nothing Then FujaS.Item(i) = "" Else FujaS.Item(i) = Join(value, vbCrLf)
            End Set
        End Property

        '预定轴距 字符串
        Public Property ItemKS(i As Integer) As String
            Get
                If i < 0 OrElse i >= FujaS.Count Then Return ""
                Dim STS = FujaS.Item(i)
                If STS = "" Then Return ""
                Return STS
            End Get
            Set(value As String)
                If i < 0 Then Exit Property
                If i >= FujaS.Count Then Exit Property
                FujaS.Item(i) = value
            End Set
        End Property

        ''' <summary>
        ''' Produces tagged lines: Len (lengths), CC (offsets between parallel segments), IN
        ''' (whether the first segment is zero-width), JZ, the four slot lists, BC (Byan), and YB
        ''' (FujaS). Inside a tag, entries are joined with ":!" and inner line breaks become ":?".
        ''' </summary>
        Public Function GetData(L As Autodesk.AutoCAD.DatabaseServices.Polyline) As String
            '<Len10:20,30,40,120/Len>
            '<CC10:20,30,40,120/CC>
            '<IN000/IN>
            '<JZl08#KL6/JZ>

            Dim BS As String = ""
            Dim V As Integer = L.NumberOfVertices '顶点个数
            If V < 3 Then Return ""

            ' SF is True when the polyline starts with a zero-width segment.
            Dim SF As Boolean = L.GetEndWidthAt(0) = 0

            Dim Lens As New List(Of String) '长度
            Dim CC As New List(Of String) '偏心值
            Dim CZ As XLine2D = Nothing '主轴

            ' Example: vertices (0,0), (500,0), (3500,0), (4000,0) with widths 0, 400, 0. Segment
            ' 1 adds the lead 500, its own 3000, and at F = V − 3 the tail 500, which gives Len
            ' "500,3000,500".
            For F As Integer = 0 To V - 2

                Dim kW As Double = L.GetEndWidthAt(F)
                If kW = 0 Then Continue For

                Dim V1 As Point2d = L.GetPoint2dAt(F)
                Dim V2 As Point2d = L.GetPoint2dAt(F + 1)
                Dim PL As New XLine2D(V1, V2)
                PL.Width = kW

                ' When the first wide segment is segment 1, the length of the zero-width lead is
                ' measured to vertex 0's closest point on this segment's line.
                If F = 1 Then

                    Dim V0 As Point2d = L.GetPoint2dAt(F - 1) '绘制第一段之前的距离   
                    V0 = PL.GetClosestPointTo(V0)
                    Dim QL As New XLine2D(V1, V0)
                    Dim L0 As Long = Math.Round(QL.Length)

                    Lens.Add(L0)

                End If

                ' Between two wide segments, the gap from the previous one's end to this start is
                ' recorded. CU records the Y difference when the two segments are parallel, and
                ' differences within 10 count as 0.
                If CZ IsNot Nothing Then

                    Dim CU As Integer = 0

                    Dim QCk As New XLine2D(V1, CZ.EndPoint)
                    Dim LA As Long = Math.Round(QCk.Length)

                    Lens.Add(LA)

                    If PL.IsParallelTo(CZ, 1) Then

                        Dim V0 As Point2d = CZ.EndPoint
                        V0 = PL.Positive(V0)
                        CU = V1.Y - V0.Y
                        If Math.Abs(CU) <= 10 Then CU = 0

                    End If

                    CC.Add(CU)

                End If

                Dim L1 As Long = Math.Round(PL.Length)

                Lens.Add(L1)

                ' At the second-to-last segment, the tail length to the last vertex is added, and
                ' the loop stops there.
                If F = V - 3 Then

                    Dim VLast As Point2d = L.GetPoint2dAt(F + 2)
                    VLast = PL.GetClosestPointTo(VLast)
                    Dim QL As New XLine2D(V2, VLast)
                    Dim L0 As Long = Math.Round(QL.Length)

                    Lens.Add(L0)

                    Exit For

                End If

                CZ = PL
            Next

            Dim LEs As String

            LEs = Join(Lens.ToArray, ",")
            BS &= String.Format("<Len{0}/Len>", LEs) & vbCrLf

            Dim CCs As String = Join(CC.ToArray, ",")
            BS &= String.Format("<CC{0}/CC>", CCs) & vbCrLf

            ' IN is "1" when the first segment is zero-width.
            LEs = If(SF, "1", "0")
            BS &= String.Format("<IN{0}/IN>", LEs) & vbCrLf
            BS &= String.Format("<JZ{0}/JZ>", JiZong.Replace(vbCrLf, ":!")) & vbCrLf


            Dim SymL As String = Symbol(Join(TopLeftTexts.ToArray, ":!"))
            Dim SymR As String = Symbol(Join(TopRightTexts.ToArray, ":!"))
            Dim SymC As String = Symbol(Join(CenterTexts.ToArray, ":!"))
            Dim SymB As String = Symbol(Join(BottomTexts.ToArray, ":!"))
            BS &= String.Format("<TL{0}/TL>", SymL) & vbCrLf
            BS &= String.Format("<TR{0}/TR>", SymR) & vbCrLf
            BS &= String.Format("<TC{0}/TC>", SymC) & vbCrLf
            BS &= String.Format("<TB{0}/TB>", SymB) & vbCrLf


            ' This works on a copy of the Byan array, so replacing the line breaks does not change
            ' the stored entries.
            Dim DMs() As String = Byan.ToArray

            For i As Integer = 0 To DMs.Length - 1
                DMs(i) = Symbol(DMs(i)).Replace(vbCrLf, ":?")
            Next

            Dim SymD = Join(DMs, ":!")

            BS &= String.Format("<BC{0}/BC>", SymD) & vbCrLf
            BS &= String.Format("<YB{0}/YB>", Symbol(Join(FujaS.ToArray, ":!").Replace(vbCrLf, ":?")))

            Return BS

        End Function

        '获取图名
        Public Function GetName()

            ' Returns the first match: optional digits followed by '#', then word characters
            ' containing an L. Example: "8#KL6 300x600" gives "8#KL6". Without a match it returns
            ' "".
            If System.Text.RegularExpressions.Regex.IsMatch(Me.JiZong, "(\d+#)?(\d|\w)*L(\d|\w)*") Then

                Dim mam = System.Text.RegularExpressions.Regex.Match(JiZong, "(\d+#)?(\d|\w)*L(\d|\w)*")
                Return mam.Value

            End If
            Return ""

        End Function

        ''' <summary>
        ''' Builds a sort key from (category &lt;&lt; 24) + number. The category is the first of KL
        ''' (0), LL (1), CTL (5), JCL (4), JZL or JL (3) found in JiZong, and 2 otherwise.
        ''' </summary>
        Public Function SortData() As Integer

            Dim BL As Integer = 2

            If System.Text.RegularExpressions.Regex.IsMatch(JiZong, "KL") Then
                BL = 0
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(JiZong, "LL") Then
                BL = 1
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(JiZong, "CTL") Then
                BL = 5
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(JiZong, "JCL") Then
                BL = 4
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(JiZong, "JZL") OrElse _
                System.Text.RegularExpressions.Regex.IsMatch(JiZong, "JL") Then
                BL = 3
            End If

            ' MM starts at 2, and the digits right after the first L are appended to it. Example:
            ' "KL6" gives 26 and a key of 26. "LL12" stops at the second L, so MM is 2 and the key
            ' is 16777218. Because of the leading 2, shorter numbers sort first.
            Dim MM As Integer = 2
            Dim yy As Boolean = False

            Dim I As Integer = 0
            While I < JiZong.Length
                Dim ss As Char = JiZong.Chars(I)
                I += 1

                If Not yy AndAlso ss = "L"c Then
                    yy = True
                ElseIf yy Then
                    If ss < "0"c OrElse ss > "9"c Then Exit While
                    MM = MM * 10 + Val(ss)
                End If
            End While

            Return (BL << 24) + MM

        End Function

        ''' <summary>
        ''' Writes a heading line with GetName, or UnknownL, then one block. The block starts with
        ''' JiZong and has one line per Len value, computed as in GetData. Those lines alternate
        ''' between gaps and wide segments.
        ''' </summary>
        Public Sub GetData2(L As Autodesk.AutoCAD.DatabaseServices.Polyline, ByRef F As IO.StreamWriter)

            '<Len10:20,30,40,120/Len>
            '<CC10:20,30,40,120/CC>
            '<IN000/IN>
            '<JZl08#KL6/JZ>

            Dim V As Integer = L.NumberOfVertices '顶点个数
            If V < 3 Then Exit Sub

            Dim TM = CStr(GetName())
            F.WriteLine("----------------------------------------------------------------" & If(TM = "", "UnknownL", TM))
            ' TL texts of later segments are appended to this first line, comma-separated.
            Dim BS As String = If(TM = "", "UnknownL ", "") & JiZong.Replace(vbCrLf, " ")

            ' When SF is True, the first Len value is a gap. SF toggles after each value, so gaps
            ' and segments alternate.
            Dim SF As Boolean = L.GetEndWidthAt(0) = 0
            Dim Lens As New List(Of String) '长度

            Dim CC As New List(Of Integer) '偏心值
            Dim CZ As XLine2D = Nothing '主轴

            For Seg As Integer = 0 To V - 2

                Dim kW As Double = L.GetEndWidthAt(Seg)
                If kW = 0 Then Continue For

                Dim V1 As Point2d = L.GetPoint2dAt(Seg)
                Dim V2 As Point2d = L.GetPoint2dAt(Seg + 1)
                Dim PL As New XLine2D(V1, V2)
                PL.Width = kW

                If Seg = 1 Then

                    Dim V0 As Point2d = L.GetPoint2dAt(Seg - 1) '绘制第一段之前的距离   
                    V0 = PL.GetClosestPointTo(V0)
                    Dim QL As New XLine2D(V1, V0)
                    Dim L0 As Long = Math.Round(QL.Length)

                    Lens.Add(L0)

                End If

                If CZ IsNot Nothing Then

                    Dim CU As Integer = 0

                    Dim QCk As New XLine2D(V1, CZ.EndPoint)
                    Dim LA As Long = Math.Round(QCk.Length)

                    Lens.Add(LA)

                    If PL.IsParallelTo(CZ, 1) Then

                        Dim V0 As Point2d = CZ.EndPoint
                        V0 = PL.Positive(V0)
                        CU = V1.Y - V0.Y
                        If Math.Abs(CU) <= 10 Then CU = 0

                    End If

                    CC.Add(CU)

                End If

                Dim L1 As Long = Math.Round(PL.Length)

                Lens.Add(L1)

                If Seg = V - 3 Then

                    Dim VLast As Point2d = L.GetPoint2dAt(Seg + 2)
                    VLast = PL.GetClosestPointTo(VLast)
                    Dim QL As New XLine2D(V2, VLast)
                    Dim L0 As Long = Math.Round(QL.Length)

                    Lens.Add(L0)

                    Exit For

                End If

                CZ = PL
            Next

            Dim J As Integer = 0, N As Integer = 0, B As Integer = 0

            Dim AS1 As String = ""
            Dim ASY As String = ""
            Dim CT As String = ""

            For I As Integer = 0 To Lens.Count - 1

                ' The first value gets the suffix "A" when the polyline starts with a wide
                ' segment.
                AS1 = "[" & Lens(I).ToString & If(I = 0 AndAlso SF = False, "A", "") & "]"

                ' A gap line gets the TR text (ASY) of the segment before it. A segment line uses
                ' entry N.
                If SF Then

                    AS1 &= ASY

                    J += 1


                Else

                    CT = Symbol(TopLeftTexts(N))
                    ASY = Symbol(TopRightTexts(N))

                    If I > 0 And CT <> "" Then BS &= "," & CT

                    Dim FL As String = Symbol(CenterTexts(N))
                    Dim DM As String = Symbol(Byan(N)).Replace(vbCrLf, " ")


                    ' Non-empty fields are added in this order: "t:" plus the centre text, the
                    ' Byan lines joined with spaces, the bottom text, and "m" plus the CC offset
                    ' of this segment relative to the previous one.
                    If FL <> "" Then AS1 &= "t:" & FL & " "

                    If DM <> "" Then AS1 = AS1 & DM & " "
                    If BottomTexts(N) <> "" Then AS1 = AS1 & BottomTexts(N) & " "
                    If N > 0 AndAlso (N - 1) < CC.Count Then B = CC(N - 1)
                    If B <> 0 Then AS1 &= "m" & B & " "

                    ' Example: a mark whose fields are 1200, 300 and X appends "yX 300 1200 ".
                    ' Marks with size 0 or below are skipped, and an offset of 0 is left out.
                    Dim KIU As String = Symbol(FujaS(N))
                    Dim DS() As String = Split(KIU, vbCrLf)

                    For Q As Integer = 0 To DS.Length - 1

                        Dim KS() As String = Split(DS(Q), ",")
                        If KS.Length < 2 Then Continue For

                        Dim DX As Integer = Val(KS(1))
                        If DX <= 0 Then Continue For
                        Dim O As Integer = Val(KS(0))

                        Dim OC As String = If(KS.Length > 2, KS(2) & " ", "") '预定轴距
                        AS1 &= "y" & OC & DX & If(O > 0, " " & O, "") & " "

                    Next

                    ' N advances only on segment lines, so it tracks the LData index.
                    N += 1

                End If
                SF = Not SF
                BS &= vbCrLf & AS1

            Next

            F.WriteLine(BS)

        End Sub
    End Structure

End Class
