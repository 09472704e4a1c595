/*
 * Exercises the template host end to end: menus and licensing on start, layer tagging, drawing
 * columns, beams, walls, slabs, openings and sections through their commands, and the formula
 * strings and volumes those entities carry. Most tests build a Tried, feed registered commands
 * typed input, and read entities back with All. Several reach private panel methods through Call
 * and private text boxes through reflection. Others call entity and formula classes directly, with
 * no host. Parallel test runs are switched off for the whole assembly, and the tests share static
 * state such as EStep's model, ECommon.f, BuBan.Num, YunSuan.MiJiWeiShu and files under the
 * startup path.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Snow;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
namespace Template.Tests
{
    public class TemplateTests
    {
        /// <summary>
        /// Invokes a private instance method by name and rethrows the exception it raised, not the
        /// reflection wrapper, so Assert.Throws sees the real type. Lookup is by name alone, so an
        /// overloaded name makes GetMethod throw AmbiguousMatchException.
        /// </summary>
        static object Call(object o, string name, params object[] args)
        {
            MethodInfo m = o.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance);
            try { return m.Invoke(o, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        [Fact]
        public void Start_OpensWindowWithPanel_ThenLoadAndButtonsRefuseUnlicensed()
        {
            using (Tried t = new Tried())
            {
                MenuStrip m = t.Host.menuStrip;
                Assert.Equal(5, ((ToolStripMenuItem)m.Items[0]).DropDownItems.Count);
                Assert.Equal(new[] { "模板设置", "鼠标选项" }, ((ToolStripMenuItem)m.Items[1]).DropDownItems.Cast<ToolStripItem>().Select(i => i.Text));
                Assert.Equal("关于我们", m.Items[m.Items.Count - 1].Text);
                // The brackets hold the open file's path and stay empty until a file is saved or
                // opened.
                Assert.Equal("模板计算 []", t.Host.Text);
                Assert.Equal(DockStyle.Fill, t.Draw.Dock);
                Assert.Equal(DockStyle.Right, t.Panel.Dock);

                string url = Path.Combine(Application.StartupPath, "ConF", "Leadway.txt");
                File.Delete(url);
                // The load check finds no licence: WriteUrl rewrites Leadway.txt and restarts the
                // host exe, which is not here.
                Assert.Throws<System.ComponentModel.Win32Exception>(() => Call(t.Panel, "ETemlate_Load", t.Panel, EventArgs.Empty));
                Assert.Contains("STemplate.dll", File.ReadAllText(url));
                // MainForm's connection check (wininet, which Mono lacks) showed its error first.
                Assert.Contains("wininet.dll", Assert.Single(t.Shown));
                // getKey returns true, and it also adds a message after the connection error,
                // which is checked next.
                Assert.True((bool)Call(t.Panel, "getKey"));
                Assert.Equal("请插入模板加密锁!", t.Shown.Last());
            }
        }

        [Fact]
        public void TagLayers_StoresColumnAndBeamLayersInTheDocument()
        {
            using (Tried t = new Tried())
            {
                t.Line("柱", 0, 0, 400, 0);
                t.Line("梁", 400, 50, 6000, 50);
                t.Draw.ShowAll();
                // One run takes both picks in turn: first the column line, then the beam line,
                // each followed by "end".
                t.Run("MB_SBLianXu_Fun", "pick 200,0", "end", "pick 3000,50", "end");
                Assert.Equal("柱", t.Host.Values["MBZLine"]);
                Assert.Equal("梁", t.Host.Values["MBLLine"]);
            }
        }

        [Fact]
        public void DrawnColumnBeamSlab_GetFormworkFormulas()
        {
            using (Tried t = new Tried())
            {
                // Layout draws one column, one beam and one slab, and each Single below relies on
                // that.
                t.Layout();
                MBZhu zhu = t.All<MBZhu>().Single();
                BeamShape beam = t.All<BeamShape>().Single();
                MBEntity ban = t.All<MBEntity>().Single();
                Assert.Equal("Q1", zhu.BianHao);
                // Column: four 0.4 m faces 3 m high, less the slab edge on its two inner faces
                // and the 0.3 x 0.3 beam end.
                Assert.Equal("(0.4+0.4+0.4+0.4)*3-0.4*0.1*2-0.3*0.3", zhu.MianJi);
                // 0.4 by 0.4 is 0.16 m2 of cross-section, times the 3 m height.
                Assert.Equal("0.16*3", zhu.TiJi);
                // Beam: two 4 m sides and the free end, 0.3 deep, less the 0.1 slab on each side.
                Assert.Equal("(4+0.3+4)*0.3-0.3*0.1*2-4*0.1*2", beam.MianJi);
                // The beam bottom, 4 m by 0.3, is 1.2 m2, times the 0.3 depth.
                Assert.Equal("1.2*0.3", beam.TiJi);
                Assert.Equal("1.2", beam.DiMian);
                // Slab bottom: 4.4 x 3 less the beam's 4 x 0.3; its volume, that area times the
                // thickness, and the beam's share within the slab.
                Assert.Equal("13.2-1.2", ban.DiMian);
                // 12 times 0.1 gives 1.2 for the slab, and 1.2 times 0.1 gives 0.12 for the beam's
                // share.
                Assert.Equal("(13.2-1.2)*0.1+1.2*0.1", ban.TiJi);
            }
        }

        [Fact]
        public void SaveAndReopen_KeepsTemplateEntitiesAndDocumentValues()
        {
            // The second Tried opens this file afresh, so only what the file kept can make the
            // checks pass.
            string path = Path.Combine(Path.GetTempPath(), "template-test.egc");
            using (Tried t = new Tried())
            {
                t.Layout();
                // A document value stored before saving; it must come back after the reopen.
                SnowAttribute.Command("addValue", "MBLianLiang", "LL1 200x400");
                t.Host.SaveFile(path);
                Assert.Equal("模板计算 [" + path + "]", t.Host.Text);
            }
            using (Tried t = new Tried())
            {
                t.Host.OpenFile(path);
                Assert.Equal("LL1 200x400", SnowAttribute.Command("GetValue", "MBLianLiang"));
                Assert.Equal("(0.4+0.4+0.4+0.4)*3-0.4*0.1*2-0.3*0.3", t.All<MBZhu>().Single().MianJi);
                Assert.Equal("1.2", t.All<BeamShape>().Single().DiMian);
                Assert.Single(t.All<MBEntity>());
            }
        }

        [Fact]
        public void WallOpening_AlongTheWall_MakesAHoleAtTheSetElevation()
        {
            using (Tried t = new Tried())
            {
                // Four corners outline a 3000 by 200 wall. The first "end" closes the outline and
                // the second ends the command.
                t.Run("MB_SBZhuD_Fun", "0,0", "3000,0", "3000,200", "0,200", "end", "end");
                // The two points lie on the wall's centre line, y = 100, and span the 1000 wide
                // opening.
                t.Run("MB_ZhuDong_Fun", "1000,100", "2000,100");
                Hole hole = t.All<Hole>().Single();
                // A new opening takes its elevation from the ZhuDongBG setting.
                Assert.Equal(EStep.GetModel().ZhuDongBG, hole.BiaoGao);
                hole.BiaoGao = -200;
                hole.Height = 1000;
                // The quantities of what is on screen: the 1 m wide, 1 m high opening comes off
                // the wall's volume and both faces, its four reveals go on.
                t.Draw.ShowAll();
                t.Run("MB_SBCalc_Fun", "box -100,-100 3100,300", "end");
                MBZhu wall = t.All<MBZhu>().Single();
                // 3 by 0.2 is 0.6 m2 of plan, times the 3 m height, less the 1 by 1 opening
                // through the 0.2 wall.
                Assert.Equal("0.6*3-1*1*0.2", wall.TiJi);
                // The perimeter, 6.4 m, times 3 m. Then the reveals: two 1 m high jambs 0.2 wide
                // and two 1 m long edges 0.2 deep. Last, the opening comes off both faces.
                Assert.Equal("(3+0.2+3+0.2)*3+(0.2+0.2)*1+(1+1)*0.2-1*1*2", wall.MianJi);
            }
        }

        [Fact]
        public void WallOpening_TurnedWithTheWall_StillComesOffTheWall()
        {
            using (Tried t = new Tried())
            {
                t.Run("MB_SBZhuD_Fun", "0,0", "3000,0", "3000,200", "0,200", "end", "end");
                t.Run("MB_ZhuDong_Fun", "1000,100", "2000,100");
                t.All<Hole>().Single().Height = 1000;
                // A quarter turn about the origin, as the rotate command applies it.
                foreach (Entity e in t.Draw.ToList()) e.Transform(Matrax3d.CreateRotateZ(Math.PI / 2));
                t.Draw.ShowAll();
                // The quarter turn maps x to y, so the wall now spans x -200 to 0 and y 0 to 3000,
                // and the box moves to match.
                t.Run("MB_SBCalc_Fun", "box -300,-100 100,3100", "end");
                // The same volume as before the turn shows the hole still lies inside the wall.
                Assert.Equal("0.6*3-1*1*0.2", t.All<MBZhu>().Single().TiJi);
            }
        }

        [Fact]
        public void Screen_AWallThenALine_ShowsBoth()
        {
            using (Tried t = new Tried())
            {
                t.Run("MB_SBZhuD_Fun", "0,0", "3000,0", "3000,200", "0,200", "end", "end");
                t.Line("L", 0, 1000, 3000, 1000);
                t.Draw.ShowAll();
                // The wall's Draw sets mode 3 and leaves it: its outline and the line after it still show.
                Tried.Pump(() => t.Lit(500, 0) && t.Lit(1500, 1000), 3000);
                Assert.True(t.Lit(500, 0));
                Assert.True(t.Lit(1500, 1000));
            }
        }

        [Fact]
        public void DoubleClick_EditsTheEntityThroughShowTxt()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                MBZhu zhu = t.All<MBZhu>().Single();
                // The handler writes 3500 into ShowTxt's private biaoGao box and accepts it. It
                // returns false for any other form.
                Tried.Answer(f =>
                {
                    if (!(f is ShowTxt)) return false;
                    ((TextBox)typeof(ShowTxt).GetField("biaoGao", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = "3500";
                    return true;
                });
                zhu.DoubleClickEdit();
                Assert.Equal(3500, zhu.BiaoGao);
                // Grips: a click selects the slab, a click on its corner grip and one above move
                // the corner.
                t.Draw.ClearSeleEntityS();
                t.Click(0, 200);
                t.Click(4400, 3000);
                t.Click(4400, 3500);
                // The first ring's third point, the corner at 4400,3000, is expected near the
                // 4400,3500 click. InRange allows 10 units either way.
                Point2d corner = t.All<MBEntity>().Single().AreaList[0][2];
                Assert.Equal(4400, corner.X, 0);
                Assert.InRange(corner.Y, 3490, 3510);
            }
        }

        [Fact]
        public void SlabEdit_TextThatIsNoNumber_KeepsElevationAndThickness()
        {
            using (Tried t = new Tried())
            {
                // Draws a slab 4400 by 3000.
                t.Run("MB_SBBanD_Fun", "0,0", "4400,0", "4400,3000", "0,3000", "end", "end");
                MBEntity ban = t.All<MBEntity>().Single();
                // A value other than the default, so keeping it can be seen.
                ban.BiaoGao = -50;
                Tried.Answer(f =>
                {
                    if (!(f is ShowTxt)) return false;
                    ((TextBox)typeof(ShowTxt).GetField("biaoGao", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = "";
                    return true;
                });
                ban.DoubleClickEdit();
                Assert.Equal(-50, ban.BiaoGao);
                // The thickness label edited in place and left empty.
                ban.ReceiveInput("", new object[] { "GD", ban.BianHao });
                // Empty text for GD leaves the thickness at 100.
                Assert.Equal(100, ban.HouDu);
            }
        }

        [Fact]
        public void HideToggle_HidesPickedTemplateEntities()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                t.Run("MB_YinCang_Fun", "box -100,-100 5000,3100", "end");
                // Visible ends up true on every template entity the box took in.
                Assert.All(t.All<MBBase>(), e => Assert.True(e.Visible));
            }
        }

        [Fact]
        public void ThreeD_OpensTheViewerWithItsResources()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                // Passes if To3D opens exactly one _3DModel form and it closes without throwing.
                Xuan.To3D();
                _3DModel v = Application.OpenForms.OfType<_3DModel>().Single();
                v.Close();
            }
        }

        [Fact]
        public void LinkBeamTable_PairsNamesWithSizes_ThroughTheDialog()
        {
            using (Tried t = new Tried())
            {
                t.Text("LL1", 0, 0);
                t.Text("200x400", 1500, 0);
                t.Draw.ShowAll();
                // Any LLiangShow dialog is accepted as it stands.
                Tried.Answer(f => f is LLiangShow);
                t.Run("MB_MuLianLiang_Fun", "box -500,-500 4000,1000", "end");
                // The size is stored with a capital X even though the label had a lower-case x.
                Assert.Equal("LL1 200X400", t.Host.Values["MBLianLiang"]);
            }
        }

        [Fact]
        public void Analysis_ColumnsBeamsOneKeyAndBeamByPath_FromLinesAndLabels()
        {
            using (Tried t = new Tried())
            {
                // The column and beam layers are set in the document directly instead of being
                // picked.
                t.Host.Values["MBZLine"] = "柱";
                t.Host.Values["MBLLine"] = "梁";
                t.Lines("柱", 0, 0, 400, 0, 400, 400, 0, 400);
                t.Lines("柱", 4000, 0, 4400, 0, 4400, 400, 4000, 400);
                t.Line("梁", 400, 50, 4000, 50);
                t.Line("梁", 400, 350, 4000, 350);
                t.Text("LL1 300x600", 1500, 400);
                t.Draw.ShowAll();
                // ECommon.f is cleared so the window is built during this run, and Single below
                // counts one box.
                ECommon.f = null;
                t.Run("MB_MuBanZhuCalc_Fun", "box -100,-100 4500,500", "end");
                Assert.Equal(2, t.All<MBZhu>().Length);
                // Comparing column lines asks 008's window for the licence module's MainForm.Paral:
                // the window is built (its connection check's box), the module refuses, and no
                // two lines are merged.
                Assert.Contains("wininet.dll", Assert.Single(t.Shown));
                t.Draw.ClearSeleEntityS();
                t.Run("MB_MuBanLiangCalc_Fun", "box -100,-100 4500,1000", "end");
                BeamShape beam = t.All<BeamShape>().Single();
                Assert.Equal("LL1", beam.BianHao);
                // The 300 width comes from the lines at y = 50 and 350, and the 600 height from
                // the label.
                Assert.Equal(new[] { 300, 600 }, new int[] { beam[0].W, beam[0].H });
                // One-key analysis, as its button goes on behind the dongle check: old results go,
                // the same columns and beam come back.
                foreach (Entity e in t.Draw.ToList()) if (e is MBZhu || e is BeamShape) t.Draw.Remove(e);
                // The panel's private methods supply the drawing and recognition settings and the
                // beam labels, as the one-key run uses them.
                Identify ide = new Identify(t.Draw, (List<object>)Call(t.Panel, "getTuZhiSet"));
                ide.AllEnt.LLTxt = (List<IdenJM>)Call(t.Panel, "GetLLTxt");
                ide.StartYiJian((string[])Call(t.Panel, "getShiBieSet"));
                Assert.Equal(2, t.All<MBZhu>().Length);
                Assert.Equal("LL1", t.All<BeamShape>().Single().BianHao);
                // Beam by path: the label, then the path between the columns (picked once the
                // canvas shows what is left).
                t.Draw.Remove(t.All<BeamShape>().Single());
                t.ShowAllAndWait();
                // The pick lands on the LL1 label. The two points run between the column centres,
                // x = 200 to 4200 at y = 200.
                t.Run("MB_SBLiang_Fun", "pick 1600,450", "end", "200,200", "4200,200", "end", "end", "end");
                beam = t.All<BeamShape>().Single();
                Assert.Equal("LL1", beam.BianHao);
                Assert.Equal(600, beam[0].H);
            }
        }

        [Fact]
        public void Columns_ByRectangleAndFromEnclosedRegions()
        {
            using (Tried t = new Tried())
            {
                t.Run("MB_SBZhu_Fun", "0,0", "400,600", "end");
                // Two opposite corners make the rectangle, and Area[2] is the corner typed second.
                Assert.Equal(new Point2d(400, 600), t.All<MBZhu>().Single().Area[2]);
                // Column lines enclosing two regions of a wall: two walls.
                t.Host.Values["MBZLine"] = "柱";
                // A 2000 by 200 outline split by a line at x = 2000 encloses two regions.
                t.Lines("柱", 1000, 0, 3000, 0, 3000, 200, 1000, 200);
                t.Line("柱", 2000, 0, 2000, 200);
                t.Draw.ShowAll();
                t.Run("MB_SBZhuK_Fun", "box 900,-100 3100,300", "end");
                // Each half is 1000 by 200 = 200000. Skip(1) passes over the column drawn by the
                // first command.
                Assert.Equal(new[] { 200000.0, 200000.0 }, t.All<MBZhu>().Skip(1).Select(z => z.Area.Area()));
            }
        }

        [Fact]
        public void ColumnsOneUnitApart_AreNotMerged_AndKeepTheirLinks()
        {
            Func<double, double, double, double, List<Point2d>> rect = (x0, y0, x1, y1) => new List<Point2d> { new Point2d(x0, y0), new Point2d(x1, y0), new Point2d(x1, y1), new Point2d(x0, y1) };
            // Lists each point with its Lower neighbours' points in sorted order, so the link
            // structure can be compared before and after.
            Func<Column, string[]> links = c => c.Points.Select(p => p.Point + ":" + string.Join(" ", p.Lower.Select(n => n.Point.Point).OrderBy(q => q.X).ThenBy(q => q.Y))).ToArray();
            // The left column ends at x = 1000 and the right one starts at 1001: one unit apart.
            Column left = new Column(rect(0, 0, 1000, 1000), true), right = new Column(rect(1001, 500, 2000, 1100), true);
            string[] before = links(left), before2 = links(right);
            // A null result means no merge, and the asserts after it show the refused merge
            // changed neither column's links.
            Assert.Null(left.MergeNew(right));
            Assert.Equal(before, links(left));
            Assert.Equal(before2, links(right));
        }

        [Fact]
        public void Slabs_OneKeyWithHelperLineAndLabel_ThenByPoint()
        {
            using (Tried t = new Tried())
            {
                // Four walls around a 6 x 4 m room, a helper line across it, a thickness label.
                t.Run("MB_SBZhuD_Fun", "0,0", "6000,0", "6000,200", "0,200", "end",
                    "5800,200", "6000,200", "6000,4000", "5800,4000", "end",
                    "0,3800", "5800,3800", "5800,4000", "0,4000", "end",
                    "0,200", "200,200", "200,3800", "0,3800", "end", "end");
                // A helper line across the room at x = 3000.
                t.Run("MB_SBBanFuZhuD_Fun", "3000,200", "3000,3800", "end");
                t.Text("H=150", 1000, 1000);
                t.Draw.ShowAll();
                // The panel's private numbering box is handed to BuBan before each slab command.
                TextBox num = (TextBox)typeof(ETemlate).GetField("Txt_Ban_BianHao", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(t.Panel);
                BuBan.Num = num;
                t.Run("MB_SBBan_Fun");
                // The room, split by the helper line: the labelled half 150 thick, the other at
                // the set thickness, each less half the helper line's 2.4 band; none over the walls.
                MBEntity[] room = t.All<MBEntity>();
                Assert.Equal(new[] { 150.0, 100.0 }, room.Select(b => b.HouDu));
                // Each half of the 5600 wide room is 2800, less 1.2 for half the helper band, so
                // 2798.8 by 3600.
                Assert.All(room, b => Assert.Equal(2798.8 * 3600, b.AreaList.Area(), 0));
                int n = t.All<MBEntity>().Length;
                BuBan.Num = num;
                // A point in the labelled half makes one more slab, 150 thick.
                t.Run("MB_SBBanD_Fun1", "1000,1000", "end");
                Assert.Equal(n + 1, t.All<MBEntity>().Length);
                Assert.Equal(150, t.All<MBEntity>().Last().HouDu);
            }
        }

        [Fact]
        public void ConnectBreakAndRelevel()
        {
            using (Tried t = new Tried())
            {
                // Two 400 by 400 squares that share the edge at x = 400.
                t.Run("MB_SBZhuD_Fun", "0,0", "400,0", "400,400", "0,400", "end", "400,0", "800,0", "800,400", "400,400", "end", "end");
                t.Run("MB_SBLiangD_Fun", "end", "0,1000", "2000,1000", "2000,1300", "0,1300", "end", "end");
                t.Run("MB_SBLiangD_Fun", "end", "2000,1000", "4000,1000", "4000,1300", "2000,1300", "end", "end");
                t.Draw.ShowAll();
                // Joined they make one 800 by 400 column: 320000.
                t.Run("MB_ConnZhu_Fun", "pick 200,0", "pick 600,0", "end");
                Assert.Equal(320000, t.All<MBZhu>().Single().Area.Area(), 0);
                // The two beam outlines, 0 to 2000 and 2000 to 4000, join into one beam from 0 to
                // 4000.
                t.Run("MB_SBLiangCon_Fun", "pick 1000,1000", "pick 3000,1000");
                BeamShape beam = t.All<BeamShape>().Single();
                Assert.Equal(new[] { 0.0, 4000.0 }, new[] { beam[0].Point.X, beam[1].Point.X });
                // Breaking at 2 m leaves a 200 gap in the beam.
                t.Run("MB_SBLiangBreak_Fun", "pick 1000,1000", "2000,1150", "end");
                Assert.Equal(new[] { 0.0, 1900, 2100, 4000 }, Enumerable.Range(0, beam.PointCount).Select(i => beam[i].Point.X));
                // W is 300 at each segment's start and 0 at its end, at 1900 and 4000.
                Assert.Equal(new short[] { 300, 0, 300, 0 }, Enumerable.Range(0, beam.PointCount).Select(i => beam[i].W));
                t.Draw.ClearSeleEntityS();
                Tried.Answer(f =>
                {
                    if (!(f is BiaoGao_From)) return false;
                    ((TextBox)typeof(BiaoGao_From).GetField("biaoGao", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = "-500";
                    return true;
                });
                t.Run("MB_UpdateBG_Fun", "box -100,-100 4100,1400", "end");
                Assert.All(t.All<MBBase>(), e => Assert.Equal(-500, e.BiaoGao));
            }
        }

        [Fact]
        public void SlabBelowTheBeamTop_OverlapsTheBeamFromItsOwnElevation()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                MBEntity ban = t.All<MBEntity>().Single();
                ban.BiaoGao = -100;
                t.Draw.ClearSeleEntityS();
                t.Run("MB_SBCalc_Fun", "box -100,-100 5000,3100", "end");
                // The slab, -100 to -200, still lies within the beam's 300 depth.
                Assert.Equal("(13.2-1.2)*0.1+1.2*0.1", ban.TiJi);
                Assert.Equal("(4+0.3+4)*0.3-0.3*0.1*2-4*0.1*2", t.All<BeamShape>().Single().MianJi);
            }
        }

        [Fact]
        public void ConnectBeams_WhenTheFirstHasTwoSegments()
        {
            using (Tried t = new Tried())
            {
                // The first beam has a middle point at x = 1000, so its path has two segments.
                t.Run("MB_SBLiangD_Fun", "end", "0,1000", "1000,1000", "2000,1000", "2000,1300", "1000,1300", "0,1300", "end", "end");
                t.Run("MB_SBLiangD_Fun", "end", "2000,1000", "4000,1000", "4000,1300", "2000,1300", "end", "end");
                t.ShowAllAndWait();
                t.Run("MB_SBLiangCon_Fun", "pick 1000,1000", "pick 3000,1000");
                BeamShape beam = t.All<BeamShape>().Single();
                // The joined beam keeps the first beam's 1000 point, and the shared point at 2000
                // is dropped.
                Assert.Equal(new[] { 0.0, 1000, 4000 }, Enumerable.Range(0, beam.PointCount).Select(i => beam[i].Point.X));
            }
        }

        [Fact]
        public void Backup_OfAFileWithADateInItsName_IsKeptByTheCleanup()
        {
            string src = Path.Combine(Path.GetTempPath(), "plan-2016-01-01.egc");
            File.WriteAllText(src, "");
            // The backup goes into 文件备份 under the source name followed by a dash, and Single
            // requires exactly one match.
            EStep.SaveBack(src);
            string backup = Directory.GetFiles(Application.StartupPath + "\\文件备份\\", "plan-2016-01-01-*").Single();
            // The cleanup must leave this backup in place. The file and its source are deleted by
            // hand afterwards.
            EStep.DeleteBackup();
            Assert.True(File.Exists(backup));
            File.Delete(backup);
            File.Delete(src);
        }

        [Fact]
        public void SplitLine_SplitsTheSlabAndBeamItCrosses()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                // A split line at x = 2000 crossing the whole layout.
                t.Run("MB_SBPartLine_Fun", "2000,-200", "2000,3200", "end");
                PartLine pl = t.All<PartLine>().Single();
                // The compute button's work behind its dongle check: each template entity split.
                foreach (MBBase e in t.All<MBBase>())
                {
                    List<Entity> parts = e.CalcPartLine(pl.GetLines(), pl.Bound);
                    // A null from CalcPartLine adds nothing. The column, at 0 to 400, stays whole.
                    if (parts != null) t.Draw.AddEntityS(parts);
                }
                // The 4400 by 3000 slab splits into 2000 and 2400 wide parts.
                Assert.Equal(new[] { 2000 * 3000.0, 2400 * 3000.0 }, t.All<MBEntity>().Select(b => b.AreaList.Area()));
                Assert.Equal(new[] { "400-2000", "2000-4400" }, t.All<BeamShape>().Select(b => b[0].Point.X + "-" + b[1].Point.X));
                Assert.Single(t.All<MBZhu>());
            }
        }

        [Fact]
        public void QuantityTable_GoesTo008sWindow_WhichHasNoTableBehindItsGate()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                DataTable dt = NewBianCalc.GetLiaoBiao(t.All<MBBase>().ToList(), new List<BELine2d>(), new List<CirZhu>());
                // Each row reads type|BianHao|MianJi|TiJi. The beam's MianJi is prefixed with its
                // DiMian, 1.2.
                Assert.Equal(new[] { "柱|Q1|(0.4+0.4+0.4+0.4)*3-0.4*0.1*2-0.3*0.3|0.16*3|", "梁|L1|1.2+(4+0.3+4)*0.3-0.3*0.1*2-4*0.1*2|1.2*0.3|" },
                    dt.Rows.Cast<DataRow>().Take(2).Select(r => string.Join("|", r.ItemArray)));
                Assert.StartsWith("板|B1|13.2-1.2+", string.Join("|", dt.Rows[2].ItemArray));
                // As the button goes on behind its dongle check: the window is built (its
                // connection check's box), then handed the table. Its grid is made by its Load,
                // behind the licence gate (showing it in the host ends the program there), so
                // SetData refuses with its message.
                ECommon.f = null;
                Call(t.Panel, "NewFrom");
                ECommon.f.SetData(dt);
                // Two messages: the connection box shown when the window is built, then the one
                // SetData shows.
                Assert.Equal(2, t.Shown.Count);
                Assert.Equal("1372", t.Shown[1]);
            }
        }

        [Fact]
        public void FormulaText_GroupsTermsOfOneHeight()
        {
            // A static setting; each formula test sets it before building text.
            YunSuan.MiJiWeiShu = 2;
            // Terms of one height, 3, are grouped: 2.5 and 1.2 become (2.5+1.2)*3.
            Assert.Equal("+(2.5+1.2)*3", new YunSuan(2500, 3000).HeBing(new List<YunSuan> { new YunSuan(1200, 3000) }));
            // The false flag makes the term negative, and two equal terms become one term times 2.
            Assert.Equal("-2.5*3*2", new YunSuan(2500, 3000, 1, false).HeBing(new List<YunSuan> { new YunSuan(2500, 3000, 1, false) }));
        }

        [Fact]
        public void FaceStrips_OneStartingBeforeAnotherOfTheSameHeight_IsCutAtItsStart()
        {
            EBian strip = new EBian(new Point2d(0, 0), new Point2d(1000, 0), 3000, 0, 1, false);
            EBian other = new EBian(new Point2d(-500, 0), new Point2d(500, 0), 3000, 0, 1, false);
            // False: the other strip is not dropped but cut. YS.w is then the 500 that is kept.
            Assert.False(strip.IsDelRepeat(other));
            // Only the part before the strip stays, so the overlap is not deducted twice.
            Assert.Equal(new[] { -500.0, 0, 500 }, new[] { other.Sp.X, other.Ep.X, other.YS.w });
        }

        [Fact]
        public void FormulaText_OfASingleFace_CountsItOnce()
        {
            YunSuan.MiJiWeiShu = 2;
            MBZhu zhu = new MBZhu { listMian = new List<EBian> { new EBian(new Point2d(0, 0), new Point2d(2500, 0), 0, 3000) } };
            zhu.SuanShiHeBing();
            // One face gives a plain product, with no brackets and no count.
            Assert.Equal("2.5*3", zhu.MianJi);
        }

        [Fact]
        public void Settings_RoundTripThroughConfigFile()
        {
            // The ConF folder must exist before SaveConfig can write into it.
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "ConF"));
            EStep step = EStep.GetModel();
            step.LBianHao = "KL7+";
            step.WuCha = 30;
            step.SaveConfig();
            // Calling GetModel again reads the values back from the file.
            EStep back = EStep.GetModel();
            Assert.Equal("KL7+", back.LBianHao);
            Assert.Equal(30, back.WuCha);
            // LBianHao and WuCha are set back to L1+ and 50 and saved, since later runs read the
            // same file.
            back.LBianHao = "L1+";
            back.WuCha = 50;
            back.SaveConfig();
        }
    }
}
