/*
 * Checks the bar schedule output: a Steel2D bar writes its rows into a BookOutput between Start
 * and End, SendOut hands the whole list to a BarDraw.OutDataReader waiting on another task, and
 * BookOutputF turns its rows into arrays of strings. It also checks that the CAD connection gives
 * null when it cannot connect, and that LineSeleLiang moves picked points onto the centre lines
 * between pairs of beam edges.
 */
using System;
using System.Collections;
using System.Linq;
using System.Collections.Generic;
using System.Threading.Tasks;
using Earth.Book;
using Earth.COM.CAD;
using Earth.Arith;
using Snow;
using Xunit;

namespace Earth.Tests
{
    public class BookTests
    {
        [Fact]
        public void ScheduleHandOffReachesTheReader()
        {
            var reader = new BarDraw.OutDataReader();
            // ReceiveOne waits for data, so it is started on its own task before anything is sent.
            var got = Task.Run(() => reader.ReceiveOne());
            var bar = new Steel2D("4C12", new[] { new Point2d(0, 0), new Point2d(3000, 0), new Point2d(3000, 2000) });
            // A 400 lap at 1000 along the 5000 bar: 1000 + 200 = 1200, 2000 + 200 = 2200, and the
            // last 2000 leg is left as it is.
            bar.AddJoin(68, 400, 1000);
            var b = new BookOutput();
            b.Name = "KL1";
            b.Start();
            bar.GetBook(b);
            b.End();
            b.Start();
            new Steel2D("2C25", new[] { new Point2d(0, 0), new Point2d(0, 1500) }).GetBook(b);
            b.End();
            // One SendOut after both bars: list[0] is a header, then one Hashtable per Start/End
            // pair.
            b.SendOut();
            Assert.True(got.Wait(10000));
            var list = (List<object>)got.Result;
            Assert.Equal("Earth.BookOutput2.0", list[0]);
            var row = (Hashtable)list[1];
            Assert.Equal(new object[] { "KL1", "C12", "4" }, new[] { row["构件名称"], row["级别直径"], row["数量"] });
            // pieces carry half of the 400 lap on either side of it
            Assert.Equal(new[] { "1200", "2200", "2000" }, row["Lengths"]);
            Assert.Equal(new[] { "", "搭接", "", "" }, row["Jtous"]);
            Assert.Equal(new[] { 0, 400, 0, 0 }, row["Jlens"]);
            // normalised: from the origin, main axis along X, Y flipped
            Assert.Equal(new double[] { 0, 0, 0, 1000, 0, 0, 3000, 0, 0, 3000, -2000, 0 }, ((double[])row["Points"]).Select(v => Math.Round(v, 6)));
            // a straight bar goes as a shape code and its length
            row = (Hashtable)list[2];
            Assert.Equal(new object[] { "7530", new[] { "1500" } }, new[] { row["BH"], row["Lengths"] });
        }

        [Fact]
        public void ScheduleRowsHaveSevenCells()
        {
            var b = new BookOutputF();
            b.Name = "KL1";
            b.Start();
            b.SetJBZJ(3, 12);
            b.SL = 4;
            b.SetLwg(7, "100");
            b.AddLength(3000, 0);
            b.End();
            // ToList gives one string array per Start/End pair.
            var row = (string[])b.ToList()[0];
            Assert.Equal(new[] { "KL1", "4704" + "47107" + "47100", "100;3000;", "C12", "4", "", "" }, row);
        }

        [Fact]
        public void CadConnectRefusesWithoutTheApplication()
        {
            // false asks not to start the application, so with none running there is nothing to
            // return.
            Assert.Null(C_Apption.Connect(false));
        }

        [Fact]
        public void PickSnapsToBeamCentreLines()
        {
            var s = new LineSeleLiang();
            s.AddLiang(new Point2D(0, 0), new Point2D(0, 5000));
            s.AddLiang(new Point2D(250, 0), new Point2D(250, 5000));
            s.AddLiang(new Point2D(0, 0), new Point2D(5000, 0));
            s.AddLiang(new Point2D(0, 300), new Point2D(5000, 300));
            // Edges 0 and 250 give the centre x = 125; edges 0 and 300 give y = 150.
            s.Sele = new[] { new Point2D(100, 3000), new Point2D(100, 100), new Point2D(3000, 100) };
            s.Calculation();
            Assert.Equal(new[] { new Point2D(125, 3000), new Point2D(125, 150), new Point2D(3000, 150) }, s.Sele);
            // One width per pair of edges the points snapped to.
            Assert.Equal(new[] { 250, 300 }, s.Widths);
        }
    }
}
