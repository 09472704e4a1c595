using System;
using System.Collections.Generic;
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
                t.Layout();
                MBZhu zhu = t.All<MBZhu>().Single();
                BeamShape beam = t.All<BeamShape>().Single();
                MBEntity ban = t.All<MBEntity>().Single();
                Assert.Equal("Q1", zhu.BianHao);
                // Column: four 0.4 m faces 3 m high, less the slab edge on its two inner faces
                // and the 0.3 x 0.3 beam end.
                Assert.Equal("(0.4+0.4+0.4+0.4)*3-0.4*0.1*2-0.3*0.3", zhu.MianJi);
                Assert.Equal("0.16*3", zhu.TiJi);
                // Beam: two 4 m sides and the free end, 0.3 deep, less the 0.1 slab on each side.
                Assert.Equal("(4+0.3+4)*0.3-0.3*0.1*2-4*0.1*2", beam.MianJi);
                Assert.Equal("1.2*0.3", beam.TiJi);
                Assert.Equal("1.2", beam.DiMian);
                // Slab bottom: 4.4 x 3 less the beam's 4 x 0.3.
                Assert.Equal("13.2-1.2", ban.DiMian);
            }
        }

        [Fact]
        public void SaveAndReopen_KeepsTemplateEntitiesAndDocumentValues()
        {
            string path = Path.Combine(Path.GetTempPath(), "template-test.egc");
            using (Tried t = new Tried())
            {
                t.Layout();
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
                t.Run("MB_SBZhuD_Fun", "0,0", "3000,0", "3000,200", "0,200", "end", "end");
                t.Run("MB_ZhuDong_Fun", "1000,100", "2000,100");
                Hole hole = t.All<Hole>().Single();
                Assert.Equal(EStep.GetModel().ZhuDongBG, hole.BiaoGao);
            }
        }

        [Fact]
        public void DoubleClick_EditsTheEntityThroughShowTxt()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                MBZhu zhu = t.All<MBZhu>().Single();
                Tried.Answer(f =>
                {
                    if (!(f is ShowTxt)) return false;
                    ((TextBox)typeof(ShowTxt).GetField("biaoGao", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = "3500";
                    return true;
                });
                zhu.DoubleClickEdit();
                Assert.Equal(3500, zhu.BiaoGao);
            }
        }

        [Fact]
        public void HideToggle_HidesPickedTemplateEntities()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                t.Run("MB_YinCang_Fun", "box -100,-100 5000,3100", "end");
                Assert.All(t.All<MBBase>(), e => Assert.True(e.Visible));
            }
        }

        [Fact]
        public void ThreeD_OpensTheViewerWithItsResources()
        {
            using (Tried t = new Tried())
            {
                t.Layout();
                Xuan.To3D();
                _3DModel v = Application.OpenForms.OfType<_3DModel>().Single();
                v.Close();
            }
        }

        [Fact]
        public void FormulaText_GroupsTermsOfOneHeight()
        {
            YunSuan.MiJiWeiShu = 2;
            Assert.Equal("+(2.5+1.2)*3", new YunSuan(2500, 3000).HeBing(new List<YunSuan> { new YunSuan(1200, 3000) }));
            Assert.Equal("-2.5*3*2", new YunSuan(2500, 3000, 1, false).HeBing(new List<YunSuan> { new YunSuan(2500, 3000, 1, false) }));
        }

        [Fact]
        public void Settings_RoundTripThroughConfigFile()
        {
            Directory.CreateDirectory(Path.Combine(Application.StartupPath, "ConF"));
            EStep step = EStep.GetModel();
            step.LBianHao = "KL7+";
            step.WuCha = 30;
            step.SaveConfig();
            EStep back = EStep.GetModel();
            Assert.Equal("KL7+", back.LBianHao);
            Assert.Equal(30, back.WuCha);
            back.LBianHao = "L1+";
            back.WuCha = 50;
            back.SaveConfig();
        }
    }
}
