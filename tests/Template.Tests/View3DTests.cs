/*
 * Checks that the 3D window's embedded resources hold images the runtime's own ResourceReader can
 * read, then builds a layout through Tried, opens the 3D view, presses its view and beam buttons,
 * and checks the camera direction and the visibility of the matching entities.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Snow;
using Xunit;

namespace Template.Tests
{
    public class View3DTests
    {
        static object Field(object o, string name)
        {
            // If no such field exists, GetField returns null and GetValue then throws a
            // NullReferenceException.
            return o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        [Fact]
        public void ThreeD_ImagesInTheRuntimesFormat_ShowsTheEntities_ViewAndTypeButtonsWork()
        {
            // The runtime's own reader reads the window's images, so no System.Resources.Extensions
            // has to be found beside the program that loads the assembly.
            foreach (string n in new[] { "Template._3DModel.resources", "Template.Properties.Resources.resources" })
                using (ResourceReader r = new ResourceReader(typeof(_3DModel).Assembly.GetManifestResourceStream(n)))
                    Assert.Contains(r.Cast<DictionaryEntry>(), e => e.Value is System.Drawing.Image || e.Value is ImageListStreamer);
            using (Tried t = new Tried())
            {
                // Layout runs the column, beam, slab and calc commands, so the 3D view has beams
                // to show.
                t.Layout();
                Xuan.To3D();
                // Single fails the test unless exactly one _3DModel form is open after To3D.
                _3DModel v = Application.OpenForms.OfType<_3DModel>().Single();
                SnowDraw3D d = (SnowDraw3D)Field(v, "draw3D");
                ((ToolStripItem)Field(v, "toolStripLabel4")).PerformClick();
                Vector3d eye = (Vector3d)Field(d, "eye");
                Assert.True(eye.X < 0 && eye.Y < 0 && eye.Z > 0);
                ((ToolStripItem)Field(v, "Btn_Liang")).PerformClick();
                List<Entity> beams = new List<Entity>();
                // Entities are picked only by their ToString text.
                d.ForEach(e => { if (e.ToString() == "梁面") beams.Add(e); });
                // Without this check, Assert.All would pass on an empty list.
                Assert.NotEmpty(beams);
                Assert.All(beams, e => Assert.True(e.Visible));
                v.Close();
            }
        }
    }
}
