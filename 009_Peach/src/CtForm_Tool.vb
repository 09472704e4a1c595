' Defines two commands that draw evenly spaced bar lines inside a region and add a text label
' summarising them. CtFormToolA builds a rectangle from two or three picked points; CtFormToolB
' builds a polygon from selected lines. Both commands lay the lines out in a local frame that
' aligns the first edge with the X axis, then move them relative to the first point and rotate
' them back. They store the lines in an anonymous block inserted at that point. Both build the
' label text from bar counts, OddsBet kind and value, lengths cut down to multiples of 10, and
' spacing, then pass it to AddMText. The shared Settings object supplies every parameter, and each
' run sets Grid.SelectedObject back to it.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms

Imports System.Math
Public Class CtForm_Tool
    ''' <summary>
    ''' Settings is read at the start of each command (Hook, bar settings) and again inside the
    ''' layout (CoverThickness, isDraw, ShrinkOption, Number), so a change made between picks in
    ''' CtFormToolA applies to the next region. Grid must be assigned before either command runs,
    ''' because both commands dereference it.
    ''' </summary>
    Public Shared Settings As New 计算设置
    Public Shared Grid As PropertyGrid

    ''' <summary>
    ''' All offsets are written for a text height of 400 and scaled by WSF = tH / 400. The text
    ''' block is treated as 4500 units wide and 600 per line (R lines). It is positioned around the
    ''' centre of the box whose top-left corner is (tX, tY). Example with tH = 200, R = 3: WSF =
    ''' 0.5, WSF2 = 2250, HH = 900, so minX = tX + W/2 - 925 and maxY = tY - H/2 + 400.
    ''' </summary>
    Private Shared Sub AddMText(ByVal txt As String, ByVal tX As Double, ByVal tY As Double, ByVal W As Double, ByVal H As Double, ByVal tH As Double, ByVal R As Integer)
        Dim WSF As Double
        Dim WSF2 As Double
        Dim HH As Double
        Dim minX As Double
        Dim maxY As Double
        Dim rb As ResultBuffer
        Dim mt As MText

        ' In CtFormToolB this transaction is started while tran1 is still open, so it runs nested
        ' inside it and commits first.
        Using tran As Transaction = 数据库.TransactionManager.StartTransaction
            Dim bt As BlockTable = tran.GetObject(数据库.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = tran.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            WSF = tH / 400
            WSF2 = 4500 * WSF
            HH = (R * 600) * WSF
            minX = tX + W / 2 - (WSF2) / 2 + 400 * WSF
            maxY = tY - H / 2 + (HH) / 2 - 100 * WSF
            mt = New MText
            mt.Location = New Point3d(minX, maxY, 0)
            mt.TextHeight = tH
            mt.Contents = txt
            mt.SetDatabaseDefaults()
            rb = New ResultBuffer
            ' XData with application name fenvilix and integer 13. CtFormToolB ignores any
            ' selected line carrying XData for this application name.
            rb.Add(New TypedValue(1001, "fenvilix"))
            rb.Add(New TypedValue(1070, 13))
            mt.XData = rb
            btr.AppendEntity(mt)
            tran.AddNewlyCreatedDBObject(mt, True)
            tran.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Calls TG repeatedly, so the user can label one region after another. TG returns False only
    ''' when the first or second pick is cancelled. Regions that are too small return True, so the
    ''' user is simply prompted again.
    ''' </summary>
    <CommandMethod("CtFormToolA")>
    Public Shared Sub JuxingCt()
        Dim JJB As String = Settings.Hook

        Dim XSpacing As New OddsBet(Settings.XDirectionBar, False)
        Dim YSpacing As New OddsBet(Settings.YDirectionBar, False)
        ' A band width other than 0 does two things: it adds a "BW" item to the label, and it
        ' turns off the alternating shrink for that direction. Val yields 0 when the evaluated
        ' text does not start with a number.
        Dim XBandWidth As Integer = Val(NumEval.Eval(JJB, "d", XSpacing.Value1))
        Dim YBandWidth As Integer = Val(NumEval.Eval(JJB, "d", YSpacing.Value1))
        ' Truncates toward zero to a multiple of 10. For example, 2487.6 becomes 248.76, then 248,
        ' giving 2480. A negative value such as -15 gives -10.
        Dim Quantizer As Func(Of Double, Long) = Function(V As Double)
                                                     Return Truncate(V / 10) * 10
                                                 End Function

        Dim TG As Func(Of Boolean) = Function()
                                         Dim PSI As Double
                                         Dim DH As Double
                                         Dim btrNEW As BlockTableRecord
                                         Dim TextH As Double
                                         Dim BHao As String
                                         ' A Nothing from either of the first two picks ends the
                                         ' command loop. A Nothing from the third pick selects the
                                         ' two-point, axis-aligned case.
                                         Dim P1 As Object = COM_GetPoint("拾取承台边点")
                                         If P1 Is Nothing Then Return False
                                         Dim P2 As Object = COM_GetPoint(P1, "拾取承台下一边点")
                                         If P2 Is Nothing Then Return False
                                         Dim P3 As Object = COM_GetPoint(P2, "拾取承台下一边点")
                                         Dim XH As Integer
                                         Dim WBS As Integer
                                         Dim TextW, TextX, MinX, MaxX As Double
                                         Dim HL As List(Of X_LineD)
                                         Dim TextY, MinY, MaxY As Double
                                         Dim VL As List(Of X_LineD)
                                         Dim LV, LW As X_LineD
                                         Dim Shrink, Alt As Boolean
                                         Dim Span As Double
                                         Dim LX, LY As X_LineD
                                         Dim L1, L2, L3, L4 As Long
                                         Dim BX As New X_LineD(P1, P2)
                                         ' A first edge shorter than 200 is ignored without
                                         ' drawing anything, and the loop re-prompts.
                                         If BX.Length < 200 Then Return True
                                         Dim PV As Object()
                                         Dim DV As Double()
                                         ' With two points, P1 and P2 are opposite corners of an
                                         ' axis-aligned rectangle. PSI keeps its default of 0, so
                                         ' no rotation is applied later. TextH is reused here as
                                         ' the label box height.
                                         If P3 Is Nothing Then
                                             MinX = Min(P1(0), P2(0))
                                             MinY = Min(P1(1), P2(1))
                                             MaxX = Max(P1(0), P2(0))
                                             MaxY = Max(P1(1), P2(1))
                                             TextX = MinX
                                             TextY = MaxY
                                             TextW = MaxX - MinX
                                             TextH = MaxY - MinY
                                         Else
                                             ' With three points, P1-P2 is the first edge.
                                             ' Rotating P2 and P3 about P1 by -PSI makes that edge
                                             ' horizontal, so the min/max of the three rotated
                                             ' points give the rectangle in the local frame. P3
                                             ' only fixes the opposite side.
                                             BX = New X_LineD(P1, P2)
                                             PSI = BX.Angle
                                             If PSI <> 0 Then
                                                 P2 = Geometry.Rotation(P2(0), P2(1), P1, -PSI)
                                                 P3 = Geometry.Rotation(P3(0), P3(1), P1, -PSI)
                                             End If
                                             PV = {P1(0), P2(0), P3(0)}
                                             MinX = PV.Min
                                             PV = {P1(1), P2(1), P3(1)}
                                             MinY = PV.Min
                                             PV = {P1(0), P2(0), P3(0)}
                                             MaxX = PV.Max
                                             PV = {P1(1), P2(1), P3(1)}
                                             MaxY = PV.Max
                                             ' LV and LW are the two diagonals of the local
                                             ' rectangle, rotated back to world. The extremes of
                                             ' their four endpoints are the four corners, so
                                             ' TextX/TextY/TextW/TextH form the world axis-aligned
                                             ' box around the rotated rectangle, used only to
                                             ' place the label.
                                             LV = New X_LineD(MinX, MinY, MaxX, MaxY)
                                             LW = New X_LineD(MinX, MaxY, MaxX, MinY)
                                             If PSI <> 0 Then
                                                 LV = LV.Rotation(P1, PSI)
                                                 LW = LW.Rotation(P1, PSI)
                                             End If
                                             DV = {LV.StartX, LV.EndX, LW.StartX, LW.EndX}
                                             TextX = DV.Min
                                             DV = {LV.StartY, LV.EndY, LW.StartY, LW.EndY}
                                             TextY = DV.Max
                                             DV = {LV.StartX, LV.EndX, LW.StartX, LW.EndX}
                                             TextW = DV.Max - TextX
                                             DV = {LV.StartY, LV.EndY, LW.StartY, LW.EndY}
                                             TextH = TextY - DV.Min
                                         End If
                                         ' Rejects a region narrower than 200 in either local
                                         ' direction but keeps the loop going.
                                         If MaxX - MinX < 200 Or MaxY - MinY < 200 Then Return True

                                         HL = New List(Of X_LineD)
                                         ' XH is the distance from the edge to the first and last
                                         ' line: half the spacing, capped at 75 but never below
                                         ' the cover thickness. Rate 150 with cover 50 gives 75.
                                         ' Rate 100 with cover 60 gives Max(50, 60) = 60.
                                         ' Assigning to the Integer XH rounds the result.
                                         XH = Max(Min(75, XSpacing.Rate / 2), Settings.CoverThickness)
                                         DH = MinY + XH
                                         ' Lines start at MinY + XH and step by the rate while
                                         ' they stay at or below MaxY - XH. They are inset by the
                                         ' cover at both ends. Example with height 1100, XH 75,
                                         ' rate 200: the loop places lines at 75, 275, 475, 675
                                         ' and 875.
                                         Do While DH <= MaxY - XH
                                             HL.Add(New X_LineD(MinX + Settings.CoverThickness, DH, MaxX - Settings.CoverThickness, DH))
                                             DH += XSpacing.Rate
                                         Loop
                                         ' DH differs from its start only if the loop placed at
                                         ' least one line; it then steps back to that last line. A
                                         ' closing line at MaxY - XH is added only if the gap
                                         ' exceeds 0.3 of the rate. Continuing the example: (1025
                                         ' - 875) / 200 = 0.75, so a line at 1025 is added. With
                                         ' height 1000 the gap ratio is 0.25, so none is added. A
                                         ' line landing exactly on MaxY - XH gives a ratio of 0,
                                         ' so it is never duplicated.
                                         If DH <> MinY + XH Then
                                             DH -= XSpacing.Rate
                                             If (MaxY - XH - DH) / XSpacing.Rate > 0.3 Then
                                                 HL.Add(New X_LineD(MinX + Settings.CoverThickness, MaxY - XH, MaxX - Settings.CoverThickness, MaxY - XH))
                                             End If
                                         End If

                                         VL = New List(Of X_LineD)
                                         ' The same layout is applied across X for the vertical
                                         ' lines, using the Y-direction spacing.
                                         XH = Max(Min(75, YSpacing.Rate / 2), Settings.CoverThickness)
                                         DH = MinX + XH
                                         Do While DH <= MaxX - XH
                                             VL.Add(New X_LineD(DH, MinY + Settings.CoverThickness, DH, MaxY - Settings.CoverThickness))
                                             DH += YSpacing.Rate
                                         Loop
                                         If DH <> MinX + XH Then
                                             DH -= YSpacing.Rate
                                             If (MaxX - XH - DH) / YSpacing.Rate > 0.3 Then
                                                 VL.Add(New X_LineD(MaxX - XH, MinY + Settings.CoverThickness, MaxX - XH, MaxY - Settings.CoverThickness))
                                             End If
                                         End If

                                         ' A block name starting with "*U" makes it an anonymous
                                         ' block, for which AutoCAD generates a unique name. Its
                                         ' lines are stored relative to P1 and already rotated, so
                                         ' the reference inserted at P1 needs no rotation or
                                         ' scale.
                                         btrNEW = New BlockTableRecord
                                         btrNEW.Name = "*u"
                                         btrNEW.Origin = New Point3d(0, 0, 0)
                                         ' When isDraw is off, the block stays empty but is still
                                         ' added and inserted below, and the label is still
                                         ' produced.
                                         If Settings.isDraw Then
                                             Alt = False
                                             Span = MaxX - MinX
                                             ' The shrink applies only to regions spanning at
                                             ' least 2490, and only when no band width is set. The
                                             ' first and last lines keep full length. The interior
                                             ' lines alternately lose about a tenth of the span at
                                             ' the end and at the start. Example with MinX 0, span
                                             ' 3000, cover 50: full lines run 50 to 2950; shrunk
                                             ' lines run 50 to 2750 or 250 to 2950, both 2700 long
                                             ' (0.9 of the span).
                                             Shrink = Settings.ShrinkOption AndAlso Span >= 2490 AndAlso XBandWidth = 0
                                             For N1 As Integer = 0 To HL.Count - 1
                                                 LX = HL(N1)
                                                 If Shrink And N1 > 0 And N1 < HL.Count - 1 Then
                                                     If Alt Then
                                                         LX.StartX = MinX + Span * 0.1 - Settings.CoverThickness
                                                     Else
                                                         LX.EndX = MaxX - Span * 0.1 + Settings.CoverThickness
                                                     End If
                                                     Alt = Not Alt
                                                 End If
                                                 ' The shrunk local-frame line is written back into
                                                 ' HL so that the label lengths read later reflect
                                                 ' the shrink.
                                                 HL(N1) = LX
                                                 ' Shifts the line so that P1 becomes the origin,
                                                 ' then rotates it about the origin by PSI, giving
                                                 ' block geometry that lands correctly when inserted
                                                 ' at P1.
                                                 LX.Move(-P1(0), -P1(1))
                                                 If PSI <> 0 Then
                                                     DV = {0, 0}
                                                     LX = LX.Rotation(DV, PSI)
                                                 End If
                                                 Dim HLine As Line = LX.Line
                                                 HLine.ColorIndex = 69
                                                 btrNEW.AppendEntity(HLine)
                                             Next
                                             Alt = False
                                             Span = MaxY - MinY
                                             Shrink = Settings.ShrinkOption AndAlso Span >= 2490 AndAlso YBandWidth = 0
                                             For N2 As Integer = 0 To VL.Count - 1
                                                 LY = VL(N2)
                                                 If Shrink And N2 > 0 And N2 < VL.Count - 1 Then
                                                     If Alt Then
                                                         LY.StartY = MinY + Span * 0.1 - Settings.CoverThickness
                                                     Else
                                                         LY.EndY = MaxY - Span * 0.1 + Settings.CoverThickness
                                                     End If
                                                     Alt = Not Alt
                                                 End If
                                                 VL(N2) = LY
                                                 LY.Move(-P1(0), -P1(1))
                                                 If PSI <> 0 Then
                                                     DV = {0, 0}
                                                     LY = LY.Rotation(DV, PSI)
                                                 End If
                                                 Dim VLine As Line = LY.Line
                                                 VLine.ColorIndex = 69
                                                 btrNEW.AppendEntity(VLine)
                                             Next
                                         End If

                                         ' Label lines are separated by the MText paragraph code
                                         ' \P. WBS counts the label lines, starting at 1 for the
                                         ' heading, and AddMText uses it to size the box height.
                                         BHao = Expression.RaiseNO(Settings.Number) & "<1>"
                                         Grid.SelectedObject = Settings
                                         WBS = 1
                                         If HL.Count > 0 Then
                                             BHao &= "\P"
                                             ' L1 is the edge line's length. L2 is the second
                                             ' line's length, taken only when there are at least
                                             ' three lines. Equal rounded lengths give one entry
                                             ' with the total count. Otherwise the entry splits
                                             ' into 2 edge lines and Count - 2 interior lines. The
                                             ' split comes from the shrink, which requires a zero
                                             ' band width, so no BW is written in that branch. In
                                             ' the shrink example it reads 2 lines at 2900 and the
                                             ' rest at 2700.
                                             L1 = Quantizer(HL(0).EndX - HL(0).StartX)
                                             L2 = If(HL.Count <= 2, 0L, Quantizer(HL(1).EndX - HL(1).StartX))
                                             If HL.Count < 3 OrElse L1 = L2 Then
                                                 BHao = BHao & HL.Count & XSpacing.Kind1 & XSpacing.Value1 & " "
                                                 If XBandWidth > 0 Then
                                                     BHao = BHao & "BW" & XBandWidth & " "
                                                 End If
                                                 BHao &= L1
                                                 BHao = BHao & " [X@" & XSpacing.Rate & "]"
                                                 WBS += 1
                                             Else
                                                 BHao = BHao & 2 & XSpacing.Kind1 & XSpacing.Value1 & " "
                                                 BHao &= L1
                                                 BHao &= " [X边]\P"
                                                 BHao = BHao & (HL.Count - 2) & XSpacing.Kind1 & XSpacing.Value1 & " "
                                                 BHao &= L2
                                                 BHao = BHao & " [X@" & XSpacing.Rate & "]"
                                                 WBS += 2
                                             End If
                                         End If
                                         If VL.Count > 0 Then
                                             BHao &= "\P"
                                             ' The vertical lines are summarised the same way,
                                             ' measuring Y extents.
                                             L3 = Quantizer(VL(0).EndY - VL(0).StartY)
                                             L4 = If(VL.Count <= 2, 0L, Quantizer(VL(1).EndY - VL(1).StartY))
                                             If VL.Count < 3 OrElse L3 = L4 Then
                                                 BHao = BHao & VL.Count & YSpacing.Kind1 & YSpacing.Value1 & " "
                                                 If YBandWidth > 0 Then
                                                     BHao = BHao & "BW" & YBandWidth & " "
                                                 End If
                                                 BHao &= L3
                                                 BHao = BHao & " [Y@" & YSpacing.Rate & "]"
                                                 WBS += 1
                                             Else
                                                 BHao = BHao & 2 & YSpacing.Kind1 & YSpacing.Value1 & " "
                                                 BHao &= L3
                                                 BHao &= " [Y边]\P"
                                                 BHao = BHao & (VL.Count - 2) & YSpacing.Kind1 & YSpacing.Value1 & " "
                                                 BHao &= L4
                                                 BHao = BHao & " [Y@" & YSpacing.Rate & "]"
                                                 WBS += 2
                                             End If
                                         End If

                                         Using tran As Transaction = 数据库.TransactionManager.StartTransaction
                                             ' The block table is opened for write because the new
                                             ' definition is added to it. Adding btrNEW in this
                                             ' transaction is what puts the lines built above into
                                             ' the database.
                                             Dim BlkTbl As BlockTable = tran.GetObject(数据库.BlockTableId, OpenMode.ForWrite)
                                             Dim MsBtr As BlockTableRecord = tran.GetObject(BlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                                             Dim NewId As ObjectId = BlkTbl.Add(btrNEW)
                                             tran.AddNewlyCreatedDBObject(btrNEW, True)
                                             Dim BlkDef As BlockTableRecord = tran.GetObject(NewId, OpenMode.ForRead)
                                             Dim BRef As New BlockReference(New Point3d(P1(0), P1(1), 0), BlkDef.ObjectId)
                                             MsBtr.AppendEntity(BRef)
                                             tran.AddNewlyCreatedDBObject(BRef, True)
                                             tran.Commit()
                                         End Using
                                         ' The label uses a fixed text height of 200 and is
                                         ' anchored to the world bounding box computed earlier.
                                         AddMText(BHao, TextX, TextY, TextW, TextH, 200, WBS)
                                         Return True
                                     End Function

        Do While TG()
        Loop
    End Sub
    ''' <summary>
    ''' Runs once per command: the polygon comes from a selection of lines, and the whole run
    ''' happens inside tran1. Any early exit leaves tran1 uncommitted, so nothing is added.
    ''' </summary>
    <CommandMethod("CtFormToolB")>
    Public Shared Sub JuxingYxCt()
        Dim JJB As String = Settings.Hook

        Dim JJX As New OddsBet(Settings.XDirectionBar, False)
        Dim JJY As New OddsBet(Settings.YDirectionBar, False)
        Dim JL As Func(Of Double, Long) = Function(V As Double)
                                              Return Truncate(V / 10) * 10
                                          End Function

        Using tran1 As Transaction = 数据库.TransactionManager.StartTransaction
            Dim Sfl As SelectionFilter
            Dim Typed(0) As TypedValue
            ' DXF group 0 with "LINE" restricts the selection to line entities.
            Typed.SetValue(New TypedValue(0, "LINE"), 0)

            Sfl = New SelectionFilter(Typed)
            Dim VSp As PromptSelectionResult = 文档.Editor.GetSelection(Sfl)
            If VSp.Status = PromptStatus.OK Then
                Dim MinX, MaxX, MinY, MaxY As Double
                Dim DH As Double
                Dim PArr() As Double
                Dim ss As SelectionSet = VSp.Value
                Dim ZXS As X_LineS
                Dim BT As BlockTable
                Dim BTR As BlockTableRecord
                Dim PP As New List(Of Double())
                ' Fewer than three selected lines cannot enclose a region, so the command stops.
                If ss.Count < 3 Then Exit Sub
                For Each sSo As SelectedObject In ss
                    If Not IsDBNull(sSo) Then
                        Dim ZJ As Line = tran1.GetObject(sSo.ObjectId, OpenMode.ForRead)
                        ' Both endpoints of each line are added in selection order, so a shared
                        ' corner can appear twice in PP.
                        If ZJ.GetXDataForApplication("fenvilix") Is Nothing Then
                            PP.Add(New Double() {ZJ.StartPoint.X, ZJ.StartPoint.Y})
                            PP.Add(New Double() {ZJ.EndPoint.X, ZJ.EndPoint.Y})
                        End If
                    End If
                Next

                If PP.Count < 2 Then
                    Exit Sub
                End If
                ' The first selected line fixes the local frame. Its angle is the rotation, and
                ' its start point is both the rotation pivot and the block insertion point.
                Dim ZXJXWS As New X_LineD(PP(0), PP(1))

                ' The label box comes from world extents before any rotation.
                Dim CTminx As Double = PP.Min(Function(P) P(0))
                Dim CTMAX As Double = PP.Max(Function(P) P(0))
                Dim CTMIN2 As Double = PP.Min(Function(P) P(1))
                Dim CTMAX2 As Double = PP.Max(Function(P) P(1))
                Dim TopLeft As Double() = {CTminx, CTMAX2}

                ' Pwidth and PH are world extents, captured before PP is replaced, and are used
                ' only for the label box.
                Dim Pwidth As Double = CTMAX - CTminx
                Dim PH As Double = CTMAX2 - CTMIN2
                ' PP is replaced by MToBao's result before rotation. The count check after the
                ' rotation guards the later steps against a result with fewer than two points.
                PP = MToBao(PP)

                Dim PSI0 As Double = ZXJXWS.Angle
                ' Rotates every point about the first line's start by -PSI0, so the first edge
                ' becomes horizontal in the local frame.
                If PSI0 <> 0 Then

                    For Pshu1 As Integer = 0 To PP.Count - 1
                        PP(Pshu1) = Geometry.Rotation(PP(Pshu1)(0), PP(Pshu1)(1), ZXJXWS.SPoint, -PSI0)
                    Next
                End If
                If PP.Count < 2 Then
                    Exit Sub
                End If
                ' The CT values are now local-frame extents of the un-offset vertices. They bound
                ' where the candidate lines are generated.
                CTminx = PP.Min(Function(P) P(0))
                CTMAX = PP.Max(Function(P) P(0))
                CTMIN2 = PP.Min(Function(P) P(1))
                CTMAX2 = PP.Max(Function(P) P(1))

                ' Pianyi moves each vertex by the cover thickness. The extents of the moved points
                ' filter candidate lines, and ZXS, built from them, is the outline the lines are
                ' cut against.
                PP = Pianyi(PP)
                MinX = PP.Min(Function(P) P(0))
                MaxX = PP.Max(Function(P) P(0))
                MinY = PP.Min(Function(P) P(1))
                MaxY = PP.Max(Function(P) P(1))
                ZXS = New X_LineS(PP)

                Dim DD As New List(Of X_LineD)
                Dim XH As Integer
                XH = Max(Min(75, JJX.Rate / 2), Settings.CoverThickness)

                ' Unlike CtFormToolA, the lines here are laid out from the centre outward in both
                ' directions. Example with CTMIN2 0, CTMAX2 1000, rate 200, XH 75: the lower half
                ' gets lines at 400 and 200. DH then drops to 0, below 75, which ends the loop.
                DH = (CTMIN2 + CTMAX2) / 2 - JJX.Rate / 2
                Do Until DH < CTMIN2 + XH
                    DD.Add(New X_LineD(CTminx, DH, CTMAX, DH))
                    DH -= JJX.Rate
                Loop

                ' The condition holds only if the lower loop placed a line. Continuing the
                ' example: DH returns to 200, and (200 - 75) / 200 = 0.625 > 0.3, so a line at 75
                ' is added.
                If DH < (CTMIN2 + CTMAX2) / 2 - JJX.Rate / 2 Then

                    DH += JJX.Rate
                    If (DH - CTMIN2 - XH) / JJX.Rate > 0.3 Then
                        DD.Add(New X_LineD(CTminx, CTMIN2 + XH, CTMAX, CTMIN2 + XH))
                    End If
                End If

                ' The upper half is inserted at the front, so DD stays ordered from top to bottom.
                ' The example gives 925, 800, 600, 400, 200, 75, symmetric about the centre. The
                ' lines span the full local width and are trimmed later.
                DH = (CTMIN2 + CTMAX2) / 2 + JJX.Rate / 2
                Do Until DH > CTMAX2 - XH
                    DD.Insert(0, New X_LineD(CTminx, DH, CTMAX, DH))
                    DH += JJX.Rate
                Loop
                If DH > (CTMIN2 + CTMAX2) / 2 + JJX.Rate / 2 Then

                    DH -= JJX.Rate
                    If (CTMAX2 - XH - DH) / JJX.Rate > 0.3 Then
                        DD.Insert(0, New X_LineD(CTminx, CTMAX2 - XH, CTMAX, CTMAX2 - XH))
                    End If
                End If
                Dim LL As New List(Of X_LineD)
                ' The right half is appended and the left half is inserted at the front, so LL
                ' runs from left to right, using the same 0.3-of-rate rule for the closing lines.
                XH = Max(Min(75, JJY.Rate / 2), Settings.CoverThickness)
                DH = (CTminx + CTMAX) / 2 + JJY.Rate / 2
                Do Until DH > CTMAX - XH
                    LL.Add(New X_LineD(DH, CTMIN2, DH, CTMAX2))
                    DH += JJY.Rate
                Loop
                If DH > (CTminx + CTMAX) / 2 + JJY.Rate / 2 Then
                    DH -= JJY.Rate
                    If ((CTMAX - XH - DH) / JJY.Rate) > 0.3 Then
                        LL.Add(New X_LineD(CTMAX - XH, CTMIN2, CTMAX - XH, CTMAX2))
                    End If
                End If

                DH = (CTminx + CTMAX) / 2 - JJY.Rate / 2
                Do Until DH < CTminx + XH
                    LL.Insert(0, New X_LineD(DH, CTMIN2, DH, CTMAX2))
                    DH -= JJY.Rate
                Loop
                If DH < (CTminx + CTMAX) / 2 - JJY.Rate / 2 Then

                    DH += JJY.Rate
                    If (DH - CTminx - XH) / JJY.Rate > 0.3 Then
                        LL.Insert(0, New X_LineD(CTminx + XH, CTMIN2, CTminx + XH, CTMAX2))
                    End If
                End If
                Dim HX As X_LineD
                Dim HXS As List(Of Double())
                Dim HY As X_LineD
                Dim HYS As List(Of Double())
                ' Drops lines whose position lies outside the extents of the offset outline before
                ' any cutting.
                DD.RemoveAll(Function(e) e.StartY < MinY Or e.StartY > MaxY)
                LL.RemoveAll(Function(e) e.StartX < MinX Or e.StartX > MaxX)
                For N1 As Integer = DD.Count - 1 To 0 Step -1
                    HXS = ZXS.Qiege(DD(N1))
                    If HXS.Count > 1 Then
                        HX = DD(N1)
                        PArr = {HXS.Min(Function(P) P(0)), HXS.Max(Function(P) P(0))}

                        DD(N1) = New X_LineD(PArr(0), HX.StartY, PArr(1), HX.StartY)
                        If DD(N1).EndX - DD(N1).StartX <= 100 Then DD.RemoveAt(N1)
                    Else
                        DD.Item(N1) = New X_LineD(DD(N1).StartX, DD(N1).StartY, DD(N1).EndX, DD(N1).StartY)
                        If DD(N1).EndX - DD(N1).StartX <= 100 Then DD.RemoveAt(N1)
                    End If


                Next
                ' Same trimming for the vertical lines, using the Y values of the returned points.
                For N2 As Integer = LL.Count - 1 To 0 Step -1
                    HYS = ZXS.Qiege(LL(N2))
                    If HYS.Count > 1 Then
                        HY = LL(N2)

                        PArr = {HYS.Min(Function(P) P(1)), HYS.Max(Function(P) P(1))}
                        LL(N2) = New X_LineD(HY.StartX, PArr(0), HY.StartX, PArr(1))
                        If LL(N2).EndY - LL(N2).StartY <= 100 Then LL.RemoveAt(N2)
                    Else
                        LL.Item(N2) = New X_LineD(LL(N2).StartX, LL(N2).StartY, LL(N2).StartX, LL(N2).EndY)
                        If LL(N2).EndY - LL(N2).StartY <= 100 Then LL.RemoveAt(N2)
                    End If
                Next

                BT = tran1.GetObject(数据库.BlockTableId, OpenMode.ForWrite)
                BTR = tran1.GetObject(BT(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                ' Lengths are collected whether or not isDraw is set, because the label needs
                ' them. Adding a Double to a List(Of Long) rounds it.
                Dim LJX As New List(Of Long)
                Dim LJY As New List(Of Long)
                Dim FJX As List(Of Long())
                Dim FJY As List(Of Long())
                Dim btrNEW2 As New BlockTableRecord
                Dim btrNEW As BlockTableRecord
                btrNEW2.Name = "*u"

                btrNEW2.Origin = New Point3d(0, 0, 0)

                For N1 As Integer = 0 To DD.Count - 1
                    LJX.Add(DD(N1).EndX - DD(N1).StartX)
                    If Settings.isDraw Then
                        Dim DL As X_LineD = DD(N1)
                        ' Moves the line relative to the first line's start and rotates it back by
                        ' PSI0, matching the block reference inserted at that start point.
                        DL.Move(-ZXJXWS.StartX, -ZXJXWS.StartY)

                        If PSI0 <> 0 Then
                            PArr = {0, 0}

                            DL = DL.Rotation(PArr, PSI0)
                        End If

                        Dim DLine As Line = DL.Line
                        DLine.ColorIndex = 69
                        btrNEW2.AppendEntity(DLine)
                    End If
                Next

                For N1 As Integer = 0 To LL.Count - 1
                    LJY.Add(LL(N1).EndY - LL(N1).StartY)

                    If Settings.isDraw Then
                        Dim LLine As X_LineD = LL(N1)
                        LLine.Move(-ZXJXWS.StartX, -ZXJXWS.StartY)

                        If PSI0 <> 0 Then
                            PArr = {0, 0}

                            LLine = LLine.Rotation(PArr, PSI0)
                        End If

                        Dim VLine As Line = LLine.Line
                        VLine.ColorIndex = 69
                        btrNEW2.AppendEntity(VLine)
                    End If
                Next

                ' Unlike CtFormToolA, the block is created and inserted only when isDraw is set.
                If Settings.isDraw Then
                    Dim er2 As ObjectId = BT.Add(btrNEW2)
                    tran1.AddNewlyCreatedDBObject(btrNEW2, True)
                    btrNEW = tran1.GetObject(er2, OpenMode.ForRead)
                    Dim BTRR As New BlockReference(New Point3d(ZXJXWS.StartX, ZXJXWS.StartY, 0), btrNEW.ObjectId)
                    BTR.AppendEntity(BTRR)
                    tran1.AddNewlyCreatedDBObject(BTRR, True)

                End If

                ' For each group returned by 长度分捡, the code uses element 0 as the length and the
                ' last element as the count. When the array has three elements, element 1 is
                ' written after "~" as a second length.
                FJX = 长度分捡(LJX, True)
                FJY = 长度分捡(LJY, True)
                Dim BHao As String = Expression.RaiseNO(Settings.Number) & "<1>"
                Dim WBS As Integer = 1
                Grid.SelectedObject = Settings
                ' Here the band width is written on every X group line. Only the first group (X1)
                ' carries the spacing "@rate".
                Dim NUM As Integer = Val(NumEval.Eval(JJB, "d", JJX.Value1))
                For N1 As Integer = 0 To FJX.Count - 1
                    BHao &= "\P" & FJX(N1).Last & JJX.Kind1 & JJX.Value1 & " "
                    If NUM > 0 Then

                        BHao = BHao & "BW" & NUM & " "

                    End If
                    BHao &= JL(FJX(N1)(0))

                    If FJX(N1).Length = 3 Then BHao &= "~" & JL(FJX(N1)(1))
                    BHao = BHao & "[X" & (N1 + 1) & If(N1 = 0, "@" & JJX.Rate, "") & "]"

                    WBS += 1

                Next
                ' The Y groups are labelled the same way, with their own band width from the Y bar
                ' setting.
                NUM = Val(NumEval.Eval(JJB, "d", JJY.Value1))
                For N1 As Integer = 0 To FJY.Count - 1
                    BHao &= "\P" & FJY(N1).Last & JJY.Kind1 & JJY.Value1 & " "
                    If NUM > 0 Then
                        BHao = BHao & "BW" & NUM & " "
                    End If
                    BHao &= JL(FJY(N1)(0))

                    If FJY(N1).Length = 3 Then BHao &= "~" & JL(FJY(N1)(1))
                    BHao = BHao & "[Y" & (N1 + 1) & If(N1 = 0, "@" & JJY.Rate, "") & "]"

                    WBS += 1
                Next

                ' The label box uses the world extents captured before rotation, with its top-left
                ' corner taken from TopLeft.
                AddMText(BHao, TopLeft(0), TopLeft(1), Pwidth, PH, 200, WBS)

                ' The commit comes after AddMText's own nested transaction has already committed
                ' the text.
                tran1.Commit()

            End If
        End Using
    End Sub

    ''' <summary>
    ''' Closes the vertex list cyclically by putting the last point in front and the first point at
    ''' the end, which changes the caller's list. Each original vertex then has a previous and a
    ''' next neighbour. The method returns one moved point per original vertex.
    ''' </summary>
    Private Shared Function Pianyi(ByVal PS As List(Of Double())) As List(Of Double())

        Dim EdgeAngle As Double
        Dim W1 As Double
        Dim H1 As Double
        Dim WBX As Double
        Dim WBY As Double
        Dim PP As Double()
        Dim PP1 As Double()
        Dim PP2 As Double()
        Dim PIS As List(Of Double()) = New List(Of Double())
        PP = PS(0)
        PP1 = PS.Last
        PS.Insert(0, PP1)
        PS.Add(PP)
        For N1 As Integer = 1 To PS.Count - 2
            PP = PS(N1 - 1)
            PP1 = PS(N1)
            PP2 = PS(N1 + 1)
            ' The edge angle is measured from the current vertex toward the previous one, and that
            ' direction is rotated below.
            Dim ZX As New X_LineD(PP1, PP)
            EdgeAngle = ZX.Angle
            Dim PSI3 As Double = Geometry.Vamgle(PP, PP1, PP2) / 2


            ' When PSI3 is half the corner angle, a point at distance R along the bisector sits
            ' exactly the cover thickness from both edges. Example for a right angle: PSI3 = 45°,
            ' so R = cover / 0.7071, and a cover of 50 gives about 70.7.
            Dim R As Double = Settings.CoverThickness / Sin(PSI3)
            W1 = R * Cos(EdgeAngle)
            H1 = R * Sin(EdgeAngle)


            ' Rotates the vector of length R along the edge by PSI3 counterclockwise (a standard
            ' 2D rotation), then adds it to the vertex.
            Dim Co As Double = Cos(PSI3)
            Dim Si As Double = Sin(PSI3)
            WBX = (W1 * Co - H1 * Si) + PP1(0)
            WBY = (H1 * Co + W1 * Si) + PP1(1)
            PIS.Add(New Double() {WBX, WBY})
        Next

        Return PIS
    End Function

End Class
