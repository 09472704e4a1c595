Imports Peach

''' <summary>
''' Each test opens a fresh drawing through Start, so nothing drawn carries over. Settings held in
''' shared members do carry over, which is why tests put back any values they change.
''' </summary>
Public Class WorkTests
    ''' <summary>
    ''' Builds a flat line at z = 0 on the given layer and adds it to model space. It returns the
    ''' line so a caller can still attach xdata to it.
    ''' </summary>
    Shared Function L(x1#, y1#, x2#, y2#, Optional layer As String = "0") As Line
        Dim x As New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0))
        x.Layer = layer
        Db.ModelSpace.AppendEntity(x)
        Return x
    End Function

    <Fact>
    Public Sub WallBlockGetsItsXDataFromTheLispAndIsExported()
        ' The answers are read in order by the commands run below: the 0,0 to 6000,0 pair, then
        ' the 1000,-100 to 1000,100 pair, then the window used by the export selection.
        Start("point 0,0", "point 6000,0", "cancel", "point 1000,-100", "point 1000,100", "cancel", "cancel", "window -1000,-1000 8000,8000")
        Host.Run("ADDWALLMANAGE")
        Host.Run("Thearrangementofthewall")
        Host.Run("AddNewWall")
        Dim wall = All(Of BlockReference).Single
        ' Item 1 of the wall block's fenvilix xdata must hold the short value 1.
        Assert.Equal(CShort(1), XD(wall)(1).Value)
        ' The length attribute must read 6000, which is the distance from 0,0 to 6000,0.
        Assert.Contains(wall.AttributeCollection.Cast(Of ObjectId).Select(Function(i) CType(i.GetObject(OpenMode.ForRead), AttributeReference)), Function(a) a.Tag = "长度" AndAlso a.TextString = "6000")
        Host.Run("SelectObjectsOnscreenx")
        ' Each schedule record is pipe-separated and begins with the wall's name and an item
        ' number, so the prefixes below check the name, the item and the bar grade.
        Dim lines = IO.File.ReadAllLines(ScheduleFile)
        Assert.Contains(lines, Function(x) x.StartsWith("Q1|1|C10|") AndAlso x.Contains("水平筋@200"))
        Assert.Contains(lines, Function(x) x.StartsWith("Q1|1|C12|00|"))
    End Sub

    <Fact>
    Public Sub HookFlipGoesOnPastAPickedBarLine()
        ' The "pick 1000,0" and "pick 25,400" answers come after the wall answers, so they are
        ' left for QiangLineToolCoomA.
        Start("point 0,0", "point 6000,0", "cancel", "point 1000,-100", "point 1000,100", "cancel", "cancel", "pick 1000,0", "pick 25,400", "cancel")
        Host.Run("ADDWALLMANAGE")
        Host.Run("Thearrangementofthewall")
        Host.Run("AddNewWall")
        Host.Run("QiangLineToolCoomA")
        墙计算.设置.BHao = "Q1+"
        ' The bars are checked in the wall block's definition, so the expected point is in block
        ' coordinates, not in model space.
        Dim def As BlockTableRecord = All(Of BlockReference).Single.BlockTableRecord.GetObject(OpenMode.ForRead)
        Dim bars = def.Cast(Of ObjectId).Select(Function(i) i.GetObject(OpenMode.ForRead)).OfType(Of Polyline)
        Assert.Contains(bars, Function(p) p.GetPoint2dAt(0) = New Point2d(25, 150))
    End Sub

    <Fact>
    Public Sub StaggeredTiesRoundTheirRowsUp()
        Start("point 0,0", "point 6000,0", "cancel", "point 1000,0", "point 2500,0", "cancel", "cancel", "window -1000,-1000 8000,8000")
        ' These values are set after the manager opens and before the layout runs. The Finally
        ' block puts back the defaults even if a command throws, so later tests see normal
        ' settings.
        Host.Run("ADDWALLMANAGE")
        墙计算.设置.QH = 3150 : 墙计算.设置.LAg = "A6@600*600"
        Try
            Host.Run("Thearrangementofthewall")
            Host.Run("AddNewWall")
            Host.Run("SelectObjectsOnscreenx")
        Finally
            墙计算.设置.QH = 3000 : 墙计算.设置.LAg = "A6@600" : 墙计算.设置.BHao = "Q1+"
        End Try
        ' 1500 along the wall at 600 gives 2 ties a row; 3150 / 300 = 10.5 gives 11 rows, and the
        ' half row left over one more: 2 x 12.
        Dim lines = IO.File.ReadAllLines(ScheduleFile)
        ' Item 4 in grade A6 must end with the total count, 24.
        Assert.Contains(lines, Function(x) x.StartsWith("Q1|4|A6|") AndAlso x.EndsWith("|24"))
    End Sub

    ''' <summary>
    ''' Opens the cap tool form and then overrides its settings: C16 at 150 both ways, 50 cover, and
    ''' drawing turned on. The three cap tests share this setup.
    ''' </summary>
    Shared Sub CapSettings()
        Host.Run("AddGangJingTooLForm")
        CtForm_Tool.Settings.XDirectionBar = "C16@150" : CtForm_Tool.Settings.YDirectionBar = "C16@150" : CtForm_Tool.Settings.CoverThickness = 50
        CtForm_Tool.Settings.isDraw = 计算设置.DrBoolean.绘制
    End Sub
    ''' <summary>Bar lines in the block each cap reference inserts.</summary>
    Shared Function CapLines() As List(Of Integer)
        ' Counts the objects in the block definition of each cap reference, giving one number per
        ' reference in model-space order.
        Return All(Of BlockReference).Select(Function(b) CType(b.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Cast(Of ObjectId).Count).ToList
    End Function

    <Fact>
    Public Sub PileCapsGetBarBlocksAndTables()
        ' The answers give two caps: a 2000 x 1500 rectangle at the origin and a second one at
        ' 3000,0.
        Start("point 0,0", "point 2000,1500", "cancel", "point 3000,0", "point 5000,1500", "cancel")
        CapSettings()
        Host.Run("CtFormToolA")
        Dim tables = All(Of MText)()
        ' Item 1 of the first table's xdata must hold the short value 13.
        Assert.Equal(CShort(13), XD(tables(0))(1).Value)
        ' The bar length 1900 is the 2000 width less 50 cover at each end.
        Assert.All(tables, Sub(t) Assert.Contains("10C16 1900 [X@150]", t.Contents))
        Assert.Equal({10 + 14, 10 + 14}, CapLines)
    End Sub

    <Fact>
    Public Sub IrregularPileCapsFromPickedOutlines()
        ' One window per CtFormToolB run; both windows enclose the same four lines.
        Start("window -100,-100 2600,1600", "window -100,-100 2600,1600")
        CapSettings()
        ' A four-sided outline whose second edge slants from (2500,0) to (1500,1500).
        L(0, 0, 2500, 0) : L(2500, 0, 1500, 1500) : L(1500, 1500, 0, 1500) : L(0, 1500, 0, 0)
        Host.Run("CtFormToolB")
        Host.Run("CtFormToolB")
        ' An outline picked from lines gets numbered directions such as X1, where a plain cap uses
        ' X.
        Assert.All(All(Of MText), Sub(t) Assert.Contains("[X1@150]", t.Contents))
        Dim lines = CapLines()
        Assert.Equal(2, lines.Count)
        ' Only a lower bound is checked, because the slanted edge makes the bar count depend on
        ' how the bars are cut.
        Assert.All(lines, Sub(n) Assert.True(n > 10))
    End Sub

    <Fact>
    Public Sub PileCapCoverIsInwardWhicheverWayItsOutlineRuns()
        ' Each window encloses exactly one of the two L shapes drawn below.
        Start("window -100,-100 2500,1700", "window 2900,-100 5500,1700")
        CapSettings()
        ' an L, its inner corner at (1200,1200): clockwise, then counter-clockwise
        L(0, 1600, 1200, 1600) : L(1200, 1600, 1200, 1200) : L(1200, 1200, 2400, 1200) : L(2400, 1200, 2400, 0) : L(2400, 0, 0, 0) : L(0, 0, 0, 1600)
        ' The same L shape mirrored and traced the other way round, so only the direction of
        ' travel differs.
        L(3000, 0, 5400, 0) : L(5400, 0, 5400, 1200) : L(5400, 1200, 4200, 1200) : L(4200, 1200, 4200, 1600) : L(4200, 1600, 3000, 1600) : L(3000, 1600, 3000, 0)
        Host.Run("CtFormToolB") : Host.Run("CtFormToolB")
        Dim labels = All(Of MText).Select(Function(t) t.Contents).ToList
        ' Both labels must match even though the outlines run in opposite directions.
        Assert.Equal(labels(0), labels(1))      ' 50 cover inside every edge, the inner corner's too
        ' Worked lengths: 2300 = 2400 - 2 x 50, 1500 = 1600 - 2 x 50, and both 1100 values are
        ' 1200 - 2 x 50.
        Assert.EndsWith("8C16 2300[X1@150]\P4C16 1100[X2]\P8C16 1500[Y1@150]\P8C16 1100[Y2]", labels(0))
    End Sub

    <Fact>
    Public Sub LayersHideShowLockAndAreaBoundary()
        ' The two "pick 50,0" answers land on the A1 line. The three points and the "string "
        ' answer are for the area boundary.
        Start("pick 50,0", "pick 50,0", "point 0,0", "point 1000,0", "point 1000,1000", "string ")
        AddLayer("A1") : AddLayer("B1")
        L(0, 0, 100, 0, "A1") : L(0, 500, 100, 500, "B1")
        Host.Run("SelectLayersHideAll")
        Dim lt As LayerTable = Db.LayerTableId.GetObject(OpenMode.ForRead)
        Dim layer = Function(n As String) CType(lt(n).GetObject(OpenMode.ForRead), LayerTableRecord)
        Assert.True(layer("A1").IsOff)
        Assert.False(layer("B1").IsOff)
        ' Going by the assertion, this command turns A1 back on.
        Host.Run("LayersHideAll")
        Assert.False(layer("A1").IsOff)
        ' Going by the assertion, this command locks A1.
        Host.Run("SelectLayersUnlockAll")
        Assert.True(layer("A1").IsLocked)
        Host.Run("LayersExplodeArea")
        Dim pl = All(Of Polyline).Single
        Assert.Equal("E计算_面积边线", pl.Layer)
        ' The boundary polyline is drawn 50 wide at its first segment.
        Assert.Equal(50, pl.GetStartWidthAt(0))
    End Sub

    <Fact>
    Public Sub AreaLabelsReadTheirOutlinesInSquareMetres()
        ' Two rectangles, each closed with "c", then one point inside each rectangle for the
        ' labelling command.
        Start("point 0,0", "point 2500,0", "point 2500,1000", "point 0,1000", "string c",
              "point 3000,0", "point 6000,0", "point 6000,2000", "point 3000,2000", "string c", "point 1000,500", "point 4000,1000")
        Host.Run("LayersExplodeArea") : Host.Run("LayersExplodeArea")
        Host.Run("LayersExplodeAreaPoint") : Host.Run("LayersExplodeAreaPoint")
        ' 2500 x 1000 mm is 2.50 m² and 3000 x 2000 mm is 6.00 m². The text holds the escaped
        ' superscript-two code.
        Assert.Equal({"2.50m\u+00B2", "6.00m\u+00B2"}, All(Of DBText).Select(Function(t) t.TextString))
        Assert.Equal(2, All(Of Polyline).Count)
    End Sub

    <Fact>
    Public Sub RaftOpeningLeavesBothPiecesOnTheBarsLayer()
        Start("point 2000,-500", "point 3000,500", "cancel")
        AddLayer("E计算_筏板X")
        ' The bar line runs from 0 to 6000 along the x axis and carries the xdata that marks it as
        ' a bar.
        L(0, 0, 6000, 0, "E计算_筏板X").XData = CalSteelLine.SetNewXData(-11, "C12", "", "@200", Point3d.Origin, Point3d.Origin, 3000, New Point3d(250, 250, 250))
        Host.Run("JiChuGangJingToolCoomD")
        ' The jig traces the opening rectangle from its first corner and closes back on it.
        Assert.Contains("  jig: polyline (2000,-500) (2000,500) (3000,500) (3000,-500) (2000,-500)", Host.Messages)
        Dim pieces = All(Of Line)()
        ' Removing the span from 2000 to 3000 leaves two pieces, 0 to 2000 and 3000 to 6000.
        Assert.Equal({2000.0, 6000.0}, pieces.Select(Function(x) x.EndPoint.X))
        Assert.All(pieces, Sub(x) Assert.Equal("E计算_筏板X", x.Layer))
    End Sub

    <Fact>
    Public Sub FormworkOutlinesAreasExchangeFileVolumeSolidsReset()
        Start("point 0,0", "point 3000,0", "point 3000,2000", "point 0,2000", "cancel", "cancel",
              "point -1000,-1000", "point 5000,4000", "cancel",
              "window -2000,-2000 6000,6000", "window -2000,-2000 6000,6000", "window -2000,-2000 6000,6000", "window -2000,-2000 6000,6000")
        Host.Run("AddMBTOOLForm")
        Host.Run("MBTOOLWRALLAA")
        Host.Run("MBTOOLWRALLBA")
        Dim outlines = All(Of Polyline)()
        Assert.Equal(3, outlines.Count)
        ' One 6000 x 5000 outline from the second rectangle, plus two 3000 x 2000 outlines from
        ' the first.
        Assert.Equal(6000 * 5000 + 2 * 3000 * 2000, outlines.Sum(Function(p) p.Area), 0)
        Host.Run("MBTOOLWRALLD")
        ' The exchange file is written next to the plug-in's DLL.
        Assert.True(IO.File.Exists(IO.Path.Combine(GetDLLPath(), "embfile.mb")))
        Host.Run("MBTOOLWRALLGG")
        ' Each dialog is closed automatically; its title is recorded in Dialogs.
        Assert.Contains("体积", Dialogs)
        Host.Run("EMBLineToSolid")
        ' Three solids, one for each of the three outlines.
        Assert.Equal(3, All(Of Solid3d).Count)
        Host.Run("MBTOOLWRALLHH")
        ' After the reset, every outline's colour index is back to 0.
        Assert.All(All(Of Polyline), Sub(p) Assert.Equal(CShort(0), p.ColorIndex))
    End Sub

    ''' <summary>
    ''' Adds a named rectangle from two opposite corners, built by MBClass.CreatePolyline.
    ''' </summary>
    Shared Sub Outline(n$, x1#, y1#, x2#, y2#)
        Db.ModelSpace.AppendEntity(MBClass.CreatePolyline(n, 3000, 0, New Point2d(x1, y1), New Point2d(x2, y1), New Point2d(x2, y2), New Point2d(x1, y2)))
    End Sub

    <Fact>
    Public Sub FormworkEdgeCutByAColumnIsAlsoCoveredByTheBeamAlongIt()
        Start("window -2000,-2000 8000,2000")
        Host.Run("AddMBTOOLForm")
        ' A slab edge, a column standing on it from 2000 to 3000, and a beam along the whole edge.
        Outline("A", 0, 0, 6000, 1000) : Outline("C", 2000, 0, 3000, 500) : Outline("B", -1000, -300, 7000, 0)
        Host.Run("MBTOOLWRALLD")
        ' Records: a 2-byte length, then UTF-16 bytes each stored as 255 minus its value.
        Dim by = IO.File.ReadAllBytes(IO.Path.Combine(GetDLLPath(), "embfile.mb"))
        ' The length is stored low byte first. For example, bytes 16 and 0 give 16 bytes, which is
        ' 8 UTF-16 characters.
        Dim n = by(0) + 256 * by(1)
        ' The first record must belong to outline A and start with the expected expression.
        Assert.StartsWith("A:(1+6+1)*3:", Text.Encoding.Unicode.GetString(by.Skip(2).Take(n).Select(Function(c) CByte(255 - c)).ToArray))
    End Sub
End Class
