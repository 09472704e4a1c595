using System;
using System.Collections;
using System.Linq;
using System.Collections.Generic;
using System.Threading.Tasks;
using Earth.Book;
using Earth.COM.CAD;
using Earth.Arith;
using Xunit;

namespace Earth.Tests
{
    public class BookTests
    {
        [Fact]
        public void ScheduleHandOffReachesTheReader()
        {
            var reader = new BarDraw.OutDataReader();
            var got = Task.Run(() => reader.ReceiveOne());
            var b = new BookOutput();
            b.Name = "KL1";
            b.Start();
            b.SLJBZJ = "4C12";
            b.AddLength(3000, 0);
            b.AddPoint(10, 10, 0);
            b.AddPoint(10, 3010, 0);
            b.End();
            b.SendOut();
            Assert.True(got.Wait(10000));
            var list = (List<object>)got.Result;
            Assert.Equal("Earth.BookOutput2.0", list[0]);
            var row = (Hashtable)list[1];
            Assert.Equal("KL1", row["构件名称"]);
            Assert.Equal("C12", row["级别直径"]);
            Assert.Equal("4", row["数量"]);
            Assert.Equal(new[] { "3000" }, row["Lengths"]);
            // normalised: main axis along X, from the origin
            Assert.Equal(new double[] { 0, 0, 0, 3000, 0, 0 }, ((double[])row["Points"]).Select(v => Math.Round(v, 6)));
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
            var row = (string[])b.ToList()[0];
            Assert.Equal(new[] { "KL1", "4704" + "47107" + "47100", "100;3000;", "C12", "4", "", "" }, row);
        }

        [Fact]
        public void CadConnectRefusesWithoutTheApplication()
        {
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
            s.Sele = new[] { new Point2D(100, 3000), new Point2D(100, 100), new Point2D(3000, 100) };
            s.Calculation();
            Assert.Equal(new[] { new Point2D(125, 3000), new Point2D(125, 150), new Point2D(3000, 150) }, s.Sele);
            Assert.Equal(new[] { 250, 300 }, s.Widths);
        }
    }
}
