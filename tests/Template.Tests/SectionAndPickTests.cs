/*
 * Drives the section editor and the layer-picking commands end to end through the host form, then
 * checks the entities and document values they leave. The helpers read private fields by
 * reflection, draw and name outlines in the editor, open the editor from the menu, and place
 * sections along paths before running the quantity command over a box. Each test works inside one
 * Tried, which it disposes. The section tests first delete the 剖面图形 folder under the startup path,
 * so the menu holds only the sections saved in that run. t.Draw must point at the canvas the next
 * command targets: the editor's ProDraw while drawing, and the host's Draw once the editor is
 * closed.
 */
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Snow;
using Xunit;

namespace Template.Tests
{
    public class SectionAndPickTests
    {
        /// <summary>
        /// Reads a private instance field by name and casts it to T. A wrong name gives a null
        /// FieldInfo, so GetValue throws NullReferenceException; a wrong type throws
        /// InvalidCastException.
        /// </summary>
        static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        /// <summary>
        /// Single throws when no item, or more than one, has exactly this text, so two sections
        /// saved under one name would fail here.
        /// </summary>
        static ToolStripMenuItem Item(ToolStripMenuItem menu, string text)
        {
            return menu.DropDownItems.OfType<ToolStripMenuItem>().Single(i => i.Text == text);
        }

        /// <summary>Draws a closed outline on the editor's canvas and saves it under a name.</summary>
        static void DrawAndSave(Tried t, Profile p, string name, params string[] points)
        {
            // Commands act on t.Draw, so it is pointed at the editor's own canvas before the
            // outline is typed in.
            t.Draw = Field<SnowDraw>(p, "ProDraw");
            // Each point string answers one prompt of the outline command, and the trailing "end"
            // ends the input.
            t.Run("MB_ProFile_Fun", points.Concat(new[] { "end" }).ToArray());
            // The handler is registered before the save click below. It fills a proName form's txt
            // box with the name and returns true, and returns false for any other form.
            Tried.Answer(f =>
            {
                if (!(f is proName)) return false;
                Field<TextBox>(f, "txt").Text = name;
                return true;
            });
            Field<ToolStripButton>(p, "toolStripButton1").PerformClick();
        }

        /// <summary>Opens the section editor from the host's 剖面 menu.</summary>
        static Profile OpenEditor(Tried t, out ToolStripMenuItem pro)
        {
            pro = t.Host.menuStrip.Items.OfType<ToolStripMenuItem>().Single(i => i.Text == "剖面");
            Item(pro, "剖面编辑").PerformClick();
            // Single expects exactly one open Profile form, so an editor still open from an
            // earlier step makes this throw.
            Profile p = Application.OpenForms.OfType<Profile>().Single();
            // Waits, with a limit of 500, until the new form reports Visible before it is used.
            Tried.Pump(() => p.Visible, 500);
            return p;
        }

        /// <summary>Places section A along each path, then counts the quantities inside the box.</summary>
        static BELine2d[] PlaceAndCount(Tried t, ToolStripMenuItem pro, string box, params string[] paths)
        {
            // Placing starts its registered command; the run here answers its prompts.
            foreach (string path in paths)
            {
                // Clicking A's 放置 item again for each path starts a fresh placing command every
                // time.
                Item(Item(pro, "A"), "放置").PerformClick();
                t.Run(null, path.Split(' ').Concat(new[] { "end" }).ToArray());
            }
            // The view is fitted to everything first, so the box given to the calculation covers
            // entities that are on screen.
            t.Draw.ShowAll();
            t.Run("MB_SBCalc_Fun", box, "end");
            // The tests index the result in placing order: placed[0] is the first path.
            return t.All<BELine2d>();
        }

        [Fact]
        public void SectionEditor_SavedSectionsArePlacedAndEdited_QuantitiesFromTheSection()
        {
            // Removing this folder clears out sections saved by earlier runs.
            string dir = Path.Combine(Application.StartupPath, "剖面图形");
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            using (Tried t = new Tried())
            {
                ToolStripMenuItem pro;
                Profile p = OpenEditor(t, out pro);
                // The grid's line x = 500 shows on the black canvas.
                t.Draw = Field<SnowDraw>(p, "ProDraw");
                Assert.True(t.Lit(500, 250));
                // A is 200 by 500 and B is 300 by 300, in drawing units.
                DrawAndSave(t, p, "A", "0,0", "200,0", "200,500", "0,500");
                DrawAndSave(t, p, "B", "0,0", "300,0", "300,300", "0,300");
                p.Close();
                t.Draw = t.Host.Draw;
                // Each new section goes right after 剖面编辑, so the newest, B, comes before A.
                Assert.Equal(new[] { "剖面编辑", "B", "A" }, pro.DropDownItems.Cast<ToolStripItem>().Select(i => i.Text));

                // The first path runs 3000 along the x axis and the second 2000 along y = 2000,
                // both inside the box.
                BELine2d[] placed = PlaceAndCount(t, pro, "box -100,-100 3100,2300", "0,0 3000,0", "0,2000 2000,2000");
                Assert.Equal(new[] { "A", "A" }, placed.Select(b => b.BianHao));
                // Section A, 200 x 500 (0.1 m2), along 3 m and 2 m: its four faces times each
                // length, and its area (times the edge count, 0) last.
                Assert.Equal("0.2*3*2+0.5*3*2+0.1*0", placed[0].MianJi);
                // 0.1 m2 times 3 m gives 0.3; the second, 0.1 times 2 m, gives 0.2.
                Assert.Equal(0.3, placed[0].TiJi);
                Assert.Equal("0.2*2*2+0.5*2*2+0.1*0", placed[1].MianJi);
                Assert.Equal(0.2, placed[1].TiJi);

                // Editing B reopens the editor with B's saved outline, and the title ends in --B.
                Item(Item(pro, "B"), "编辑").PerformClick();
                Profile edit = Application.OpenForms.OfType<Profile>().Single();
                Assert.EndsWith("--B", edit.Text);
                // The reloaded outline comes back as a single BELine entity.
                Assert.Single(Field<SnowDraw>(edit, "ProDraw").ToList().OfType<BELine>());
                edit.Close();
            }
        }

        [Fact]
        public void PlacedSection_OnAnLPath_TakesTheVolumeOfItsCentreLine()
        {
            string dir = Path.Combine(Application.StartupPath, "剖面图形");
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            using (Tried t = new Tried())
            {
                ToolStripMenuItem pro;
                Profile p = OpenEditor(t, out pro);
                DrawAndSave(t, p, "A", "0,0", "200,0", "200,500", "0,500");
                p.Close();
                t.Draw = t.Host.Draw;
                // 0.1 m2 times the centre line, halfway between the faces: 4.8 m and 5.7 m.
                BELine2d[] placed = PlaceAndCount(t, pro, "box -1000,-1000 5000,5000", "0,0 3000,0 3000,2000", "0,4000 4000,4000 4000,2500");
                // On each bend the two 0.5 faces differ, 4.6 inside and 5 outside, and their mean
                // is the 4.8 centre line.
                Assert.Equal("0.2*4.8*2+0.5*4.6+0.5*5+0.1*0", placed[0].MianJi);
                // 0.1 times 4.8 gives 0.48, and 0.1 times 5.7 gives 0.57.
                Assert.Equal(new[] { 0.48, 0.57 }, placed.Select(b => b.TiJi));
            }
        }

        [Fact]
        public void TagColumnsThenBeams_OneAtATime_StoresBothAndHidesOnlyTheColumns()
        {
            using (Tried t = new Tried())
            {
                t.Line("COL", 0, 0, 400, 0);
                t.Line("BEAM", 400, 50, 6000, 50);
                t.Draw.ShowAll();
                // Point 200,0 lies only on the COL line, so that is the layer picked.
                t.Run("MB_SBZhuLine_Fun", "pick 200,0", "end");
                // Visible true is hidden in Snow: the picked column layer, not the beams.
                Assert.Equal(new[] { true, false }, t.All<DbLine>().Select(l => l.Visible));
                t.Run("MB_SBLiangLine_Fun", "pick 3000,50", "end");
                // Each command stores its picked layer under its own document key, and the beam
                // command leaves the column key as it was.
                Assert.Equal("COL", t.Host.Values["MBZLine"]);
                Assert.Equal("BEAM", t.Host.Values["MBLLine"]);
            }
        }
    }
}
