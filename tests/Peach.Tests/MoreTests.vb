Imports System.Windows.Forms
Imports Peach

Public Class MoreTests
    ''' <summary>
    ''' Unlike the helper in BarTests, this only appends the line and returns nothing.
    ''' </summary>
    Shared Sub L(x1#, y1#, x2#, y2#)
        Db.ModelSpace.AppendEntity(New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0)))
    End Sub
    Shared Function Bars() As List(Of Line)
        ' Any line carrying XD counts here, whatever its kind, so slab, grid and stirrup lines are
        ' all included.
        Return All(Of Line)().Where(Function(x) XD(x) IsNot Nothing).ToList
    End Function

    ''' <summary>The bar tools open with the slab spec set, over a grid of 200 wide supports whose right one starts at x.</summary>
    Shared Sub SlabOnSupports(x0 As Integer)
        ' The window and the cancel are given to Start before the tool form opens.
        Start("window -500,-500 7000,5000", "cancel")
        Host.Run("AddGangJingTooLForm")
        平板计算.板属性.规格间距 = "C8@200 C10@150"
        平板计算.板属性.底筋锚入 = "W/2"
        ' Vertical edges at 0, 200, x0 and x0 + 200 make two supports 200 wide, with a clear span
        ' of x0 − 200 between them; the horizontal edges at 0, 200, 4000 and 4200 leave 3800
        ' between.
        For Each x In {0, 200, x0, x0 + 200} : L(x, -200, x, 4400) : Next
        For Each y In {0, 200, 4000, 4200} : L(-200, y, 6400, y) : Next
    End Sub

    <Fact>
    Public Sub SlabBottomBarsFromTheSupportGrid()
        SlabOnSupports(6000)
        ' The first form whose title starts with 钢筋计算工具 holds a TabControl as its first control,
        ' and tab 2 carries the slab panel whose Button1 lays the bars.
        Dim tabs = CType(Application.OpenForms.Cast(Of Form).First(Function(f) f.Text.StartsWith("钢筋计算工具")).Controls(0), TabControl)
        tabs.SelectedIndex = 2
        Dim slab = tabs.TabPages(2).Controls(0)
        CType(slab.Controls.Find("Button1", True)(0), Button).PerformClick()
        ' Sorted by angle, the horizontal bar comes first; the 3800 between the y supports at @200
        ' is 19 spaces and 20 bars, hence 20C8.
        Dim b = Bars().Where(Function(x) x.Layer = "E计算_板底筋").OrderBy(Function(x) x.Angle).ToList
        Assert.Equal(2, b.Count)
        Assert.Equal("20C8", XD(b(0))(2).Value)
        Assert.Equal("@150", XD(b(1))(3).Value)
    End Sub

    <Fact>
    Public Sub LeftAlignedBarTextIsBoxedWhereItStands()
        Start()
        Dim t As New DBText With {.Position = New Point3d(1000, 2000, 0), .Height = 250, .TextString = "[分布筋]4300-12C8@200"}
        t.XData = New ResultBuffer(New TypedValue(1001, "fenvilix"), New TypedValue(1070, 12))
        Db.ModelSpace.AppendEntity(t)
        ' The text box is drawn where the text stands and carries only the 4300-12 part of its
        ' string.
        Assert.Contains("draw text (1000,2000,0) h=250 ""4300-12""", Host.Dump())
    End Sub

    <Fact>
    Public Sub SlabBottomBarLengthRoundsAHalfStepUp()
        SlabOnSupports(6040)
        平板计算.板属性.底筋取整 = 100
        ' The rounding step is shared, so Finally puts it back to 0 even if the command throws.
        Try
            Host.Run("GangJingToolPinBanBuJingA")
        Finally
            平板计算.板属性.底筋取整 = 0
        End Try
        ' 5840 between the supports and 100 into each gives 6040, 60.4 steps: up to 6100.
        Dim b = Bars().Where(Function(x) x.Layer = "E计算_板底筋").OrderBy(Function(x) x.Angle).ToList
        ' The 3 compares to three decimal places, so 6100 must come out exactly after the
        ' half-step round-up.
        Assert.Equal(6100, b(0).Length, 3)
    End Sub

    <Fact>
    Public Sub RaftGridFromTheBoundaryThenCutByALine()
        ' Start gets a 20000 by 10000 boundary, then a cut line at x 5000 that overshoots it by
        ' 100 at each end.
        Start("point 0,0", "point 20000,0", "point 20000,10000", "point 0,10000", "cancel", "point 5000,-100", "point 5000,10100", "cancel")
        Dim p As New 基础构件面板
        Dim f As New Form : f.Controls.Add(p) : f.Show()
        CType(p.Controls.Find("ComboBox3", True)(0), ComboBox).SelectedIndex = 0
        CType(p.Controls.Find("Button1", True)(0), Button).PerformClick()
        Dim grid = Bars()
        ' Button1 must give exactly 150 grid lines, each marked with kind −11 as a Short.
        Assert.Equal(50 + 100, grid.Count)
        Assert.All(grid, Sub(x) Assert.Equal(CShort(-11), XD(x)(1).Value))
        CType(p.Controls.Find("Button2", True)(0), Button).PerformClick()
        ' Cutting along the line splits crossing grid lines, so the count can only grow.
        Assert.True(Bars().Count > grid.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub ScheduleExportAndBeamReport()
        ' The two windows are given for the two commands run after placing the bar.
        Start("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel", "window -1000,-1000 7000,1000", "window -1000,-1000 7000,1000")
        Host.Run("AddGangJingTooLForm")
        钢筋工具.设置.SpacingSpec = "C10@200" : 钢筋工具.设置.LeftHook = "150" : 钢筋工具.设置.RightHook = "150" : 钢筋工具.设置.Number = "B1+"
        Host.Run("GangJingToolZhiYuBuJing")
        Host.Run("GangJingTooLFormToolB")
        ' The schedule file must hold exactly one line: number B1, spec C10, hooks and length
        ' 150;6000;150, spacing @200 and count 6.
        Assert.Equal({"B1|1|C10|30101|150;6000;150|@200|6"}, IO.File.ReadAllLines(ScheduleFile))
        Dim d As New LangPolyline.LData(1)
        ' JiZong lines are separated by CRLF: name and section, stirrups, then the top and bottom
        ' bars split by a semicolon.
        d.JiZong = "KL1(1) 300x600" & Microsoft.VisualBasic.vbCrLf & "A8@100/200(2)" & Microsoft.VisualBasic.vbCrLf & "2C25;4C25"
        Dim report As String = BeamReport(1, d)
        Assert.Contains("本次计算1条梁", report)
        Assert.Contains("C25:", report)
        Assert.Contains("A8:", report)
    End Sub

    ''' <summary>A stirrup line (SteelLineToolCoomJ's xdata): spacings and dense-zone factor, section 300x300, no labels.</summary>
    Shared Sub Stirrups(y#, len#, sz As Point3d, mark$)
        Dim x As New Line(New Point3d(0, y, 0), New Point3d(len, y, 0))
        ' The xdata order is app name, kind 12, stirrup spec, stirrup size, mark, then four
        ' points: sz, the 300x300 section, a zero point and (0,0,2).
        x.XData = New ResultBuffer(New TypedValue(1001, "fenvilix"), New TypedValue(1070, 12), New TypedValue(1000, "A8@100/200"), New TypedValue(1000, "250x250"), New TypedValue(1000, mark),
                                   New TypedValue(1010, sz), New TypedValue(1010, New Point3d(300, 300, 0)), New TypedValue(1010, New Point3d(0, 0, 0)), New TypedValue(1010, New Point3d(0, 0, 2)))
        Db.ModelSpace.AppendEntity(x)
    End Sub

    <Fact>
    Public Sub StirrupsKeepTheEndCoverAndTheScheduleCountsThemAsDrawn()
        Start("window -1000,-1000 7000,3000")
        Host.Run("AddGangJingTooLForm")
        Stirrups(0, 980, New Point3d(100, 0, 0), "G1")
        Stirrups(1000, 800, New Point3d(100, 200, 1), "G2")
        Dim dump = Host.Dump()
        ' The last stirrup of the first line sits at 930, not at 950.
        Assert.Contains("draw line (930,150,0) (930,-150,0)", dump)
        Assert.DoesNotContain("draw line (950,150,0)", dump)
        Host.Run("GangJingTooLFormToolB")
        ' 800 cannot hold two dense zones of at least 500: all at 100, eight stirrups as drawn.
        Assert.Contains("G2|2|A8|74202|250;250||8", IO.File.ReadAllLines(ScheduleFile))
    End Sub

    ''' <summary>A beam polyline: spans (wide) of 6000 between supports (narrow) of 400, and its annotation.</summary>
    Shared Function Beam(ByVal spans As Integer, ByVal d As LangPolyline.LData) As Polyline
        Dim pl As New Polyline
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        For i = 0 To spans - 1
            ' Each span adds a width-300 vertex at 400 + 6400i and a width-0 vertex at 6400(i+1);
            ' for one span the vertices are 0, 400, 6400 and 6800, giving 400 supports around a
            ' 6000 span.
            pl.AddVertexAt(2 * i + 1, New Point2d(400 + 6400 * i, 0), 0, 300, 300)
            pl.AddVertexAt(2 * i + 2, New Point2d(6400 * (i + 1), 0), 0, 0, 0)
        Next
        ' The closing vertex adds the last 400 support after the final span.
        pl.AddVertexAt(2 * spans + 1, New Point2d(6400 * spans + 400, 0), 0, 0, 0)
        pl.XData = d.GetXData
        Db.ModelSpace.AppendEntity(pl)
        Return pl
    End Function

    ''' <summary>The beam steel report (LangFengXIToolSelOut) of Beam(spans, d): the text that holds its weights.</summary>
    Shared Function BeamReport(ByVal spans As Integer, ByVal d As LangPolyline.LData) As String
        Beam(spans, d)
        Dim report As String = Nothing
        ' OnDialog is set before the command runs, so the text is caught while the dialog is
        ' shown; report stays Nothing if no dialog appears or no control text contains Kg.
        OnDialog = Sub(f) report = f.Controls.Cast(Of Control).Select(Function(c) c.Text).FirstOrDefault(Function(t) t.Contains("Kg"))
        Host.Run("LangFengXIToolSelOut")
        Return report
    End Function

    <Fact>
    Public Sub BeamReportAnchorsBarsAndTakesEachTopBarOverTheMiddleSupport()
        Start("window -100,-500 14000,500")
        Dim d As New LangPolyline.LData(2)
        d.JiZong = "KL1(2) 300x600" & Microsoft.VisualBasic.vbCrLf & "C8@100/200(2)" & Microsoft.VisualBasic.vbCrLf & "2C25;3C25"
        d.TopRightTexts(0) = "4C25" : d.TopLeftTexts(1) = "4C25"
        Dim report As String = BeamReport(2, d)
        ' Anchorage 35d = 875, over the 400 end supports, so a bar ends there in 400+15d = 775; a third of a span 2000.
        ' Top: 2(775+2000) + 2·2000·2 + 4(2·2000+400) + 2(2000+775) = 36700; bottom: 2 spans of 3(6000+775+875)
        ' = 45900; 82.6 m of C25 at 25²·0.0062 kg = 320 kg.
        Assert.Contains("C25:320 Kg", report)
    End Sub

    <Fact>
    Public Sub BeamReportAnchorsBottomAndWaistBarsByTheirOwnMultiplierAtEachEnd()
        Start("window -100,-500 7000,500")
        Dim d As New LangPolyline.LData(1)
        d.JiZong = "L1(1) 300x600" & Microsoft.VisualBasic.vbCrLf & "C8@100/200(2)" & Microsoft.VisualBasic.vbCrLf & "G4C12" & Microsoft.VisualBasic.vbCrLf & "2C20;3C25"
        Dim report As String = BeamReport(1, d)
        ' An L beam anchors its bottom bars 12d (300), a G waist 15d (180); both fit in the 400 end supports,
        ' so each end is straight. Bottom 3(6000+2·300) = 19800 → 77 kg; waist 4(6000+2·180) = 25440 → 23 kg.
        Assert.Contains("C25:77 Kg", report)
        Assert.Contains("C12:23 Kg", report)
    End Sub

    <Fact>
    Public Sub BeamReportAddsTheHangerStirrupsToASingleSpacing()
        Start("window -100,-500 7000,500")
        Dim d As New LangPolyline.LData(1)
        d.JiZong = "KL1(1) 300x600" & Microsoft.VisualBasic.vbCrLf & "A8@100(2)" & Microsoft.VisualBasic.vbCrLf & "2C25;3C25"
        d.FujaS(0) = "3000,200,4C20"
        Dim report As String = BeamReport(1, d)
        ' 5900/100+1 = 60 stirrups and 3 at the hanger, each (300+600-80)·2+18·8 = 1784: 112.4 m of A8 → 45 kg.
        Assert.Contains("A8:45 Kg", report)
    End Sub

    <Fact>
    Public Sub PeditOfABeamWritesItsEditedLabel()
        ' The pick at 3000,0 lands on the span, so select takes the beam before pedit.
        Start("pick 3000,0")
        Dim d As New LangPolyline.LData(1)
        d.JiZong = "KL1(1) 300x600"
        Dim b = Beam(1, d)
        Host.Run("select")
        ' The handler edits TextBox1 and presses OK, and the edited label must then sit in the
        ' beam's entry 2.
        OnDialog = Sub(f)
                       f.Controls.Find("TextBox1", True)(0).Text = "KL2 300x700"
                       CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                   End Sub
        Host.Run("pedit")
        Assert.Contains("梁属性", Dialogs)
        Assert.Equal("KL2 300x700", XD(b)(2).Value)
    End Sub

    <Fact>
    Public Sub BeamEndGripsKeepTheSpanMarksAndAFlippedSpanLabelsItsFlag()
        ' Two grips are given: the end at 6800 moved right by 200, then the start at 0 moved left
        ' by 200; entry 9 must keep the span mark after each.
        Start("pick 6800,0", "int 9", "point 200,0", "pick 0,0", "int 0", "point -200,0")
        Dim d As New LangPolyline.LData(1)
        d.FujaS(0) = "3000,200,4C25"
        Dim b = Beam(1, d)
        Host.Run("grip")
        Assert.Equal("3000,200,4C25", XD(b)(9).Value)
        Host.Run("grip")
        Assert.Equal("3000,200,4C25", XD(b)(9).Value)
        ' Drawn right to left, the span flips; its mark label still starts at the flag's outer corner and is centred on the beam.
        Dim r As New Polyline
        r.AddVertexAt(0, New Point2d(6800, 0), 0, 0, 0)
        ' Reversed vertex order with the width on vertex 1 makes the span run from 6400 back to
        ' 400.
        r.AddVertexAt(1, New Point2d(6400, 0), 0, 300, 300)
        r.AddVertexAt(2, New Point2d(400, 0), 0, 0, 0)
        r.AddVertexAt(3, New Point2d(0, 0), 0, 0, 0)
        r.XData = d.GetXData
        Db.ModelSpace.AppendEntity(r)
        Dim dump = Host.Dump()
        Assert.Contains("(9810,130) (10010,130)", dump)
        Assert.Contains("text (9810,-75,0) h=150 ""4C25""", dump)
    End Sub

    <Fact>
    Public Sub PropertiesOfABarOpenItsDialogAndOkCommitsTheEdit()
        Start("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel", "pick 3000,0")
        Host.Run("AddGangJingTooLForm")
        钢筋工具.设置.SpacingSpec = "C10@200" : 钢筋工具.设置.LeftHook = "150" : 钢筋工具.设置.RightHook = "150"
        Host.Run("GangJingToolZhiYuBuJing")
        Host.Run("select")
        ' The handler types K7 into the last TextBox of the dialog's TableLayoutPanel and presses
        ' OK.
        OnDialog = Sub(f)
                       CType(f.Controls(0), TableLayoutPanel).Controls.OfType(Of TextBox).Last.Text = "K7"
                       CType(f, Dialog2).OK_Button.PerformClick()
                   End Sub
        Host.Run("properties")
        Assert.Contains("钢筋", Dialogs)
        ' The properties command itself is vetoed, yet the dialog still opens and its OK writes K7
        ' into entry 4.
        Assert.Contains(Host.Messages, Function(m) m = "vetoed: properties")
        Assert.Equal("K7", XD(Bars.Single)(4).Value)
    End Sub

    ''' <summary>
    ''' Subclassing gives the test access to the protected mouse handlers, so a click can be raised
    ''' without real input.
    ''' </summary>
    Private Class Canvas
        Inherits SmallCAD
        Public Sub Click(x As Integer, y As Integer, Optional b As MouseButtons = MouseButtons.Left)
            ' MousePoint is set before the down and up events, so a tool handling the click sees
            ' the converted point.
            MousePoint = GetMousePoint(x, y)
            OnMouseDown(New MouseEventArgs(b, 1, x, y, 0))
            OnMouseUp(New MouseEventArgs(b, 1, x, y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub SmallCADDrawsALineAndEditsAText()
        Dim c As New Canvas With {.Size = New Drawing.Size(300, 200)}
        Dim f As New Form : f.Controls.Add(c) : f.Show()
        c.ActiveTool = New DrawLine_TooL(c)
        ' Two clicks with the line tool must leave exactly one Y_Line in the document.
        c.Click(10, 10) : c.Click(100, 10)
        Assert.IsType(Of Y_Line)(c.Document.Single)
        c.ActiveTool = New DrawText_TooL(c)
        c.Click(50, 100)
        c.Controls.OfType(Of TextBox).Single.Text = "C12@200"
        ' Switching to LastTooL and clicking elsewhere ends the edit, after which the document's
        ' Y_Text holds the typed text.
        c.ActiveTool = c.LastTooL
        c.Click(200, 150)
        Assert.Equal("C12@200", c.Document.OfType(Of Y_Text).Single.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub SmallCADPutsTheEditorOverATextDrawnAboveItsPoint()
        Dim c As New Canvas With {.Size = New Drawing.Size(300, 200)}
        Dim f As New Form : f.Controls.Add(c) : f.Show()
        ' Format(1) = 2 is the setting for text drawn above its point.
        Dim t As New Y_Text("C12@200", New Drawing.PointF(50, 450), 20) : t.Format(1) = 2
        c.Document.Add(t)
        Dim tb As TextBox = t.GetTextBox : c.Controls.Add(tb) : c.SetControl()
        ' The box's bottom must sit within one pixel of the text point's screen Y, so the editor
        ' covers text drawn above its point.
        Assert.InRange(tb.Top, c.GetFromPoint(50, 450).Y - tb.Height - 1, c.GetFromPoint(50, 450).Y - tb.Height + 1)
        f.Close()
    End Sub
End Class
