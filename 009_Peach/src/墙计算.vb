' Draws wall reinforcement as block entities, edits it in place and exports it. 墙布置 and 墙布置_To
' build a temporary block definition holding two four-vertex bar polylines on either side of a
' picked centerline, along with text and hidden data attributes. They insert it at the left pick,
' convert it to an anonymous block and tag it with xdata marker 1, while 放置立筋 draws lines tagged
' with marker 2. The hook commands and 延伸 edit the polylines inside one inserted block's own
' definition, relying on that layout and an unrotated insert. 选择要导出的墙 gathers both kinds and hands
' grouped rows to the writer.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports ws = Autodesk.AutoCAD.Windows.Window
Imports Autodesk.AutoCAD.DatabaseServices
Public Class 墙计算
    ''' <summary>
    ''' 墙布置_To re-points this grid at 设置 after every wall without checking it, so it must be
    ''' assigned before that command runs.
    ''' </summary>
    Public Shared Grid As System.Windows.Forms.PropertyGrid
    ''' <summary>
    ''' Settings read by every command here. BF is trimmed from each end of the picked length, QW
    ''' drives the bar offsets, ZD = 0 turns hook probing off, and Wg, BHao, QH, QB and the
    ''' vertical-bar texts go into attributes or xdata.
    ''' </summary>
    Public Shared 设置 As New 墙设置
    ''' <summary>
    ''' Spacing texts for the two bar sides. 墙布置 fills them once, and every wall placed in that run
    ''' writes them into its 间距1 and 间距2 attributes.
    ''' </summary>
    Public Shared 水平筋输入1 As String = ""
    Public Shared 水平筋输入2 As String = ""

    ''' <summary>
    ''' Created on the first ADDWALLMANAGE and then reused; later runs only show it again.
    ''' </summary>
    Public Shared 墙体计算面板 As PaletteSet = Nothing
    ''' <summary>
    ''' Hook text kept between 设置弯钩 runs and offered as the default. The value "0" removes the hook
    ''' and hides its label.
    ''' </summary>
    Public Shared WgText As String = "15*d"

    <Autodesk.AutoCAD.Runtime.CommandMethod("ADDWALLMANAGE")> _
    Public Sub 显示面板()
        If 墙体计算面板 Is Nothing Then
            墙体计算面板 = New Autodesk.AutoCAD.Windows.PaletteSet("墙计算")
            墙体计算面板.Visible = True
            墙体计算面板.Style = PaletteSetStyles.ShowCloseButton
            墙体计算面板.Dock = DockSides.None
            墙体计算面板.MinimumSize = New System.Drawing.Size(180, 450) '设置最小大小
            墙体计算面板.Size = New System.Drawing.Size(180, 450) '设置当前大小
            墙体计算面板.Add("墙计算面板", New 墙计算面板)
            墙体计算面板.Location = New System.Drawing.Point(50, 150) '设置位置
        Else
            墙体计算面板.Visible = True
            ' A palette left with both coordinates negative is moved back to (50,150). One with
            ' only X or only Y negative stays where it is.
            Dim pos As System.Drawing.Point = 墙体计算面板.Location
            If pos.X < 0 Then
                If 墙体计算面板.Location.Y < 0 Then
                    墙体计算面板.Location = New System.Drawing.Point(50, 150) '设置位置
                End If
            End If
        End If

    End Sub

    <Autodesk.AutoCAD.Runtime.CommandMethod("Thearrangementofthewall")>
    Public Shared Sub 墙布置()
        ' The layer must exist before the polylines and attributes of each wall are assigned to
        ' it.
        AddLayer("E计算_墙水平筋")
        Dim SetWG As Boolean = True
        '输入水平筋
        Dim Typ As String = 设置.Typ
        Dim JJ1 As New OddsBet(Typ, True)
        Dim JJ2 As New OddsBet(Typ, True)
        水平筋输入1 = JJ1.Text
        ' JJ2 is used only when its Rate is positive. Otherwise both sides get JJ1's text, so an
        ' empty second entry gives the same spacing on both faces.
        If JJ2.Rate > 0 Then
            水平筋输入2 = JJ2.Text
        Else
            水平筋输入2 = JJ1.Text
        End If

        ' Each pass places one wall. 墙布置_To returns False on a cancelled pick, which ends the
        ' command.
        Do While SetWG
            SetWG = 墙布置_To()
        Loop
    End Sub

    ''' <summary>
    ''' Places one horizontal-bar wall. All geometry is computed in block-local coordinates, with
    ''' the ordered start point as origin and the wall direction given by Ang, so inserting at
    ''' thepoint with rotation 0 puts everything in place. Returns True after inserting a wall and
    ''' False when either pick is cancelled.
    ''' </summary>
    Public Shared Function 墙布置_To() As Boolean
        Dim Ang As Double, L1 As Object, L2 As Object, LE As Double
        Dim ThePt() As Double
        Dim BW As Double, Insert_Block As Object, ThePts1() As Double, ThePts2() As Double
        Dim ThePt1() As Double, ThePt2() As Double, LineMiddle() As Double
        Dim Cs As Double, Sn As Double, Le_X2 As Double, Le_Y2 As Double
        Dim TP As Object, W1 As Object, W2 As Object
        Dim Num As String, ThenewPt As Object
        Dim startPoint, EndPoint As Point3d, thePline As Autodesk.AutoCAD.DatabaseServices.Line
        Dim Hook As Boolean()
        '拾取墙体中心线
        Dim thepoint = COM_GetPoint("拾取布置点")
        If thepoint Is Nothing Then
            Return False
        End If
        ThenewPt = COM_GetPoint(thepoint, "拾取布置下一点")
        If ThenewPt Is Nothing Then
            Return False
        End If
        ' The definition base is the origin, so every vertex built below is an offset from the
        ' insert point.
        ThePt = {0, 0, 0} '块插入点
        Insert_Block = COM_Document.Blocks.Add(ThePt, "墙")
        startPoint = New Point3d(thepoint(0), thepoint(1), 0)
        EndPoint = New Point3d(ThenewPt(0), ThenewPt(1), 0)
        thePline = New Autodesk.AutoCAD.DatabaseServices.Line(startPoint, EndPoint)
        ' Ends are ordered so the start has the smaller X: when the first pick lies to the right,
        ' the line is rebuilt reversed. With equal X the pick order is kept. The hook flags and
        ' labels numbered for the start therefore refer to the smaller-X end.
        If thepoint(0) > ThenewPt(0) Or (thepoint(0) > ThenewPt(0) And thepoint(1) > ThenewPt(1)) Then
            thePline = New Autodesk.AutoCAD.DatabaseServices.Line(New Point3d(ThenewPt(0), ThenewPt(1), 0), New Point3d(thepoint(0), thepoint(1), 0))
        End If
        ' The pick arrays are replaced by the ordered ends. thepoint is now both the insert point
        ' and WgPick's origin.
        thepoint = {thePline.StartPoint.X, thePline.StartPoint.Y, 0}
        ThenewPt = {thePline.EndPoint.X, thePline.EndPoint.Y, 0}
        Ang = thePline.Angle
        Cs = Math.Cos(Ang)
        Sn = Math.Sin(Ang)
        ' LE is the main run of each bar: the picked length minus BF at each end. Example: picks
        ' 3200 apart with BF 100 give LE 3000, while the hidden 长度 attribute stores 3200.
        LE = NewModule.GetDbLineLength(thePline) - 设置.BF * 2
        ' When ZD is zero, no probing is done and all four hooks keep the default shape. Otherwise
        ' WgPick decides each end separately.
        If 设置.ZD = 0 Then
            Hook = {False, False, False, False}
        Else
            Hook = WgPick(thepoint, ThenewPt, Cs, Sn, LE)
        End If

        ' BW and Le_Y2 are the local X and Y of the point BF along the centerline from the start.
        BW = 设置.BF * Cs
        Le_Y2 = 设置.BF * Sn
        ' ThePts1 holds four vertices as x,y pairs for the bar left of the wall direction (normal
        ' -Sn, Cs): hook tip at QW-50 from the centerline, corner 150 further out, run of LE, and
        ' end hook back in. Example with Ang 0, BF 100, QW 200, LE 3000:
        ' (100,150),(100,300),(3100,300),(3100,150).
        ReDim ThePts1(7)
        ThePts1(0) = BW - (设置.QW - 50) * Sn
        ThePts1(1) = Le_Y2 + (设置.QW - 50) * Cs
        ThePts1(2) = ThePts1(0) - 150 * Sn
        ThePts1(3) = ThePts1(1) + 150 * Cs
        ThePts1(4) = ThePts1(2) + LE * Cs
        ThePts1(5) = ThePts1(3) + LE * Sn
        ThePts1(6) = ThePts1(4) + 150 * Sn
        ThePts1(7) = ThePts1(5) - 150 * Cs
        ' A set flag puts the hook tip 150 beyond the corner instead of 150 short of it. In the
        ' example above, Hook(0) turns (100,150) into (100,450).
        If Hook(0) Then
            ThePts1(0) = ThePts1(2) - 150 * Sn
            ThePts1(1) = ThePts1(3) + 150 * Cs
        End If
        If Hook(1) Then
            ThePts1(6) = ThePts1(4) - 150 * Sn
            ThePts1(7) = ThePts1(5) + 150 * Cs
        End If
        ' Labels are placed from the midpoint of the main run, which runs from vertex 1 to vertex
        ' 2.
        Dim ThePt1Line As New X_LineD(ThePts1(2), ThePts1(3), ThePts1(4), ThePts1(5))
        LineMiddle = ThePt1Line.Middle
        ' The label is offset 30 toward the right of the wall direction, which for this left bar
        ' means back toward the centerline.
        ThePt1 = {LineMiddle(0) + Math.Sin(Ang) * 30, LineMiddle(1) - Math.Cos(Ang) * 30, 0}
        ' The L1 value is LE rounded to an integer. The attribute is rotated by Ang after
        ' alignment because the block itself is inserted unrotated.
        L1 = Insert_Block.AddAttribute(120, Nothing, "L1", ThePt1, "L1", CInt(LE))
        L1.VerticalAlignment = 3 : L1.HorizontalAlignment = 1 : L1.TextAlignmentPoint = ThePt1 : L1.Rotate(ThePt1, Ang)

        ' ThePts2 mirrors ThePts1 on the right side (normal Sn, -Cs). With the same example it is
        ' (100,-150),(100,-300),(3100,-300),(3100,-150). Hook(2) and Hook(3) flip its start and
        ' end tips.
        ReDim ThePts2(7)
        ThePts2(0) = BW + (设置.QW - 50) * Sn
        ThePts2(1) = Le_Y2 - (设置.QW - 50) * Cs
        ThePts2(2) = ThePts2(0) + 150 * Sn
        ThePts2(3) = ThePts2(1) - 150 * Cs
        ThePts2(4) = ThePts2(2) + LE * Cs
        ThePts2(5) = ThePts2(3) + LE * Sn
        ThePts2(6) = ThePts2(4) - 150 * Sn
        ThePts2(7) = ThePts2(5) + 150 * Cs
        If Hook(2) Then
            ThePts2(0) = ThePts2(2) + 150 * Sn
            ThePts2(1) = ThePts2(3) - 150 * Cs
        End If
        If Hook(3) Then
            ThePts2(6) = ThePts2(4) + 150 * Sn
            ThePts2(7) = ThePts2(5) - 150 * Cs
        End If
        ThePt1Line = New X_LineD(ThePts2(2), ThePts2(3), ThePts2(4), ThePts2(5))
        LineMiddle = ThePt1Line.Middle
        ' This is the same +Sn, -Cs shift used for L1, which on this side moves the label away
        ' from the centerline.
        ThePt2 = {LineMiddle(0) + Math.Sin(Ang) * 30, LineMiddle(1) - Math.Cos(Ang) * 30, 0}
        L2 = Insert_Block.AddAttribute(120, Nothing, "L2", ThePt2, "L2", CInt(LE))
        L2.HorizontalAlignment = 1 : L2.VerticalAlignment = 3 : L2.TextAlignmentPoint = ThePt2 : L2.Rotate(ThePt2, Ang)

        ' Both bars go into the definition in this order. The hook commands treat the first
        ' polyline they enumerate as the bar whose labels are 钩长1 and 钩长2.
        W1 = Insert_Block.AddLightWeightPolyline(ThePts1) : W1.ConstantWidth = 10 : W1.color = 6 : W1.Layer = "E计算_墙水平筋"
        W2 = Insert_Block.AddLightWeightPolyline(ThePts2) : W2.ConstantWidth = 10 : W2.color = 6 : W2.Layer = "E计算_墙水平筋"
        ' The number comes from RaiseNO on BHao. The grid is then re-pointed at 设置 so it shows the
        ' settings' current values.
        Num = Expression.RaiseNO(设置.BHao)
        Grid.SelectedObject = 设置
        '插入编号
        Dim LEMiddle, LEMiddle2, CLMiddle2, ANoPT As Double()
        ' Le_X2 = LE/2 + BF is half the picked length, so CLMiddle2 is the centerline midpoint in
        ' local coordinates. The number label sits QW+300 to its left.
        Le_X2 = LE / 2 + 设置.BF
        CLMiddle2 = {Le_X2 * Cs, Le_X2 * Sn, 0} '墙中点
        ANoPT = {CLMiddle2(0) - (设置.QW + 300) * Sn, CLMiddle2(1) + (设置.QW + 300) * Cs, 0}
        TP = Insert_Block.AddAttribute(300, Nothing, "编号", ANoPT, "编号", Num) : TP.HorizontalAlignment = 1 : TP.TextAlignmentPoint = ANoPT : TP.color = 1
        TP.Rotate(ANoPT, Ang) : TP.Layer = "E计算_墙水平筋"


        '添加数据
        AddAttribute(Insert_Block, CLMiddle2, "E计算_墙水平筋", "墙厚", 设置.QW)
        ' These attributes are invisible and carry data rather than display it. 长度 restores the
        ' full picked length by adding both BF trims back, and 角度 holds Ang in radians.
        AddAttribute(Insert_Block, CLMiddle2, "E计算_墙水平筋", "长度", LE + 设置.BF * 2)
        AddAttribute(Insert_Block, CLMiddle2, "E计算_墙水平筋", "角度", Ang)
        AddAttribute(Insert_Block, CLMiddle2, "E计算_墙水平筋", "层高", 设置.QH) '布置墙水平筋层高导入设置好的设置好的层高data

        '插入间距
        ThePt1Line = New X_LineD(ThePts1(2), ThePts1(3), ThePts1(4), ThePts1(5))
        LEMiddle = ThePt1Line.Middle
        ' Spacing labels sit 10 to the left of each run's midpoint, on the opposite side from the
        ' L1 and L2 length labels.
        LEMiddle = {LEMiddle(0) - Math.Sin(Ang) * 10, LEMiddle(1) + Math.Cos(Ang) * 10, 0}
        TP = Insert_Block.AddAttribute(100, Nothing, "间距1", LEMiddle, "间距1", Trim(水平筋输入1)) : TP.HorizontalAlignment = 1
        TP.TextAlignmentPoint = LEMiddle : TP.color = 3 : TP.Rotate(LEMiddle, Ang) : TP.Layer = "E计算_墙水平筋"

        '插入间距
        ThePt1Line = New X_LineD(ThePts2(2), ThePts2(3), ThePts2(4), ThePts2(5))
        LEMiddle2 = ThePt1Line.Middle
        LEMiddle2 = {LEMiddle2(0) - Math.Sin(Ang) * 10, LEMiddle2(1) + Math.Cos(Ang) * 10, 0}
        TP = Insert_Block.AddAttribute(100, Nothing, "间距2", LEMiddle, "间距2", Trim(水平筋输入2)) : TP.HorizontalAlignment = 1
        TP.TextAlignmentPoint = LEMiddle2 : TP.color = 3 : TP.Rotate(LEMiddle2, Ang) : TP.Layer = "E计算_墙水平筋"

        '插入钩长
        Dim CL1Middle, CL2Middle, CL3Middle, CL4Middle As Double()
        Dim BHJ1, BHJ2, BHJ3, BHJ4 As Object
        ' Hook labels sit at the midpoints of segments 0–1 and 2–3 of each bar. They are numbered
        ' 1 and 2 for ThePts1 and 3 and 4 for ThePts2, and 设置弯钩 later finds them by building these
        ' tags.
        ThePt1Line = New X_LineD(ThePts1(0), ThePts1(1), ThePts1(2), ThePts1(3))
        CL1Middle = ThePt1Line.Middle
        CL1Middle = {CL1Middle(0), CL1Middle(1), 0}
        ' Start-hook labels use horizontal alignment 2 and end-hook labels use 0, so the two
        ' labels of a bar anchor on opposite sides of their points.
        BHJ1 = Insert_Block.AddAttribute(50, Nothing, "钩长1", CL1Middle, "钩长1", 设置.Wg) : BHJ1.VerticalAlignment = 2 : BHJ1.HorizontalAlignment = 2 : BHJ1.TextAlignmentPoint = CL1Middle : BHJ1.color = 3 : BHJ1.Rotate(CL1Middle, Ang) : BHJ1.Layer = "E计算_墙水平筋"

        ThePt1Line = New X_LineD(ThePts1(4), ThePts1(5), ThePts1(6), ThePts1(7))
        CL2Middle = ThePt1Line.Middle
        CL2Middle = {CL2Middle(0), CL2Middle(1), 0}
        BHJ2 = Insert_Block.AddAttribute(50, Nothing, "钩长2", CL2Middle, "钩长2", 设置.Wg) : BHJ2.VerticalAlignment = 2 : BHJ2.HorizontalAlignment = 0 : BHJ2.TextAlignmentPoint = CL2Middle : BHJ2.color = 3 : BHJ2.Rotate(CL2Middle, Ang) : BHJ2.Layer = "E计算_墙水平筋"

        ThePt1Line = New X_LineD(ThePts2(0), ThePts2(1), ThePts2(2), ThePts2(3))
        CL3Middle = ThePt1Line.Middle
        CL3Middle = {CL3Middle(0), CL3Middle(1), 0}
        BHJ3 = Insert_Block.AddAttribute(50, Nothing, "钩长3", CL3Middle, "钩长3", 设置.Wg) : BHJ3.VerticalAlignment = 2 : BHJ3.HorizontalAlignment = 2 : BHJ3.TextAlignmentPoint = CL3Middle : BHJ3.color = 3 : BHJ3.Rotate(CL3Middle, Ang) : BHJ3.Layer = "E计算_墙水平筋"

        ThePt1Line = New X_LineD(ThePts2(4), ThePts2(5), ThePts2(6), ThePts2(7))
        CL4Middle = ThePt1Line.Middle
        CL4Middle = {CL4Middle(0), CL4Middle(1), 0}
        BHJ4 = Insert_Block.AddAttribute(50, Nothing, "钩长4", CL4Middle, "钩长4", 设置.Wg) : BHJ4.VerticalAlignment = 2 : BHJ4.HorizontalAlignment = 0 : BHJ4.TextAlignmentPoint = CL4Middle : BHJ4.color = 3 : BHJ4.Rotate(CL4Middle, Ang) : BHJ4.Layer = "E计算_墙水平筋"
        '插入图块
        TP = COM_Document.ModelSpace.InsertBlock(thepoint, "墙", 1.0, 1.0, 1.0, 0) : TP.Layer = "E计算_墙水平筋" : TP.ConvertToAnonymousBlock()
        ' SetWallData tags (entlast), so it must run right after the insert, before any other
        ' entity is created. The tag is fenvilix xdata with 1070 = 1; the export reads that 1 as a
        ' wall block.
        SetWallData()
        ' Deleting the named definition after the anonymous conversion lets the next pass build
        ' "墙" again from an empty definition. The inserted wall keeps its own anonymous copy,
        ' which is what the hook commands later edit.
        Insert_Block.Delete()
        Return True
    End Function
    ''' <summary>
    ''' Decides hook direction per end by probing. Pt1 and Pt2 are world points, unlike the local
    ''' coordinates of 墙布置_To. For each hook position it builds a 150-long segment starting QW/2-20
    ''' from the centerline and pointing outward, and returns True when that segment crosses none of
    ''' the nearby lines. Results are ordered left start, left end, right start, right end, matching
    ''' Hook.
    ''' </summary>
    Public Shared Function WgPick(Pt1 As Double(), Pt2 As Double(), Cs As Double, Sn As Double, Len As Double) As Boolean()

        Dim WgArrow1, WgArrow2, WgArrow3, WgArrow4 As Boolean
        ' The transaction is only read from and is never committed.
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            ' Candidate lines are gathered once and reused for all four probes.
            Dim PtArr1 = GetBoxObj(trans, Pt1, Pt2)
            Dim BW As Double, Le_Y2 As Double, PtArr1X As Double, PtArr1Y As Double
            Dim PtArr2X As Double, PtArr2Y As Double, LenY As Double, LenX As Double
            Dim Hook1X As Double, Hook1Y As Double
            ' Example with Pt1 (0,0), Ang 0, BF 100 and QW 200: probe 1 runs (100,80)-(100,230)
            ' and probe 3 runs (100,-80)-(100,-230). Probes 2 and 4 are the same segments shifted
            ' by LE along the wall.
            BW = Pt1(0) + 设置.BF * Cs
            Le_Y2 = Pt1(1) + 设置.BF * Sn
            LenY = Len * Sn
            LenX = Len * Cs
            Hook1X = 150 * Sn
            Hook1Y = 150 * Cs
            Dim SX As Double = (设置.QW / 2 - 20) * Sn
            Dim SY As Double = (设置.QW / 2 - 20) * Cs
            PtArr1X = BW - SX
            PtArr1Y = Le_Y2 + SY
            PtArr2X = PtArr1X - Hook1X
            PtArr2Y = PtArr1Y + Hook1Y
            If FanXang(PtArr1, New Autodesk.AutoCAD.DatabaseServices.Line(New Point3d(PtArr1X, PtArr1Y, 0), New Point3d(PtArr2X, PtArr2Y, 0))) Then
                WgArrow1 = True
            End If
            PtArr1X = PtArr1X + LenX
            PtArr1Y = PtArr1Y + LenY
            PtArr2X = PtArr2X + LenX
            PtArr2Y = PtArr2Y + LenY
            If FanXang(PtArr1, New Autodesk.AutoCAD.DatabaseServices.Line(New Point3d(PtArr1X, PtArr1Y, 0), New Point3d(PtArr2X, PtArr2Y, 0))) Then
                WgArrow2 = True
            End If
            PtArr1X = BW + SX
            PtArr1Y = Le_Y2 - SY
            PtArr2X = PtArr1X + Hook1X
            PtArr2Y = PtArr1Y - Hook1Y
            If FanXang(PtArr1, New Autodesk.AutoCAD.DatabaseServices.Line(New Point3d(PtArr1X, PtArr1Y, 0), New Point3d(PtArr2X, PtArr2Y, 0))) Then
                WgArrow3 = True
            End If
            PtArr1X = PtArr1X + LenX
            PtArr1Y = PtArr1Y + LenY
            PtArr2X = PtArr2X + LenX
            PtArr2Y = PtArr2Y + LenY
            If FanXang(PtArr1, New Autodesk.AutoCAD.DatabaseServices.Line(New Point3d(PtArr1X, PtArr1Y, 0), New Point3d(PtArr2X, PtArr2Y, 0))) Then
                WgArrow4 = True
            End If


        End Using
        ' A flag left False means a line was crossed at that end, so the hook keeps the default
        ' shape.
        Return {WgArrow1, WgArrow2, WgArrow3, WgArrow4}


    End Function
    ''' <summary>
    ''' Returns True when L intersects none of the entities in ES, including when ES is empty. The
    ''' first entity that shares a point with L makes it return False.
    ''' </summary>
    Private Shared Function FanXang(ES As List(Of Entity), L As Autodesk.AutoCAD.DatabaseServices.Line) As Object
        Dim NewPt1 As Point3dCollection
        For Each e As Entity In ES
            NewPt1 = New Point3dCollection
            ' IntersectWith is looked up by reflection, once per entity. The overload whose last
            ' two parameters are Long is tried first, then the Integer one, so the call binds to
            ' whichever overload the loaded API provides.
            Dim myMethodInfo As System.Reflection.MethodInfo = L.GetType().GetMethod("IntersectWith", {GetType(Entity), GetType(Intersect), GetType(Point3dCollection), GetType(Long), GetType(Long)})
            If myMethodInfo Is Nothing Then
                myMethodInfo = L.GetType().GetMethod("IntersectWith", {GetType(Entity), GetType(Intersect), GetType(Point3dCollection), GetType(Integer), GetType(Integer)})
            End If
            ' Intersect.OnBothOperands counts only points that lie on both the probe segment and
            ' the entity, not on their extensions.
            myMethodInfo.Invoke(L, {e, Intersect.OnBothOperands, NewPt1, 0, 0})
            If NewPt1.Count > 0 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Gathers LINE and LWPOLYLINE entities crossing a window around the two points, skipping
    ''' entities tagged by this program. An axis span under 5000 is widened by 2500 on both sides;
    ''' for example, (0,0) and (3000,0) give the window (-2500,-2500)-(5500,2500). A failed
    ''' selection returns an empty list, so every probe then reports no obstacle.
    ''' </summary>
    Private Shared Function GetBoxObj(ByVal acTrans As Transaction, p1 As Double(), p2 As Double()) As List(Of Entity)
        Dim MyObj As New List(Of Entity)
        Dim X1 As Double = Math.Min(p1(0), p2(0)), Y1 As Double = Math.Min(p1(1), p2(1)), X2 As Double = Math.Max(p1(0), p2(0)), Y2 As Double = Math.Max(p1(1), p2(1))
        If X2 - X1 < 5000 Then
            X1 -= 2500
            X2 += 2500
        End If
        If Y2 - Y1 < 5000 Then
            Y1 -= 2500
            Y2 += 2500
        End If
        Dim Box1 As Point3d = New Point3d(X1, Y1, 0), Box2 As Point3d = New Point3d(X2, Y2, 0)
        ' The <or ... or> pair makes the filter accept either entity type.
        Dim valTypCode(3) As TypedValue
        valTypCode(0) = New TypedValue(DxfCode.Operator, "<or")
        valTypCode(1) = New TypedValue(DxfCode.Start, "LINE")
        valTypCode(2) = New TypedValue(DxfCode.Start, "LWPOLYLINE")
        valTypCode(3) = New TypedValue(DxfCode.Operator, "or>")
        Dim selFIlFter As SelectionFilter = New SelectionFilter(valTypCode)
        Dim Pr As PromptSelectionResult = 文档.Editor.SelectCrossingWindow(Box1, Box2, selFIlFter)
        Dim SSets As SelectionSet = Pr.Value
        If Pr.Status = PromptStatus.OK Then
            For Each SSobj As SelectedObject In SSets
                If Not IsDBNull(SSobj) Then
                    Dim DBObj As Entity = acTrans.GetObject(SSobj.ObjectId, OpenMode.ForRead)
                    ' Entities carrying fenvilix xdata are this program's own walls and bars. They
                    ' are left out so they never count as obstacles for hook detection.
                    Dim rb As ResultBuffer = DBObj.GetXDataForApplication("fenvilix")
                    If rb Is Nothing Then
                        MyObj.Add(DBObj)
                    End If
                End If
            Next
        End If
        Return MyObj
    End Function

    ''' <summary>
    ''' Adds an invisible 0.1-high attribute whose tag and prompt are both Name. Value is a String
    ''' parameter, so numeric arguments such as Ang arrive converted to text.
    ''' </summary>
    Private Shared Sub AddAttribute(ByVal block As Object,
                                    ByVal Pt() As Double,
                                    ByVal Layer As String,
                                    ByVal Name As String,
                                    ByVal Value As String)
        With block.AddAttribute(0.1, Nothing, Name, Pt, Name, Value)
            .Layer = Layer
            .Invisible = True
        End With
    End Sub
    Private Shared Sub SetWallData()
        ' The Lisp registers the fenvilix app and appends a -3 xdata group holding (1070 . 1) to
        ' the last entity. Vertical bars from SetData carry 1070 = 2 instead, and the export
        ' branches on that value.
        Dim Mso As String = "(Setq roomnam (Entget (Entlast))) (Regapp ""fenvilix"")" & vbCr
        Mso += "(Setq xdata (List (Append (List -3)" & vbCr
        Mso += "(List(Append (List ""fenvilix"")" & vbCr
        Mso += "(List (Cons 1070 1))" & vbCr
        Mso += ")))))(Setq newent (Append roomnam xdata))(Entmod newent)(princ)"
        Command(Mso)
    End Sub

#Region "------------------------------墙水立筋----------根据遍历画立筋,转换到CAD时,应为E计算_墙水立筋---------------------------根据遍历画立筋,转换到CAD时,应为E计算_墙水立筋"

    ''' <summary>
    ''' Places vertical-bar lines one after another until a pick is cancelled.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("AddNewWall")> _
    Public Sub AddLine()
        AddLayer("E计算_墙水立筋")
        Dim SetWG As Boolean = True
        Do While SetWG
            SetWG = 放置立筋()
        Loop
    End Sub

    ''' <summary>
    ''' Picks two ends, draws a line on E计算_墙水立筋 in model space and tags it through SetData inside
    ''' the same transaction. Returns False, which ends the loop, when either pick returns Nothing.
    ''' </summary>
    Private Function 放置立筋() As Boolean
        Dim thepoint = COM_GetPoint("拾取墙端点")
        ' The second prompt is issued even when the first pick was cancelled; the check below
        ' covers both cases.
        Dim thenewPt = COM_GetPoint(thepoint, "拾取墙端点")
        Dim startPoint, EndPoint As Point3d
        Dim myLine As Autodesk.AutoCAD.DatabaseServices.Line
        Dim LineID As ObjectId
        If Not thepoint Is Nothing And Not thenewPt Is Nothing Then
            startPoint = New Point3d(thepoint(0), thepoint(1), 0)
            EndPoint = New Point3d(thenewPt(0), thenewPt(1), 0)
            Using trans As Autodesk.AutoCAD.DatabaseServices.Transaction = 数据库.TransactionManager.StartTransaction
                Dim myBlockTable As BlockTable = trans.GetObject(数据库.BlockTableId, OpenMode.ForRead)
                Dim myModelSpace As BlockTableRecord = trans.GetObject(myBlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                myLine = New Autodesk.AutoCAD.DatabaseServices.Line(startPoint, EndPoint)

                ' Defaults are applied before the layer is set, so the explicit layer takes
                ' effect.
                myLine.SetDatabaseDefaults()
                myLine.Layer = "E计算_墙水立筋"
                LineID = myModelSpace.AppendEntity(myLine)
                trans.AddNewlyCreatedDBObject(myLine, True)
                ' The line is already appended to model space and added to the transaction, so SetData can open it by its ID.
                SetData(LineID)
                ' The commit also keeps the xdata and any registered-application record that
                ' SetData created.
                trans.Commit()
            End Using
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes this program's xdata onto the entity with the given ID. ObjectId.GetObject opens
    ''' objects through the database's top transaction, so a transaction must be active, as it is in
    ''' 放置立筋. The application name is registered first if it is missing, because xdata for an
    ''' unregistered application is rejected.
    ''' </summary>
    Public Sub SetData(ByVal ID As ObjectId)
        Dim db As Database = ID.Database
        Dim Regapps As RegAppTable = db.RegAppTableId.GetObject(OpenMode.ForWrite)
        If Not Regapps.Has("fenvilix") Then
            Dim MyAppItem As New RegAppTableRecord()
            MyAppItem.Name = "fenvilix"
            Regapps.Add(MyAppItem)
            db.TransactionManager.AddNewlyCreatedDBObject(MyAppItem, True)
        End If

        Dim acEnt As DBObject
        acEnt = ID.GetObject(OpenMode.ForWrite)

        ' Item order matters: the export reads rb(1), so the 1070 value must come directly after
        ' the 1001 application name. Here 1070 is 2, and 1071 holds QB as a 32-bit integer.
        Dim rb As New ResultBuffer()
        rb.Add(New TypedValue(1001, "fenvilix"))
        rb.Add(New TypedValue(1070, 2))
        rb.Add(New TypedValue(1071, 设置.QB))
        ' The remaining settings travel as one 1000 string of tag pairs in the fixed order 立, 拉,
        ' 上, 下.
        Dim Tp As String = "<立>" & 设置.VJi & "</立>"
        Tp += "<拉>" & 设置.LAg & "</拉>"
        Tp += "<上>" & 设置.Tdata & "</上>"
        Tp += "<下>" & 设置.Bdata & "</下>"
        rb.Add(New TypedValue(1000, Tp))
        ' Assigning XData replaces this entity's fenvilix group with this buffer.
        acEnt.XData = rb
        ' The table was opened for write only to register the application.
        Regapps.DowngradeOpen()
    End Sub

#End Region

    '选择要导出的墙
    <Autodesk.AutoCAD.Runtime.CommandMethod("SelectObjectsOnscreenx")> _
    Public Sub 选择要导出的墙()
        ' Bars that no wall claims stay in MyStandDatas and are exported as a separate group.
        Dim MyStandDatas As New List(Of StandData)
        Dim MyDatas As New List(Of 墙数据结构)
        Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
            Dim SelectTypes(0) As TypedValue
            ' The filter only passes entities that carry fenvilix xdata, so rb exists for every
            ' selected object.
            SelectTypes(0) = New TypedValue(DxfCode.ExtendedDataRegAppName, "fenvilix")
            Dim SelectFilters As New SelectionFilter(SelectTypes)
            Dim promptResult As PromptSelectionResult = 文档.Editor.GetSelection(SelectFilters)
            If promptResult.Status = PromptStatus.OK Then
                Dim SSets As SelectionSet = promptResult.Value
                For Each SSobj As SelectedObject In SSets
                    If Not IsDBNull(SSobj) Then
                        Dim DBObj As Entity = trans.GetObject(SSobj.ObjectId, OpenMode.ForRead)
                        Dim rb As ResultBuffer = DBObj.GetXDataForApplication("fenvilix")
                        If Not IsDBNull(DBObj) Then
                            ' rb(0) is the 1001 application name and rb(1) is the 1070 marker: 1
                            ' for wall blocks tagged by SetWallData, 2 for lines tagged by
                            ' SetData. Any other combination of entity type and marker is ignored.
                            If TypeOf DBObj Is BlockReference And rb(1).Value = 1 Then
                                Dim BR As BlockReference = DBObj '墙数据
                                MyDatas.Add(New 墙数据结构(BR, trans))
                            ElseIf TypeOf DBObj Is Autodesk.AutoCAD.DatabaseServices.Line And rb(1).Value = 2 Then
                                Dim SD As Autodesk.AutoCAD.DatabaseServices.Line = DBObj '上接/下插钢筋数据
                                MyStandDatas.Add(New StandData(SD))
                            End If
                        End If
                    End If
                Next
                ' The commit happens only after a successful selection; otherwise the read-only
                ' transaction is simply disposed.
                trans.Commit()
            End If
        End Using

        If MyStandDatas.Count > 0 Then
            ' Iterating backwards lets RemoveAt drop a claimed bar without shifting the bars still
            ' to be visited. Each bar goes to the first wall whose AddStandData accepts it.
            For i As Integer = MyStandDatas.Count - 1 To 0 Step -1
                For j As Integer = 0 To MyDatas.Count - 1
                    Dim MyData As 墙数据结构 = MyDatas(j)
                    If MyData.AddStandData(MyStandDatas(i)) Then
                        MyStandDatas.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next
        End If

        Dim Dlg As New 墙输出
        If Dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim MyDictionary As New Dictionary(Of String, List(Of Object))
            For i As Integer = 0 To MyDatas.Count - 1
                Dim MyData As 墙数据结构 = MyDatas(i)
                ' RowData returns a pair: item 0 is the grouping key and item 1 is the list of
                ' rows. The dialog's hook cover length is doubled before it is passed, and rows
                ' from walls with equal keys are merged into one list.
                Dim MyValues As Object = MyData.RowData(Dlg.HookCoverLength * 2, Dlg.IsTopRebarOutput, Dlg.LapLength, Dlg.MaterialLength, Dlg.HorizontalBarCount)
                Dim key As String = MyValues(0)
                Dim MyList As List(Of Object) = MyValues(1)
                If MyDictionary.ContainsKey(key) Then
                    MyDictionary(key).AddRange(MyList)
                Else
                    MyDictionary.Add(key, MyList)
                End If
            Next
            ' Unclaimed bars contribute either their top or their bottom data, following the
            ' dialog's top-rebar choice, under the fixed key 其它插筋.
            If MyStandDatas.Count > 0 Then
                Dim L As New List(Of Object)
                For i As Integer = 0 To MyStandDatas.Count - 1
                    If Dlg.IsTopRebarOutput Then
                        L.AddRange(MyStandDatas(i).上接数据)
                    Else
                        L.AddRange(MyStandDatas(i).下插数据)
                    End If
                Next
                MyDictionary.Add("其它插筋", L)
            End If
            If MyDictionary.Count > 0 Then
                Dim Paras As New List(Of Object)
                For i As Integer = 0 To MyDictionary.Count - 1
                    Paras.Add({MyDictionary.Keys(i), MyDictionary.Values(i)})
                Next
                ' Groups are packed as {key, rows} arrays and sorted in descending order by 构件号排序.
                ' GetComponent then appends each group's output to al.
                Dim ordered As IEnumerable(Of Object) = Paras.OrderByDescending(Function(u) u, New 构件号排序())
                Dim al As New ArrayList
                For Each a In ordered
                    Tomato.GetComponent(a, al, False)
                Next
                ' Nothing is written when no group produced output, but Beep still sounds whenever
                ' at least one group existed.
                If al.Count > 0 Then
                    WriteArrayList(al)
                End If
                Beep()
            End If
        End If
    End Sub

    '弯钩反向命令
    <Autodesk.AutoCAD.Runtime.CommandMethod("QiangLineToolCoomA")> _
    Public Shared Sub 弯钩反向()
        ' Flips one hook per pick by mirroring its tip across the main run of a bar inside the
        ' picked block's definition. Returning True keeps the loop going, so a pick on an untagged
        ' entity or a non-block is skipped silently; only a cancelled pick ends the command.
        Dim FlipHook = Function() As Boolean
                           '遍历钢筋数据
                           Dim PE As PromptEntityResult = GetEntity(vbLf & "选择钢筋端部", {GetType(Autodesk.AutoCAD.DatabaseServices.Line), GetType(BlockReference)})
                           Dim MyPt As Point3d
                           If Not PE Is Nothing Then
                               MyPt = PE.PickedPoint '自定义修剪起始点
                           Else
                               Return False
                           End If
                           Using trans As Transaction = 数据库.TransactionManager.StartTransaction()
                               Dim DBObj As BlockReference = TryCast(trans.GetObject(PE.ObjectId, OpenMode.ForRead), BlockReference)
                               If DBObj Is Nothing Then Return True
                               Dim rb As ResultBuffer = DBObj.GetXDataForApplication("fenvilix")
                               If rb Is Nothing Then Return True
                               Dim BlockPtx As Point3d
                               BlockPtx = DBObj.Position
                               ' The pick is converted to definition coordinates by subtracting
                               ' only the insert point. This fits blocks from 墙布置_To, which are
                               ' inserted at scale 1 and rotation 0.
                               MyPt = New Point3d(MyPt.X - BlockPtx.X, MyPt.Y - BlockPtx.Y, 0)
                               Dim blockTableRecord As BlockTableRecord
                               blockTableRecord = trans.GetObject(DBObj.BlockTableRecord, OpenMode.ForRead)
                               Dim myEnum As BlockTableRecordEnumerator = blockTableRecord.GetEnumerator()
                               ' Max_Y is never raised, so any segment within 200 of the pick
                               ' replaces the previous match. The last qualifying segment of the
                               ' last qualifying polyline wins.
                               Dim TheBoundary As Polyline = Nothing, Max_Y As Double = -1, PtIndex As Integer = 0
                               While myEnum.MoveNext
                                   Dim CurrentEnt As DBObject = trans.GetObject(myEnum.Current, OpenMode.ForRead)
                                   If TypeOf CurrentEnt Is Polyline Then
                                       Dim Pline As Polyline = CurrentEnt
                                       Dim I As Integer = 0
                                       ' Segments 0, 1 and 2 are tested: the start hook, the main
                                       ' run and the end hook. Every polyline in the definition
                                       ' must therefore have at least four vertices, as 墙布置_To
                                       ' draws them.
                                       Do
                                           Dim SegLine As New X_LineD(Pline.GetPoint2dAt(I), Pline.GetPoint2dAt(I + 1))
                                           Dim ThePick = SegLine.RecentlyPt(MyPt)
                                           ' A segment counts only when the point from RecentlyPt
                                           ' lies on it and is within 200 of the pick.
                                           If SegLine.Contains(ThePick) Then
                                               Dim L As Double = New X_LineD(MyPt, ThePick).Length
                                               If L > Max_Y And L < 200 Then
                                                   TheBoundary = Pline
                                                   Dim ThisIndex As Integer = I
                                                   ' A pick on the main run is assigned to the nearer
                                                   ' end. Closer to vertex 1 means the start hook (0);
                                                   ' otherwise it is the end hook (2).
                                                   If I = 1 Then
                                                       If New X_LineD(Pline.GetPoint2dAt(1), ThePick).Length < New X_LineD(Pline.GetPoint2dAt(2), ThePick).Length Then
                                                           ThisIndex = 0
                                                       Else
                                                           ThisIndex = 2
                                                       End If
                                                   End If
                                                   PtIndex = ThisIndex
                                               End If
                                           End If
                                           I += 1
                                       Loop While I <= 2
                                   End If
                               End While

                               If Not TheBoundary Is Nothing Then '端点判断完成，并且是多段线
                                   Dim EST, EST1, EST2, EST3 As Point2d
                                   EST = TheBoundary.GetPoint2dAt(0)
                                   EST1 = TheBoundary.GetPoint2dAt(1)
                                   EST2 = TheBoundary.GetPoint2dAt(2)
                                   EST3 = TheBoundary.GetPoint2dAt(3)
                                   ' Opening the polyline for write edits the anonymous
                                   ' definition, which only this wall uses.
                                   TheBoundary.UpgradeOpen()
                                   If PtIndex = 0 Then
                                       ' The start tip is mirrored across the line through
                                       ' vertices 1 and 2. If MirrorPt reflects, (100,150) on a
                                       ' run at y=300 becomes (100,450), the shape 墙布置_To draws
                                       ' for a set hook flag; a second flip brings it back.
                                       TheBoundary.SetPointAt(0, New X_LineD(EST1, EST2).MirrorPt(EST))
                                   Else
                                       TheBoundary.SetPointAt(3, New X_LineD(EST2, EST1).MirrorPt(EST3))
                                   End If

                                   DBObj.UpgradeOpen()
                                   ' A zero displacement leaves the reference where it is. It is
                                   ' applied with the reference open for write after the
                                   ' definition edit, so the reference is modified along with its
                                   ' definition.
                                   DBObj.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, 0)))

                               End If

                               trans.Commit()
                           End Using
                           Return True
                       End Function
        ' The loop body is empty. Each call of FlipHook handles one pick, and the loop stops at
        ' its first False.
        Do
        Loop While FlipHook.Invoke()
    End Sub
    ''' <summary>
    ''' Asks once for a hook text. Then, for each picked wall block, it sets the label of the nearer
    ''' hook to that text and redraws the hook tip when needed.
    ''' </summary>
    <Autodesk.AutoCAD.Runtime.CommandMethod("SteelQiangWangou")>
    Public Shared Sub 设置弯钩()
        Dim PickHook = Function() As Boolean
                           Dim PE As PromptEntityResult = GetEntity(vbLf & "选择钢筋端部", {GetType(BlockReference)})
                           If PE Is Nothing Then
                               Return False
                           End If
                           Using MyTrans As Transaction = 数据库.TransactionManager.StartTransaction()
                               Dim MyBlock As BlockReference = MyTrans.GetObject(PE.ObjectId, OpenMode.ForRead)
                               Dim rb As ResultBuffer = MyBlock.GetXDataForApplication("fenvilix")
                               If rb Is Nothing Then
                                   Return True
                               End If
                               ' J selects the label pair: 0 for the first polyline in the
                               ' definition (钩长1 and 钩长2) and 2 for any other (钩长3 and 钩长4).
                               ' Linecall captures J itself, so the value set after the search is
                               ' the one it uses.
                               Dim J As Integer = 0
                               Dim Linecall = Sub(i As Integer)
                                                  Dim TXT As String = "钩长" + CStr(i + J)
                                                  Dim Atts As AttributeCollection = MyBlock.AttributeCollection
                                                  For Each CurObj As ObjectId In Atts
                                                      Dim AttDef As AttributeReference = MyTrans.GetObject(CurObj, OpenMode.ForRead)
                                                      If AttDef.Tag = TXT Then
                                                          AttDef.UpgradeOpen()

                                                          ' The text "0" clears and hides the label instead of
                                                          ' writing a zero.
                                                          If WgText = "0" Then
                                                              AttDef.TextString = ""
                                                              AttDef.Invisible = True
                                                          Else
                                                              AttDef.TextString = WgText
                                                              AttDef.Invisible = False
                                                          End If
                                                          Exit For
                                                      End If
                                                  Next
                                              End Sub

                               Dim MyPt As Point3d
                               MyPt = PE.PickedPoint '自定义修剪起始点
                               Dim BlockPtx As Point3d
                               BlockPtx = MyBlock.Position
                               MyPt = New Point3d(MyPt.X - BlockPtx.X, MyPt.Y - BlockPtx.Y, 0)
                               Dim blockTableRecord As BlockTableRecord
                               blockTableRecord = MyTrans.GetObject(MyBlock.BlockTableRecord, OpenMode.ForRead)
                               Dim myEnum As BlockTableRecordEnumerator = blockTableRecord.GetEnumerator()
                               ' The segment search works as in 弯钩反向, with the same 200 limit and
                               ' the same last-match rule.
                               Dim TheBoundary As Polyline = Nothing, Max_Y As Double = -1, PtIndex As Integer = 0
                               Dim CurrentPL As Polyline = Nothing
                               While myEnum.MoveNext
                                   Dim CurrentEnt As DBObject = MyTrans.GetObject(myEnum.Current, OpenMode.ForRead)
                                   If TypeOf CurrentEnt Is Polyline Then
                                       Dim Pline As Polyline = CurrentEnt
                                       ' CurrentPL remembers the first polyline the enumerator
                                       ' yields; comparing against it below tells the two bars
                                       ' apart.
                                       If CurrentPL Is Nothing Then CurrentPL = Pline
                                       Dim I As Integer = 0
                                       Do
                                           Dim SegLine As New X_LineD(Pline.GetPoint2dAt(I), Pline.GetPoint2dAt(I + 1))
                                           Dim ThePick = SegLine.RecentlyPt(MyPt)
                                           If SegLine.Contains(ThePick) Then
                                               Dim L As Double = New X_LineD(MyPt, ThePick).Length
                                               If L > Max_Y And L < 200 Then
                                                   TheBoundary = Pline
                                                   Dim ThisIndex As Integer = I
                                                   If I = 1 Then
                                                       If New X_LineD(Pline.GetPoint2dAt(1), ThePick).Length < New X_LineD(Pline.GetPoint2dAt(2), ThePick).Length Then
                                                           ThisIndex = 0
                                                       Else
                                                           ThisIndex = 2
                                                       End If
                                                   End If
                                                   PtIndex = ThisIndex
                                               End If
                                           End If
                                           I += 1
                                       Loop While I <= 2
                                   End If
                               End While
                               If Not TheBoundary Is Nothing Then
                                   If Not TheBoundary.Equals(CurrentPL) Then J = 2
                                   Dim EST, EST1, EST2, EST3 As Point2d
                                   EST = TheBoundary.GetPoint2dAt(0)
                                   EST1 = TheBoundary.GetPoint2dAt(1)
                                   EST2 = TheBoundary.GetPoint2dAt(2)
                                   EST3 = TheBoundary.GetPoint2dAt(3)
                                   TheBoundary.UpgradeOpen()
                                   '获得块与钢筋的位置关系

                                   If PtIndex = 0 Then
                                       '先判断WgText如果是0就取消钢筋连线，只获取编号，然后执行Linecall.Invoke(i)，给块赋值
                                       If WgText = "0" Then
                                           ' With text 0, the tip is moved onto the corner,
                                           ' leaving a hook of zero length.
                                           TheBoundary.SetPointAt(0, EST1)
                                       Else
                                           Dim MyLine, NewLine As X_LineD
                                           MyLine = New X_LineD(EST, EST1)
                                           ' A hook shorter than 50, such as one collapsed by a 0
                                           ' entry, is rebuilt 150 long. A longer hook keeps its
                                           ' geometry, and only its label changes.
                                           If MyLine.Length < 50 Then
                                               NewLine = New X_LineD(EST1, EST2)
                                               Dim Data_New As New CalSteelLine.Data(NewLine)
                                               ' The new tip is the corner shifted 150 along
                                               ' (SinAngle, -CosAngle) of the main run, negated for
                                               ' the second bar. If these are the run's sine and
                                               ' cosine, a left bar at Ang 0 gets its tip 150 below
                                               ' the corner, back toward the centerline, as 墙布置_To
                                               ' first draws it.
                                               Dim xMove_New = Data_New.SinAngle * 150 * If(J = 0, 1, -1)
                                               Dim yMove_New = Data_New.CosAngle * 150 * If(J = 0, 1, -1)
                                               TheBoundary.SetPointAt(0, New Point2d(EST1.X + xMove_New, EST1.Y - yMove_New))
                                           End If
                                       End If

                                       ' Start hooks update 钩长1 or 钩长3, depending on J.
                                       Linecall.Invoke(1)
                                   Else
                                       '先判断WgText如果是0就取消钢筋连线，只获取编号，然后执行Linecall.Invoke(i)，给块赋值
                                       If WgText = "0" Then
                                           TheBoundary.SetPointAt(3, EST2)
                                       Else

                                           Dim MyLine, NewLine As X_LineD
                                           MyLine = New X_LineD(EST2, EST3)
                                           If MyLine.Length < 50 Then
                                               NewLine = New X_LineD(EST1, EST2)
                                               Dim Data_New As New CalSteelLine.Data(NewLine)
                                               Dim xMove_New = Data_New.SinAngle * 150 * If(J = 0, 1, -1)
                                               Dim yMove_New = Data_New.CosAngle * 150 * If(J = 0, 1, -1)
                                               TheBoundary.SetPointAt(3, New Point2d(EST2.X + xMove_New, EST2.Y - yMove_New))
                                           End If
                                       End If
                                       ' End hooks update 钩长2 or 钩长4, depending on J.
                                       Linecall.Invoke(2)
                                   End If

                                   MyBlock.UpgradeOpen()
                                   MyBlock.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, 0)))
                               End If
                               MyTrans.Commit()
                           End Using
                           Return True
                       End Function
        Dim PSO As New PromptStringOptions(vbLf & "输入弯钩长度：")
        PSO.DefaultValue = WgText
        Dim PR As PromptResult = 文档.Editor.GetString(PSO)
        If PR.Status = PromptStatus.OK Then
            Dim HookText As String = PR.StringResult
            ' The entered text is passed to NumEval.Deformation before it is kept as WgText, which
            ' also becomes the default for the next run.
            NumEval.Deformation(HookText)
            WgText = HookText
            Do
            Loop While PickHook.Invoke()
        End If
    End Sub

    ''' <summary>
    ''' Lengthens one end of a bar inside the block's definition by YANSCC along the main run, or
    ''' shortens it when YANSCC is negative. The hook moves with the end, so its length and side are
    ''' kept. The caller supplies an open transaction and must commit it. kP is a world point,
    ''' converted to definition coordinates by subtracting the insert point.
    ''' </summary>
    Public Shared Sub 延伸(trans As Transaction, Block As BlockReference, kP As Point3d, YANSCC As Integer)
        Dim BlockPt As Point3d = Block.Position
        kP = New Point3d(kP.X - BlockPt.X, kP.Y - BlockPt.Y, 0)
        Dim BlockRecord As BlockTableRecord = trans.GetObject(Block.BlockTableRecord, OpenMode.ForRead)
        Dim TheBoundary As Polyline
        Dim PtIndex As Integer
        Dim myEnum As BlockTableRecordEnumerator = BlockRecord.GetEnumerator()
        TheBoundary = Nothing
        Dim Max_Y As Double = -1
        PtIndex = 0
        Dim CurrentPL As Polyline = Nothing
        While myEnum.MoveNext
            Dim CurrentEnt As DBObject = trans.GetObject(myEnum.Current, OpenMode.ForRead)
            If TypeOf CurrentEnt Is Polyline Then
                Dim Pline As Polyline = CurrentEnt
                If CurrentPL Is Nothing Then CurrentPL = Pline
                Dim I As Integer = 0
                Do
                    Dim SegLine As New X_LineD(Pline.GetPoint2dAt(I), Pline.GetPoint2dAt(I + 1))
                    Dim ThePick As Point3d = SegLine.RecentlyPt(kP)
                    If SegLine.Contains(ThePick) Then
                        Dim L As Double = New X_LineD(kP, ThePick).Length
                        If L > Max_Y And L < 200 Then
                            TheBoundary = Pline
                            ' Unlike the hook commands, every matched segment is assigned to its
                            ' nearer corner: closer to vertex 1 gives the start (0), otherwise the
                            ' end (1).
                            If New X_LineD(Pline.GetPoint2dAt(1), ThePick).Length < New X_LineD(Pline.GetPoint2dAt(2), ThePick).Length Then
                                PtIndex = 0
                            Else
                                PtIndex = 1
                            End If
                        End If
                    End If
                    I += 1
                Loop While I <= 2
            End If
        End While
        If Not TheBoundary Is Nothing Then
            Dim EST, EST1, EST2, EST3 As Point2d
            EST = TheBoundary.GetPoint2dAt(0)
            EST1 = TheBoundary.GetPoint2dAt(1)
            EST2 = TheBoundary.GetPoint2dAt(2)
            EST3 = TheBoundary.GetPoint2dAt(3)
            TheBoundary.UpgradeOpen()
            ' IsFirst records whether the first enumerated polyline was hit. It is passed to
            ' MoveBlockText together with the start or end flag and the new run length.
            Dim IsFirst As Boolean = TheBoundary.Equals(CurrentPL)
            If PtIndex = 0 Then
                Dim Data_New As New CalSteelLine.Data(New X_LineD(EST1, EST2))
                ' Example, if CosAngle and SinAngle are the run's cosine and sine and SP is its
                ' start: a run from (100,300) to (3100,300) with YANSCC 200 moves the corner to
                ' (-100,300). It also moves the tip from (100,150) to (-100,150) and passes 3200
                ' as the new length.
                Dim xMove As Double = Data_New.CosAngle * YANSCC
                Dim yMove As Double = Data_New.SinAngle * YANSCC
                Dim NewX As Double = Data_New.SP.X - xMove
                Dim NewY As Double = Data_New.SP.Y - yMove
                TheBoundary.SetPointAt(1, New Point2d(NewX, NewY))
                CalSteelLine.MoveBlockText(Block, -xMove, -yMove, CInt(New X_LineD(New Point2d(NewX, NewY), EST2).Length), IsFirst, True, trans)
                NewX = EST.X - Data_New.CosAngle * YANSCC
                NewY = EST.Y - Data_New.SinAngle * YANSCC
                TheBoundary.SetPointAt(0, New Point2d(NewX, NewY))
                Block.UpgradeOpen()
                Block.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, 0)))
            Else
                ' The end side applies the same shift forward from EP, moving vertices 2 and 3
                ' instead.
                Dim Data_New As New CalSteelLine.Data(New X_LineD(EST1, EST2))
                Dim xMove As Double = Data_New.CosAngle * YANSCC
                Dim yMove As Double = Data_New.SinAngle * YANSCC
                Dim NewX As Double = Data_New.EP.X + xMove
                Dim NewY As Double = Data_New.EP.Y + yMove
                TheBoundary.SetPointAt(2, New Point2d(NewX, NewY))
                CalSteelLine.MoveBlockText(Block, xMove, yMove, CInt(New X_LineD(EST1, New Point2d(NewX, NewY)).Length), IsFirst, False, trans)
                NewX = EST3.X + Data_New.CosAngle * YANSCC
                NewY = EST3.Y + Data_New.SinAngle * YANSCC
                TheBoundary.SetPointAt(3, New Point2d(NewX, NewY))
                Block.UpgradeOpen()
                Block.TransformBy(Matrix3d.Displacement(New Vector3d(0, 0, 0)))
            End If
        End If
    End Sub
End Class
