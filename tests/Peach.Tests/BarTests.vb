Imports Peach

Public Class BarTests
    ''' <summary>
    ''' Runs AddGangJingTooLForm and then fills 钢筋工具.设置 with the values the bar tests rely on: spec
    ''' C10@200, hooks of 150, 35*d for 接头长度, 9000 for 原材长度, wall height 3000 and 2 rows. Each test
    ''' calls Start before this.
    ''' </summary>
    Shared Sub Tools()
        Host.Run("AddGangJingTooLForm")
        With 钢筋工具.设置
            .SpacingSpec = "C10@200" : .LeftHook = "150" : .RightHook = "150" : .TextHeight = 250
            .接头长度 = "35*d" : .原材长度 = 9000 : .WallHeight = 3000 : .RowCount = 2 : .StartStepDistance = 50
        End With
    End Sub
    ''' <summary>
    ''' Builds a flat line at z 0, appends it to Db.ModelSpace and returns it so a test can attach
    ''' data to it.
    ''' </summary>
    Shared Function L(x1#, y1#, x2#, y2#) As Line
        Dim x As New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0))
        Db.ModelSpace.AppendEntity(x)
        Return x
    End Function
    Shared Function Bars() As List(Of Line)
        ' The IsNot Nothing test comes first so lines without any XD are skipped before entry 1 is
        ' indexed; of the rest, only those whose entry 1 is 11 count.
        Return All(Of Line)().Where(Function(x) XD(x) IsNot Nothing AndAlso XD(x)(1).Value = 11).ToList
    End Function

    <Fact>
    Public Sub SetWindowIconBuildsMenuOverrulesAndHooks()
        Start()
        Dim menu = Module1.COM_Application.MenuGroups.Item(0).Menus.Item("E计算")
        Assert.True(menu.OnMenuBar)
        ' The macro string is matched exactly, trailing space included.
        Assert.Equal("_AddMBTOOLForm ", menu.Item(4).Macro)
        Assert.NotNull(OverruleLoader.theOverrule)
        Assert.True(CType(Db.RegAppTableId.GetObject(OpenMode.ForRead), RegAppTable).Has("fenvilix"))
    End Sub

    <Fact>
    Public Sub FreeBarIsDrawnWithXDataAndItsOverruleDrawsHooksAndLabel()
        Start()
        Tools()
        ' The last pair of points spans 1000, which at @200 is 5 spaces and 6 bars; that is the 6
        ' in the 6C10 read back below.
        Script("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel")
        Host.Run("GangJingToolZhiYuBuJing")
        Dim x = XD(Bars.Single)
        Assert.Equal("6C10", x(2).Value)
        Assert.Equal("@200", x(3).Value)
        Dim dump = Host.Dump()
        ' Both hooks of 150 are drawn downward at the ends of the 6000 run.
        Assert.Contains("draw polyline (0,-150) (0,0) (6000,0) (6000,-150)", dump)
        Assert.Contains("""6%%13210@200""", dump)
    End Sub

    <Fact>
    Public Sub WallBarsLongerThanStockGetAJoint()
        Start()
        Tools()
        Script("point 0,0", "point 12000,0", "cancel")
        Host.Run("QiangBuZiSuiPing")
        Dim b = Bars()
        Assert.Equal(2, b.Count)
        ' Z is the joint length 35*d with d = 10, that is 350, and X is 9000 − 130 − 175, where
        ' 175 is half of 350.
        Dim joint As Point3d = XD(b(0))(9).Value
        Assert.Equal(New Point3d(9000 - 130 - 175, 0, 350), joint)
    End Sub

    <Fact>
    Public Sub HookGripOfAJointedBarFlipsItsHook()
        Start()
        Tools()
        ' The pick at y 500 selects the bar lying off the wall line; the index and point after it
        ' feed the grip command that runs after QiangBuZiSuiPing.
        Script("point 0,0", "point 12000,0", "cancel", "pick 100,500", "int 0", "point 0,100")
        Host.Run("QiangBuZiSuiPing")
        Host.Run("grip")
        Dim x = XD(Bars.Single(Function(b) b.StartPoint.Y = 500))
        ' The hook in entry 5 has flipped to (0,−150,0) while the joint in entry 9 keeps its 8695
        ' position and 350 length.
        Assert.Equal(New Point3d(0, -150, 0), x(5).Value)
        Assert.Equal(New Point3d(8695, 0, 350), x(9).Value)
        Assert.DoesNotContain(Host.Messages, Function(m) m.StartsWith("error"))
    End Sub

    <Fact>
    Public Sub WallBarsKeepTheCountOfTheSpecOnBothFaces()
        Start()
        Tools()
        钢筋工具.设置.SpacingSpec = "12C10@200"
        Script("point 0,0", "point 6000,0", "point 0,3000", "point 6000,3000", "cancel")
        Host.Run("QiangBuZiSuiPing")
        Assert.Equal({"12C10", "12C10", "12C10", "12C10"}, Bars().Select(Function(x) CStr(XD(x)(2).Value)))
    End Sub

    ''' <summary>Special-shape bars between a straight pair of edges and a slanted pair, laid from y 100 to the given y.</summary>
    Shared Function SpecialShapeBars(y As Integer) As Polyline
        Start()
        Tools()
        ' The slanted pair rises 1000 in x over 3000 in y, so at y 1500 the picks at 4500 and 4700
        ' land on them, as the picks at −200 and 0 land on the straight pair.
        L(-200, 0, -200, 3000) : L(0, 0, 0, 3000) : L(4000, 0, 5000, 3000) : L(4200, 0, 5200, 3000)
        Script("pick -200,1500", "pick 0,1500", "pick 4500,1500", "pick 4700,1500", "point 1000,100", "point 1000," & y, "cancel")
        Host.Run("GangJingToolYixing")
        ' Single throws unless exactly one polyline carries XD, so the tool must emit all its bars
        ' as one polyline.
        Return All(Of Polyline)().Single(Function(p) XD(p) IsNot Nothing)
    End Function

    <Fact>
    Public Sub SpecialShapeBarsSpanBetweenSlantedEdges()
        Dim pl = SpecialShapeBars(2900)
        Assert.True(pl.NumberOfVertices >= 4)
        ' Each bar adds two vertices, so half the vertex count must lead the spec label.
        Assert.StartsWith(CStr(pl.NumberOfVertices \ 2), CStr(XD(pl)(2).Value))
    End Sub

    <Fact>
    Public Sub SpecialShapeBarsOfAnOddCountLabelTheMiddleBar()
        Dim pl = SpecialShapeBars(2700)
        ' 26 vertices are 13 bars, an odd count, which is the case this test pins.
        Assert.Equal(26, pl.NumberOfVertices)
        Assert.Equal(7.0, CType(XD(pl)(13).Value, Point3d).Z)
        Assert.Contains("draw polyline (0,1200) (0,1350) ", Host.Dump())
    End Sub

    <Fact>
    Public Sub DistanceFormulasKeepZeroProducts()
        ' 3*0 must stay 0, giving 10/(0+2) = 5; the second call passes the name W and its value 0
        ' as separate strings, giving 50 − 0 = 50.
        Assert.Equal("5", NumEval.Eval("10/(3*0+2)", New String() {}))
        Assert.Equal("50", NumEval.Eval("50-W*12", "W", "0"))
    End Sub

    <Fact>
    Public Sub JointBarTotalCountsABackwardEndTail()
        Start()
        Dim x = L(0, 0, 6000, 0)
        ' Entries after the registered name "fenvilix": kind 6, 0.0, the spec holding a <J>
        ' section, the start hook point, and the end hook (0,300,−100) read in the comment below.
        x.XData = New ResultBuffer(New TypedValue(1001, "fenvilix"), New TypedValue(1070, 6), New TypedValue(1040, 0.0), New TypedValue(1000, "C12@200<J>3000</J>"), New TypedValue(1010, New Point3d(0, 0, 0)), New TypedValue(1010, New Point3d(0, 300, -100)))
        ' The last piece 3000 plus the end hook 300 + 100, less 2·12 for each of its two bends.
        Assert.Contains("""(3352)""", Host.Dump())
        ' The same 3352 must also come out as standalone text once the line is exploded.
        Script("select " & x.Handle.Value)
        Host.Run("explode")
        Assert.Contains(All(Of DBText), Function(t) t.TextString = "(3352)")
    End Sub

    ''' <summary>A red bar polyline of five vertices, zig-zagging up 500 and back, with its kind and spec.</summary>
    Shared Function RedPairs(kind As Short, ParamArray more() As TypedValue) As Polyline
        ' Vertices run (0,0), (1000,500), (2000,0), (3000,500), (4000,0): five, an odd count, so
        ' (2000,0)-(3000,500) is the second pair and the last vertex has no partner.
        Dim p As New Polyline With {.ColorIndex = 1}
        For i = 0 To 4 : p.AddVertexAt(i, New Point2d(i * 1000, (i Mod 2) * 500), 0, 0, 0) : Next
        ' The registered name and kind always come first; each test appends its own entries after
        ' them.
        p.XData = New ResultBuffer({New TypedValue(1001, "fenvilix"), New TypedValue(1070, kind)}.Concat(more).ToArray)
        Db.ModelSpace.AppendEntity(p)
        Return p
    End Function

    <Fact>
    Public Sub RedRulePolylineWithAnOddVertexDrawsItsPairs()
        Start()
        ' Kind 4 takes an empty string, a spec and a point; the dump must show the pairs and no
        ' display error.
        RedPairs(4, New TypedValue(1000, ""), New TypedValue(1000, "C12@200"), New TypedValue(1010, New Point3d))
        Dim d = Host.Dump()
        Assert.Contains("draw line (2000,0,0) (3000,500,0)", d)
        Assert.DoesNotContain("display error", d)
    End Sub

    <Fact>
    Public Sub RedSpecialBarWithAnOddVertexDrawsOnlyItsPairs()
        Start()
        ' Kind 11 with only a spec must draw the pairs as lines and no polyline at all.
        RedPairs(11, New TypedValue(1000, "2C12"))
        Dim d = Host.Dump()
        Assert.Contains("draw line (2000,0,0) (3000,500,0)", d)
        Assert.DoesNotContain("draw polyline", d)
    End Sub

    <Fact>
    Public Sub BarEditsSplitGripAndExplode()
        Start()
        Tools()
        Script("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel")
        Host.Run("GangJingToolZhiYuBuJing")
        Dim page As New EditSteelLine
        ' EndPot is applied before the edit commands run, and it is the 300 that later shows up in
        ' the first bar's hook (0,300,0).
        page.EndPot.Text = "300"
        page.Apply()
        ' The inputs are given in the same order as the three commands below: A takes the first
        ' pick, F the 500 and the pick near 5900, G the split point at 3000. Reordering the Run
        ' calls would hand inputs to the wrong command.
        Script("pick 100,0", "cancel", "int 500", "pick 5900,0", "cancel", "point 3000,0", "cancel")
        Host.Run("SteelLineToolCoomA")
        Host.Run("SteelLineToolCoomF")
        Host.Run("SteelLineToolCoomG")
        Dim b = Bars().OrderBy(Function(x) x.StartPoint.X).ToList
        Assert.Equal(2, b.Count)
        Assert.Equal(New Point3d(0, 300, 0), XD(b(0))(5).Value)
        ' The split at 3000 ends the first bar there, and the F step lengthens the far end from
        ' 6000 to 6500.
        Assert.Equal(3000, b(0).EndPoint.X, 3)
        Assert.Equal(6500, b(1).EndPoint.X, 3)
        Assert.All(b, Sub(x) Assert.Equal("E计算_自由钢筋", x.Layer))
        Dim hook As Point3d = XD(b(1))(6).Value
        Script("pick 6000,0", "int 0", "point 0,100")
        Host.Run("grip")
        ' Dragging the grip at the second bar's end must change its entry 6.
        Assert.NotEqual(hook, XD(b(1))(6).Value)
        Script("select " & b(0).Handle.Value)
        Host.Run("explode")
        Assert.Single(Bars())
        Assert.Contains(All(Of DBText), Function(t) t.TextString = "6%%13210@200")
    End Sub

    ''' <summary>A C25 bar from 0 to 12000 numbered 1, with joints 800 long at 3000, 6000 and 9000.</summary>
    Shared Function JointedBar() As Line
        Start()
        Dim b = L(0, 0, 12000, 0)
        Dim x = CalSteelLine.SetNewXData(11, "C25", "1", "", New Point3d, New Point3d, 6000, New Point3d(250, 250, 250))
        For i = 1 To 3 : x.Add(New TypedValue(1010, New Point3d(3000, 0, 800))) : Next
        b.XData = x
        Return b
    End Function

    <Fact>
    Public Sub RenumberBeforeAFieldIsChosenLeavesTheBarAsItIs()
        Dim b = JointedBar()
        Dim before = XD(b)
        ' With FieldIndex 0 the renumber command must leave every XD entry unchanged and log no
        ' error.
        CalSteelLine.FieldIndex = 0
        CalSteelLine.RebarText = "5"
        Script("select " & b.Handle.Value)
        Host.Run("SteelLineToolCoomBA")
        Assert.Equal(before, XD(b))
        Assert.DoesNotContain(Host.Messages, Function(m) m.StartsWith("error"))
    End Sub

    <Fact>
    Public Sub JointLengthenedOverItsPredecessorIsDroppedAndTheNextKeepsItsPlace()
        Dim b = JointedBar()
        Dim page As New EditSteelLine
        page.LeftLength.Text = "6000"
        ' LeftLength is applied before the pick at 6000 runs C on the middle joint.
        page.Apply()
        Script("pick 6000,0", "cancel")
        Host.Run("SteelLineToolCoomC")
        ' The joint at 6000 now overlaps the one at 3000 and goes; the one at 9000 stays at 9000.
        Assert.Equal({New Point3d(3000, 0, 800), New Point3d(6000, 0, 800)}, XD(b).Skip(9).Select(Function(v) CType(v.Value, Point3d)))
    End Sub

    <Fact>
    Public Sub ShorteningAJointedBarAtItsStartDropsTheLapPastItsNewEnd()
        Dim b = JointedBar()
        Script("int -3000", "pick 100,0", "cancel")
        Host.Run("SteelLineToolCoomF")
        ' 9000 long now: the third joint, 9000 from the new start, has no room for its lap.
        Assert.Equal({New Point3d(3000, 0, 800), New Point3d(3000, 0, 800)}, XD(b).Skip(9).Select(Function(v) CType(v.Value, Point3d)))
    End Sub

    <Fact>
    Public Sub RecutWithoutALapStopsAtAZeroStockLength()
        Dim b = JointedBar()
        ' RecalcJointType 1 recuts without a lap, and "string 9000,0" supplies the stock length
        ' the command reads.
        CalSteelLine.RecalcJointType = 1
        Script("string 9000,0", "pick 6000,0", "cancel")
        ' Run apart, so that a loop that makes no progress fails the test instead of hanging it.
        Assert.True(Threading.Tasks.Task.Run(Sub() Host.Run("SteelLineToolCoomI")).Wait(10000))
        Assert.Equal({New Point3d(9000, 1, 0)}, XD(b).Skip(9).Select(Function(v) CType(v.Value, Point3d)))
    End Sub

    <Fact>
    Public Sub ExplodedBarsWithTheLengthLabelOffGetNoLengthText()
        Start()
        Tools()
        Script("point 0,0", "point 6000,0", "point 1000,-500", "point 1000,500", "cancel")
        Host.Run("GangJingToolZhiYuBuJing")
        Dim b = Bars.Single
        Dim x = XD(b).ToList
        ' Entry 7 is rewritten to (0,250,250), the setting under which the length label is off.
        x(7) = New TypedValue(1010, New Point3d(0, 250, 250))
        b.XData = New ResultBuffer(x.ToArray)
        Dim c = L(0, 1000, 6000, 1000)
        ' The copy for the second bar gets one extra joint entry, so both plain and jointed bars
        ' are exploded.
        x.Add(New TypedValue(1010, New Point3d(3000, 0, 600)))
        c.XData = New ResultBuffer(x.ToArray)
        Script("select " & b.Handle.Value, "select " & c.Handle.Value)
        ' One explode per selection given above, in the same order.
        Host.Run("explode") : Host.Run("explode")
        Assert.Empty(Bars())
        ' After exploding, no text made only of digits may remain.
        Assert.DoesNotContain(All(Of DBText), Function(t) t.TextString.All(AddressOf Char.IsDigit))
    End Sub
End Class
