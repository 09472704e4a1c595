// Runs a tiny test plug-in through the AutoCAD stand-in's command line with scripted input.
using System.Linq;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Xunit;

/// <summary>
/// Registers three commands that the host loads from this assembly. Selected stays −1 until XSELECT
/// runs, so the test reads its count from this static field rather than from an instance.
/// </summary>
public class TestPlugin
{
    public static int Selected = -1;

    [CommandMethod("XLINE1")]
    public static void DrawLineWithXData()
    {
        var ed = Application.DocumentManager.MdiActiveDocument.Editor;
        var db = HostApplicationServices.WorkingDatabase;
        // A cancelled or failed point prompt ends the command before anything is drawn.
        var a = ed.GetPoint("start"); if (a.Status != PromptStatus.OK) return;
        var b = ed.GetPoint("end"); if (b.Status != PromptStatus.OK) return;
        using (var tr = db.TransactionManager.StartTransaction())
        {
            var apps = (RegAppTable)tr.GetObject(db.RegAppTableId, OpenMode.ForWrite);
            // The app name is registered only once, because the second XLINE1 run in a test must
            // not add it again.
            if (!apps.Has("TESTAPP")) apps.Add(new RegAppTableRecord { Name = "TESTAPP" });
            var ms = (BlockTableRecord)tr.GetObject(((BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead))[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
            var l = new Line(a.Value, b.Value);
            l.SetDatabaseDefaults();
            // These are DXF xdata group codes: 1001 is the app name, 1070 a 16-bit integer and
            // 1000 a string. The integer therefore comes back as a short.
            l.XData = new ResultBuffer(new TypedValue(1001, "TESTAPP"), new TypedValue(1070, 11), new TypedValue(1000, "C12@200"));
            ms.AppendEntity(l);
            // The new line is handed to the transaction, and the commit keeps it in model space.
            tr.AddNewlyCreatedDBObject(l, true);
            tr.Commit();
        }
    }

    [CommandMethod("XSELECT")]
    public void SelectTagged()
    {
        var ed = Application.DocumentManager.MdiActiveDocument.Editor;
        // The −4 pairs bracket an or of LINE and LWPOLYLINE, which is then and-ed with xdata under
        // TESTAPP.
        var r = ed.GetSelection(new SelectionFilter(new[] { new TypedValue(-4, "<or"), new TypedValue(0, "LINE"), new TypedValue(0, "LWPOLYLINE"), new TypedValue(-4, "or>"), new TypedValue(1001, "TESTAPP") }));
        // Any status other than OK, including an empty selection, records 0.
        Selected = r.Status == PromptStatus.OK ? r.Value.Count : 0;
    }

    [CommandMethod("XJIG")]
    public static void DragBox()
    {
        var doc = Application.DocumentManager.MdiActiveDocument;
        var jig = new BoxJig(new Point3d(0, 0, 0));
        // If the jig is cancelled, no polyline is added.
        if (doc.Editor.Drag(jig).Status != PromptStatus.OK) return;
        using (var tr = doc.Database.TransactionManager.StartTransaction())
        {
            var pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(0, 0), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(jig.Corner.X, jig.Corner.Y), 0, 0, 0);
            doc.Database.ModelSpace.AppendEntity(pl);
            tr.Commit();
        }
    }

    /// <summary>
    /// Sampler returns Cancel when the point prompt fails, and this makes Drag's status something
    /// other than OK. WorldDraw shows the rubber line from the base point to the corner.
    /// </summary>
    class BoxJig : DrawJig
    {
        readonly Point3d basePt;
        public Point3d Corner;
        public BoxJig(Point3d p) { basePt = p; }
        protected override SamplerStatus Sampler(JigPrompts prompts)
        {
            var r = prompts.AcquirePoint(new JigPromptPointOptions("corner") { BasePoint = basePt, UseBasePoint = true });
            if (r.Status != PromptStatus.OK) return SamplerStatus.Cancel;
            Corner = r.Value;
            return SamplerStatus.OK;
        }
        protected override bool WorldDraw(WorldDraw draw) => draw.Geometry.WorldLine(basePt, Corner);
    }
}

public class HostTests
{
    /// <summary>
    /// Each call starts a new drawing and reloads the test commands. The script lines, joined by
    /// newlines, answer the prompts in the order they are asked.
    /// </summary>
    static void Start(params string[] script)
    {
        Host.NewDrawing();
        Host.Load(typeof(TestPlugin).Assembly);
        CadCore.CadScript.Current = CadCore.CadScript.Parse(string.Join("\n", script));
    }

    [Fact]
    public void CommandDrawsIntoTheCadDrawingThatToCadAndTheDumpShare()
    {
        // The two points answer XLINE1's start and end prompts. The pick at 500,0, the line's
        // midpoint, answers GetEntity later.
        Start("point 0,0", "point 1000,0", "pick 500,0");
        // The leading underscore and the trailing space still reach XLINE1, as the xdata read back
        // shows.
        Host.Run("_XLINE1 ");
        var com = (Autodesk.AutoCAD.Interop.AcadDocument)Host.Document.AcadDocument;
        var block = com.Blocks.Add(new double[] { 0, 0, 0 }, "W1");
        block.AddLine(new double[] { 0, 0, 0 }, new double[] { 0, 300, 0 });
        block.AddAttribute(100, 0, "length", new double[] { 0, 0, 0 }, "L", "300");
        com.ModelSpace.InsertBlock(new double[] { 2000, 0, 0 }, "W1", 1, 1, 1, 0);
        var picked = ToCAD.Utility.GetEntity("pick the line");
        // GetXData gives the values after the app name: the short 11, then the string.
        Assert.Equal(new object[] { (short)11, "C12@200" }, picked.GetXData("TESTAPP").ToArray());
        ToCAD.Document.AddText("B1", new double[] { 0, 500, 0 }, 250);
        Assert.Equal("B1", Host.Document.Database.ModelSpace.Cast<ObjectId>().Select(i => i.GetObject(OpenMode.ForRead)).OfType<DBText>().Single().TextString);
        var dump = Host.Dump();
        // The dump writes one tab-separated line per entity. Colour 256 is ByLayer, as set by
        // SetDatabaseDefaults.
        Assert.Contains("LINE\tid=1\tlayer=0\tcolor=256\tstart=0,0,0\tend=1000,0,0\tx1001=TESTAPP\tx1070=11\tx1000=C12@200", dump);
        var read = CadCore.Drawing.Read(new System.IO.StringReader(dump));
        // Reading the dump and writing it out again must give the same text.
        Assert.Equal(dump, read.ToString());
        Assert.IsType<CadCore.CadLine>(read.Blocks.Single(b => b.Name == "W1").Entities[0]);
        Assert.Equal("300", read.ModelSpace.OfType<CadCore.CadInsert>().Single().Attributes.Single(a => a.Tag == "L").Text);
    }

    [Fact]
    public void FilteredSelectionKeepsOnlyTaggedEntities()
    {
        // Two pairs of points feed the two XLINE1 runs, and the window answers XSELECT.
        Start("point 0,0", "point 1000,0", "point 0,500", "point 1000,500", "window -10,-10 2000,2000");
        Host.Run("XLINE1");
        // This line has no xdata, so the filter leaves it out and only the two tagged lines count.
        Host.Document.Database.ModelSpace.AppendEntity(new Line(new Point3d(0, 800, 0), new Point3d(900, 800, 0)));
        Host.Run("XLINE1");
        Host.Run("XSELECT");
        Assert.Equal(2, TestPlugin.Selected);
    }

    [Fact]
    public void JigDragUsesQueuedPointAndCancelStopsIt()
    {
        // The first XJIG uses the point, and the second gets cancel and adds nothing.
        Start("point 300,400", "cancel");
        Host.Run("XJIG");
        Host.Run("XJIG");
        var pls = Host.Document.Database.ModelSpace.Cast<ObjectId>().Select(i => i.GetObject(OpenMode.ForRead)).OfType<Polyline>().ToList();
        Assert.Single(pls);
        Assert.Equal(new Point2d(300, 400), pls[0].GetPoint2dAt(1));
        Assert.Contains(Host.Messages, m => m.Contains("jig: line (0,0,0) (300,400,0)"));
    }

    [Fact]
    public void AbortedTransactionLeavesDrawingUnchanged()
    {
        Start();
        var db = Host.Document.Database;
        var l = new Line(new Point3d(0, 0, 0), new Point3d(10, 0, 0));
        // The line is added before any transaction, so it is already in the drawing.
        db.ModelSpace.AppendEntity(l);
        // The transaction is disposed without Commit, so the changed end point and the added line
        // are both rolled back.
        using (var tr = db.TransactionManager.StartTransaction())
        {
            var e = (Line)tr.GetObject(l.ObjectId, OpenMode.ForWrite);
            e.EndPoint = new Point3d(99, 0, 0);
            db.ModelSpace.AppendEntity(new Line());
        }
        Assert.Equal(new Point3d(10, 0, 0), l.EndPoint);
        Assert.Single(db.ModelSpace.Cast<ObjectId>());
    }
}
