/*
 * Builds MBZhu, CirZhu, BeamShape and MBEntity entities from lines the user picks in a SnowDraw
 * drawing, and edits, splits and tabulates those entities. Loaaad registers command names with
 * SnowDraw. Each button handler gets the current SnowDraw from the host, stops if getKey reports a
 * failure, and then runs a command by name, so the real work runs in a handler that receives the
 * Editor as its object argument. Layer names picked for column and beam lines are stored as
 * "\r"-joined strings under attribute keys, and getTuZhiSet reads them back before any analysis.
 * Number boxes ending in "+" advance through IncreaseFilling after each placed entity, TextChanged
 * handlers save inputs through EStep.GetModel().SaveConfig(), and a 3000 ms timer drives save
 * prompts and periodic backups.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Arith;
using E筋模板;
using Snow;
using System.Threading;
namespace Template
{
    /// <summary>
    /// The Snow host exposes this control under the given ControlName. The [LoadingEvent] method
    /// Loaaad registers the drawing commands, and ETemlate_Load restores the saved inputs into the
    /// text boxes.
    /// </summary>
    [SnowAttribute(ControlName = "模板计算")]
    public class ETemlate : UserControl
    {
        private Button Btn_ShiBie_LiangXian;
        private Button Btn_ShiBie_ZhuXian;
        private Label label1;
        private TextBox Txt_Ban_BianHao;
        private Label label4;
        private TextBox Txt_Ban_HouDu;
        private GroupBox groupBox1;
        private GroupBox groupBox3;
        private Button Btn_ShiBie_Start;
        private Button Btn_B_Xian;
        private Button Btn_B_Dian;
        private TabControl MB_TPage;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private GroupBox groupBox2;
        private Button Btn_Z_Xian;
        private Button Btn_Z_Dian;
        private Label label3;
        private TextBox TxtQiangHeigh;
        private Label label2;
        private TextBox TxtZhuNum;
        private GroupBox groupBox5;
        private Button Btn_L_Xian;
        private Button Btn_L_Dian;
        private Label label7;
        private TextBox TxtLiangGD;
        private Label label8;
        private TextBox TxtLiangNum;
        private Button Btn_B_Hua;
        private TabPage tabPage3;
        private GroupBox groupBox4;
        private Button button2;
        private Button button1;
        private Button Btn_3d;
        private Button Btn_Calc;
        private GroupBox groupBox7;
        private Button Btn_ChangeEntity;
        private Button Btn_B_ZhuDong;
        private GroupBox groupBox6;
        private Button btn_calcPartLine;
        private Button btn_addPartLine;
        private Button Btn_ShowLZB;
        private System.Windows.Forms.Timer timer1;
        private Button Btn_BreaKLiang;
        private Button Btn_Sigle;
        private TabPage tabPage4;
        private Button Btn_UpdateBG;
        private GroupBox boxLianLiang;
        private Button Btn_LLiang_Show;
        private Button Btn_LLiang_ShiQu;
        private TextBox TxtQiangHeigh1;
        private Label label5;
        private Button Btn_ShiBie_StartArea;
        private Button Btn_LiangCalc;
        private Button Btn_ZhuCalc;
        private Button Btn_ConLiang;
        private Button btn_Arrangement;
        private GroupBox groupBox8;
        private Button Btn_Zhu_ZhuDong;
        private TextBox txt_zhuDongBG;
        private Button Btn_B_FuZhuXian;
        private CheckBox CB_IsChongFu;
        private Button Btn_Z_Kuang;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Threshold read by timer1_Tick. Once BanBox.jishu, which grows by 3 on each 3000 ms tick,
        /// reaches Data6 * 60, a SaveTip dialog opens.
        /// </summary>
        public static int Data6 = 0;

        /// <summary>
        /// A rubber-band rectangle used as the live preview during two-corner picks. Spt stays at
        /// the first click, and MovePoint moves Ept with the cursor. Each Draw rebuilds a BanBox
        /// from the two corners, so the outline follows the cursor without any cached geometry.
        /// </summary>
        private class myBox : Entity
        {
            public Point2d Spt;
            public Point2d Ept;
            /// <summary>
            /// Stays null until the first Draw and is then replaced on every redraw with the corner
            /// points of the current BanBox.
            /// </summary>
            public List<Point2d> Pts = null;
            public myBox(Point2d p1, Point2d p2)
            {
                Spt = p1; Ept = p2;
                color = Color.Yellow;
            }
            public override void Draw(Geometry e)
            {
                BanBox box = new BanBox(new Point2d[] { Spt, Ept });
                e.DrawLine(Spt, Ept);
                // The four corners combine the box's MX/NX and MY/NY values pairwise. The four
                // DrawLine calls below join them into the outline, and the first DrawLine adds the
                // diagonal between the picked points.
                Point2d mm = new Point2d(box.MX, box.MY);
                Point2d mn = new Point2d(box.MX, box.NY);
                Point2d nn = new Point2d(box.NX, box.NY);
                Point2d nm = new Point2d(box.NX, box.MY);
                e.DrawLine(nm, mm);
                e.DrawLine(nn, mn);
                e.DrawLine(nn, nm);
                e.DrawLine(mm, mn);
                Pts = box.GetPts();
            }
        }
        public ETemlate()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Attribute keys used with SnowAttribute "addValue" and "GetValue". The first two hold the
        /// picked column and beam layer names as "\r"-joined strings, and the third holds the 连梁
        /// section table that GetLLTxt parses.
        /// </summary>
        private string Attr_Mb_ZhuLinee = "MBZLine";
        private string Attr_Mb_LiangLine = "MBLLine";
        private string Attr_Mb_LianLiang = "MBLianLiang";
        private void SetToolTip()
        {
            // The tooltip documents the two-integer, single-space format that
            // txt_zhuDongBG_TextChanged expects, e.g. "200 -200".
            ToolTip toolTip1 = new ToolTip();
            toolTip1.SetToolTip(txt_zhuDongBG, "格式:200 -200(洞高 洞相对高度)");
        }
        /// <summary>
        /// Runs Profile.Loadstep, then binds each command name to a handler taking the Editor as
        /// object. Button handlers later call draw.Command with these exact strings, so renaming a
        /// string on one side alone breaks that button. Some names route to static helpers on
        /// BuBan, BanFuZhu, BeamShape, MBZhu, Hole and NewBianCalc instead of methods here.
        /// </summary>
        [LoadingEvent]
        private void Loaaad(object obj)
        {
            Profile.Loadstep();
            SnowDraw.RegisterCommand("MB_SBLiangLine_Fun", ShiBie_LiangLine);
            SnowDraw.RegisterCommand("MB_SBZhuLine_Fun", ShiBie_ZhuLine);
            SnowDraw.RegisterCommand("MB_SBLianXu_Fun", ShiBie_LianXun);
            SnowDraw.RegisterCommand("MB_MuLianLiang_Fun", LianLiang_Fun);
            SnowDraw.RegisterCommand("MB_MuBanZhuCalc_Fun", ZhuCalc);
            SnowDraw.RegisterCommand("MB_MuBanLiangCalc_Fun", LiangCalc);
            SnowDraw.RegisterCommand("MB_SBBan_Fun", BuBan.Calc_Ban);
            SnowDraw.RegisterCommand("MB_SBBanD_Fun", Calc_Ban_Dian);
            SnowDraw.RegisterCommand("MB_SBBanFuZhuD_Fun", BanFuZhu.DrawTool);
            SnowDraw.RegisterCommand("MB_SBBanD_Fun1", BuBan.Calc_Ban_Dian1);
            SnowDraw.RegisterCommand("MB_SBZhu_Fun", Calc_Zhu);
            SnowDraw.RegisterCommand("MB_SBArcLiang_Fun", ShiQuArcLiang);
            SnowDraw.RegisterCommand("MB_SBZhuD_Fun", Calc_Zhu_Dian);
            SnowDraw.RegisterCommand("MB_SBZhuK_Fun", Calc_Zhu_Kuang);
            SnowDraw.RegisterCommand("MB_SBLiang_Fun", NewCalc_Liang);
            SnowDraw.RegisterCommand("MB_SBLiangD_Fun", Calc_Liang_Dian);
            SnowDraw.RegisterCommand("MB_SBPartLine_Fun", PartLine_Fun);
            SnowDraw.RegisterCommand("MB_SBBanDong_Fun", Calc_Ban_Dong);
            SnowDraw.RegisterCommand("MB_YinCang_Fun", YinCang_Fun);
            SnowDraw.RegisterCommand("MB_UpdateBG_Fun", UpdateBG_Fun);
            SnowDraw.RegisterCommand("MB_SBLiangBreak_Fun", BeamShape.BreakLiang);
            SnowDraw.RegisterCommand("MB_SBLiangCon_Fun", BeamShape.ConLiang);
            SnowDraw.RegisterCommand("MB_ConnZhu_Fun", MBZhu.ConnZhu);
            SnowDraw.RegisterCommand("MB_ZhuDong_Fun", Hole.ZhuDong_Fun);
            SnowDraw.RegisterCommand("MB_SBCalc_Fun", NewBianCalc.Calc_MianJi);
            EHelp.AddHelp((MenuStrip)SnowAttribute.Command("MenuStrip"));
            SetToolTip();
        }
        #region 梁柱线识别
        /// <summary>
        /// Every button handler below follows this shape: fetch the SnowDraw through the host,
        /// return if there is none, return if getKey shows its message, then invoke the registered
        /// command so that it runs with an Editor.
        /// </summary>
        private void Btn_ShiBie_ZhuXian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBZhuLine_Fun");
        }
        private void Btn_ShiBie_LiangXian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBLiangLine_Fun");
        }
        //拾取梁线
        private void ShiBie_LiangLine(object dc)
        {
            // The prompt text doubles as a mode switch inside ShiBie_Line. "拾取梁线" hides the picked
            // layers afterwards, and "拾取柱线" also accepts circles.
            ShiBie_Line(dc, "拾取梁线", Attr_Mb_LiangLine);
        }
        private void ShiBie_ZhuLine(object dc)
        {
            ShiBie_Line(dc, "拾取柱线", Attr_Mb_ZhuLinee);
        }
        private void ShiBie_Line(object dc, string layer, string attrName, bool IsLianXu = false)
        {
            // Clears any previous selection so only entities picked at this prompt are recorded as
            // layers.
            Editor t = (Editor)dc;
            t.ClearSeleEntityS();
            Action<string, bool> FF = null;
            // Sets Visible on every entity of one layer and redraws. The selection filter calls it
            // for each candidate it accepts, so a candidate's whole layer becomes visible during
            // picking.
            FF = delegate(string LName, bool show)
            {
                t.ForEach(F =>
                {
                    if (F.Layer == LName) F.Visible = show;
                });
                t.Created();
                t.Draw();
            };
            // Lines, arcs and polylines are accepted on any layer. Circles are accepted only when
            // the prompt text contains "柱", which among the callers here is the column prompt.
            PromptEntitySResult res = t.SelectEntityS(layer, (Entity e) =>
                {
                    if (e is DbLine)
                    {
                        FF(e.Layer, true);
                        return true;
                    }
                    else if (e is DbArc)
                    {
                        FF(e.Layer, true);
                        return true;
                    }
                    else if (e is DbPolyline)
                    {
                        FF(e.Layer, true);
                        return true;
                    }
                    else if (layer.Contains("柱") && e is DbCircle)
                    {
                        FF(e.Layer, true);
                        return true;
                    }
                    return false;
                });
            if (res.Status == PromptStatus.OK)
            {
                // One layer name is added per picked entity, so several picks on one layer repeat
                // it (e.g. two picks on "COL" store "COL\rCOL"). getTuZhiSet splits the value back
                // into a list, and the Contains checks are unaffected by the repeats.
                List<string> Layers = new List<string>();
                foreach (Entity item in res.Value)
                {
                    Layers.Add(item.Layer);
                    // The condition reduces to IsLianXu || layer == "拾取梁线". The picked layers are
                    // hidden after a beam pick and during continuous picking, and they stay
                    // visible after a single column pick.
                    if (IsLianXu || (!IsLianXu && layer == "拾取梁线"))
                        FF(item.Layer, false);
                }
                string Att_v = string.Join("\r", Layers.ToArray());
                // Overwrites the whole stored value under attrName, so each pick replaces, not
                // extends, the previous layer list.
                SnowAttribute.Command("addValue", attrName, Att_v);
                // After a single column pick, only the picked layers are hidden (Visible true) and
                // every other entity is made visible again.
                if (!IsLianXu && layer == "拾取柱线")
                    t.ForEach(F =>
                    {
                        if (Layers.Contains(F.Layer)) F.Visible = true;
                        else F.Visible = false;
                    });
                t.Created();
                // Continuous mode chains straight into a beam-line pick with IsLianXu true. That
                // inner call stores the beam layers and commits on its own before this outer call
                // draws and commits.
                if (IsLianXu && layer == "拾取柱线")
                    ShiBie_Line(dc, "拾取梁线", Attr_Mb_LiangLine, true);
                t.Draw();
                t.Commit();
            }
        }
        #endregion
        #region 柱分析
        private void Btn_ZhuCalc_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_MuBanZhuCalc_Fun");
        }
        /// <summary>
        /// Requires stored column layers and returns silently if the list is empty. The selection
        /// takes existing MBZhu and CirZhu plus lines, polylines and circles on column layers, and
        /// needs at least two entities. Old MBZhu and CirZhu are removed inside one undo record, so
        /// re-running the analysis on an area replaces them. ZhuShiBie works on the current number
        /// settings, and attrs[0] is copied back to TxtZhuNum afterwards, so any change the
        /// identifier makes to that slot becomes the next number.
        /// </summary>
        public void ZhuCalc(object obj)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            List<string> zhuLayers = (List<string>)getTuZhiSet()[0];
            if (zhuLayers.Count == 0) return;
            Editor t = (Editor)obj;
            PromptEntitySResult SSele = t.SelectEntityS("请选择对象", (Entity e) =>
             {
                 if (e is MBZhu || e is CirZhu) return true;
                 else if (e is DbLine || e is DbPolyline || e is DbCircle)
                 {
                     return zhuLayers.Contains(e.Layer);
                 }
                 return false;
             });
            if (SSele.Status != PromptStatus.OK) return;
            // A single picked entity ends the command without changes.
            if (SSele.Value.Length < 2) return;
            t.StartRecord();
            foreach (Entity ent in SSele.Value)
            {
                if (ent is MBZhu || ent is CirZhu) t.Remove(ent);
            }
            t.EndRecord();
            List<Entity> ents = SSele.Value.ToList();
            if (ents.Count < 2) return;
            // Positional array: [0] column number, [1] column height from TxtQiangHeigh1, [2] beam
            // height, [3] slab number, [4] slab thickness. Identify reads and writes by index, so
            // the order must not change.
            string[] attrs = getShiBieSet();
            Identify ide = new Identify(draw);
            ide.AllEnt.ZhuEnts(ents, true);
            ide.ZhuShiBie(attrs, true);
            TxtZhuNum.Text = attrs[0];
        }
        #endregion
        #region 连梁分析
        private void Btn_LiangCalc_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_MuBanLiangCalc_Fun");
        }
        /// <summary>
        /// Needs both the column and the beam layer lists non-empty, otherwise it shows the message
        /// and stops. The selection takes texts, BeamShape and MBZhu entities, plus lines and
        /// polylines that are not on a column layer. Old BeamShape entities are removed under one
        /// undo record. MBZhu and CirZhu are kept as context, and everything else goes to the
        /// identifier as beam lines and texts.
        /// </summary>
        public void LiangCalc(object obj)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            Editor t = (Editor)obj;
            List<object> lists = getTuZhiSet();
            if (lists == null || lists.Count != 2) { MessageBox.Show("请先识别梁柱墙线"); return; }
            var zhuLayers = (List<string>)lists[0];
            var liangLayers = (List<string>)lists[1];
            if (zhuLayers == null || zhuLayers.Count == 0 || liangLayers == null || liangLayers.Count == 0) { MessageBox.Show("请先识别梁柱墙线"); return; }
            PromptEntitySResult SSele = t.SelectEntityS("请选择对象", (Entity e) =>
            {
                if (e is DbText || e is BeamShape || e is MBZhu)
                {
                    return true;
                }
                else if (e is DbLine || e is DbPolyline)
                {
                    return !zhuLayers.Contains(e.Layer);
                }
                return false;
            });
            if (SSele.Status != PromptStatus.OK) return;
            if (SSele.Value.Length < 2) return;
            List<MBZhu> zhuTemp = new List<MBZhu>();
            List<CirZhu> zhu1Temp = new List<CirZhu>();
            List<Entity> liangTemp = new List<Entity>();
            t.StartRecord();
            foreach (Entity ent in SSele.Value)
            {
                if (ent is BeamShape)
                    t.Remove(ent);
                else if (ent is MBZhu)
                    zhuTemp.Add((MBZhu)ent);
                else if (ent is CirZhu)
                    zhu1Temp.Add((CirZhu)ent);
                else
                    liangTemp.Add(ent);
            }
            t.EndRecord();
            Identify iden = new Identify(draw);
            // A fresh GetEntity receives the section table from GetLLTxt and only the beam layers
            // (the column argument is null). Column geometry comes from the selected MBZhu
            // outlines added below.
            iden.AllEnt = new GetEntity();
            iden.AllEnt.LLTxt = GetLLTxt();
            List<object> lstemp = getTuZhiSet();
            iden.AllEnt.SetLyers(null, (List<string>)lstemp[1]);
            var shiBieTxt = GetEntity.GetShiBieEnts(liangTemp);
            iden.AllEnt.StartGetEntity(liangTemp);
            // Each selected MBZhu's Area is split into segments that are appended to ZhuLineS as
            // IdenLines. The identifier therefore sees placed MBZhu outlines as column lines.
            zhuTemp.ForEach(FF => iden.AllEnt.ZhuLineS.AddRange(FF.Area.PtsToSL()
               .Select(F => new IdenLine(F.StartPoint, F.EndPoint)).ToList()));
            string[] attrs = getShiBieSet();

            iden.LiangShiBie(zhuTemp, zhu1Temp, attrs, shiBieTxt, true);
        }
        #endregion
        #region 一键识别
        /// <summary>
        /// Whole-drawing analysis. Every BeamShape, CirZhu and MBZhu is removed first (no
        /// StartRecord pair surrounds these removals), then Identify runs with both stored layer
        /// lists and the section table. attrs[0] is read back into TxtZhuNum, as in ZhuCalc.
        /// </summary>
        private void Btn_ShiBie_Start_Click(object sender, EventArgs e)
        {
            SnowDraw drawS = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (drawS == null) return;
            if (getKey()) return;
            List<Entity> ents = drawS.ToList();
            ents.ForEach(f =>
                {
                    if (f is BeamShape || f is CirZhu || f is MBZhu)
                        drawS.Remove(f);
                });
            Identify ide = new Identify(drawS, getTuZhiSet());
            ide.AllEnt.LLTxt = GetLLTxt();
            string[] first = getShiBieSet();
            ide.StartYiJian(first);
            TxtZhuNum.Text = first[0];
        }

        private void CalcLZhu(object dc)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            Editor t = (Editor)dc;
            PromptEntitySResult SSele = t.SelectEntityS("请选择对象", (Entity e) =>
            {
                if (e is DbText || e is DbLine || e is DbPolyline || e is BeamShape || e is MBZhu || e is CirZhu)
                    return true;
                return false;
            });
            if (SSele.Status != PromptStatus.OK) return;
            if (SSele.Value.Length < 2) return;
            t.StartRecord();
            foreach (Entity ent in SSele.Value)
            {
                if (ent is MBZhu || ent is BeamShape || ent is CirZhu) t.Remove(ent);
            }
            t.EndRecord();
            List<Entity> ents = SSele.Value.ToList();
            if (ents.Count < 2) return;
            string[] attrs = getShiBieSet();
            Identify ide = new Identify(draw, getTuZhiSet());
            ide.AllEnt.LLTxt = GetLLTxt();
            List<Entity> shiEnt = draw.ToList();
            var shiBieTxt = GetEntity.GetShiBieEnts(shiEnt);
            ide.StartXuanZe(attrs, ents, shiBieTxt);
            TxtZhuNum.Text = attrs[0];
            t.ClearSeleEntityS();
            t.Created();
            t.Draw();
            t.Commit();
        }

        private string[] getShiBieSet() { return new string[] { TxtZhuNum.Text, TxtQiangHeigh1.Text, TxtLiangGD.Text, Txt_Ban_BianHao.Text, Txt_Ban_HouDu.Text };  }
        /// <summary>
        /// Always returns two lists, [0] column layers and [1] beam layers. A missing attribute
        /// gives an empty list, while an empty stored string gives a list with one "" entry,
        /// because Regex.Split("") returns one empty element. The pattern "\\r" is the regex escape
        /// for a carriage return, so "A\rB" yields ["A","B"].
        /// </summary>
        private List<object> getTuZhiSet() { Func<string, List<string>> FF = attrName => { object obj = SnowAttribute.Command("GetValue", attrName); if (obj == null) return new List<string>(); return Regex.Split(obj as string, "\\r").ToList(); };
            return new List<object> { FF.Invoke(Attr_Mb_ZhuLinee), FF.Invoke(Attr_Mb_LiangLine) };
        }
        /// <summary>
        /// Returns null when no table has been stored, so callers pass null into LLTxt in that
        /// case. Otherwise each "\r"-separated entry goes through IdenJM.Create, and only the
        /// non-null results are kept.
        /// </summary>
        private List<IdenJM> GetLLTxt() { 
           var jmValue=SnowAttribute.Command("GetValue", Attr_Mb_LianLiang);
            if (jmValue == null) return null;
            var llTemp = Regex.Split(jmValue as string, "\\r").ToList();
            var Txts = new List<IdenJM>();
            llTemp.ForEach(F => { var jm = IdenJM.Create(F); if (jm != null) Txts.Add(jm); });
            return Txts;
        }
        #endregion
        #region 连续识别
        private void Btn_ShiBie_StartArea_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBLianXu_Fun");
        }
        private void ShiBie_LianXun(object obj)
        {
            ShiBie_Line(obj, "拾取柱线", Attr_Mb_ZhuLinee, true);
        }
        #endregion
        private void TxtQiangHeigh1_TextChanged(object sender, EventArgs e)
        {
            // Non-integer text is ignored, so partial input such as "" or "3a" leaves the saved
            // value unchanged.
            int value;
            if (!int.TryParse(TxtQiangHeigh1.Text, out value)) return;
            EStep step = EStep.GetModel();
            // Saves both ZHouDu1 and ZHouDu, then mirrors the text into TxtQiangHeigh. That box's
            // own TextChanged then saves ZHouDu a second time with the same value.
            step.ZHouDu1 = value;
            step.ZHouDu = step.ZHouDu1;
            step.SaveConfig();
            TxtQiangHeigh.Text = TxtQiangHeigh1.Text;
        }
        
        private void Btn_LLiang_ShiQu_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_MuLianLiang_Fun");
        }
        private void LianLiang_Fun(object obj)
        {
            // A null result means the pick was abandoned, and nothing is shown or stored.
            List<IdenJM> res = IdenJM.LiangLiangShiQu(obj);
            if (res == null) return;
            // Each section found becomes one line through ToLLStr. The dialog edits this text, and
            // only an OK result writes form.Data over the stored table.
            string Mstr = string.Join("\r\n", res.Select(F => F.ToLLStr()).ToArray());
            LLiangShow form = new LLiangShow(Mstr);
            DialogResult dres = form.ShowDialog();
            if (dres == DialogResult.OK)
            {
                SnowAttribute.Command("addValue", Attr_Mb_LianLiang, form.Data);
            }
            form.Dispose();
        }
        private void Btn_LLiang_Show_Click(object sender, EventArgs e)
        {
            // Opens the stored table for viewing or editing. If nothing is stored, the dialog
            // receives null, and OK still overwrites the key with form.Data.
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            string jmValue = (string)SnowAttribute.Command("GetValue", Attr_Mb_LianLiang);
            LLiangShow form = new LLiangShow(
                jmValue);
            DialogResult dres = form.ShowDialog();
            if (dres == DialogResult.OK)
            {
                SnowAttribute.Command("addValue", Attr_Mb_LianLiang, form.Data);
            }
            form.Dispose();
        }
        #region 墙柱线,点布
        /// <summary>
        /// 线布
        /// </summary>
        private void Btn_Z_Xian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBZhu_Fun");
        }

        /// <summary>
        /// 点布
        /// </summary>
        private void Btn_Z_Dian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBZhuD_Fun");
        }

        
        /// <summary>
        /// Repeats until the point pick is cancelled or yields fewer than two points, so each
        /// finished outline becomes one MBZhu in its own undo record. double.Parse throws if
        /// TxtQiangHeigh is not numeric. Numbering: "Q3+" gives BianHao "Q3", and the box then
        /// advances to "Q4+".
        /// </summary>
        private void Calc_Zhu_Dian(object dc)
        {
            Editor t = (Editor)dc;
            double zhuHeigh = double.Parse(TxtQiangHeigh.Text);
            while (true)
            {
                List<Point2d> pts = _DianXuan(t);
                if (pts == null || pts.Count < 2) return;
                MBZhu f = new MBZhu(new Polygon(pts.ToArray()), zhuHeigh);
                f.BianHao = TxtZhuNum.Text.TrimEnd('+');
                TxtZhuNum.Text = IncreaseFilling(TxtZhuNum.Text);
                Add(t, f);
            }

        }

        
        /// <summary>
        /// 单线布置?
        /// </summary>
        private void Calc_Zhu(object dc)
        {
            // Repeats two-corner picks, and each rectangle becomes one MBZhu with the current
            // number and height. A cancelled pick ends the command.
            Editor t = (Editor)dc;
            double zhuHeigh = double.Parse(TxtQiangHeigh.Text);
            while (true)
            {
                Point3d p1 = new Point3d(); Point3d p2 = new Point3d(); ;
                myBox box = _XianXuan(t, ref p1, ref p2);
                if (null == box) return;
                // pt2 is the first corner and pt1 the second. The vertices are built as (x1,y1),
                // (x2,y1), (x2,y2), (x1,y2). Example: corners (0,0) then (400,200) give (0,0),
                // (400,0), (400,200), (0,200).
                Point2d pt1 = p2.To2d(), pt2 = p1.To2d();
                double num = pt1.X - pt2.X; double num1 = pt1.Y - pt2.Y;
                // A drag under 5 units in either direction ends the whole command rather than just
                // skipping this rectangle, e.g. a 3-by-600 drag returns.
                if (Math.Abs(num) < 5 || Math.Abs(num1) < 5) return;
                Point2d[] pts = new Point2d[] { pt2, new Point2d(pt1.X, pt2.Y), pt1, new Point2d(pt2.X, pt1.Y) };
                MBZhu f = new MBZhu(new Polygon(pts.ToArray()), zhuHeigh);
                f.BianHao = TxtZhuNum.Text.TrimEnd('+');
                TxtZhuNum.Text = IncreaseFilling(TxtZhuNum.Text);
                Add(t, f);
            }

        }
        #endregion
        #region  墙柱框选
        private void Btn_Z_Kuang_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBZhuK_Fun");
        }
        /// <summary>
        /// Feeds every segment of the selected column-layer lines and polylines into a
        /// DivisionPath, then turns each closed region from GetPolygon with more than two vertices
        /// into an MBZhu of the typed height. Selected MBZhu entities are removed first, so a
        /// re-run over the same area replaces them. Numbering advances on the local txt copy only,
        /// so TxtZhuNum keeps its text.
        /// </summary>
        private void Calc_Zhu_Kuang(object obj)
        {
            Editor t = (Editor)obj;
            List<string> zhuLayers = (List<string>)getTuZhiSet()[0];
            // Needs the column layers picked on the 识别区 tab first, because the selection filter
            // accepts lines only on those layers.
            if (zhuLayers.Count == 0) { MessageBox.Show("请在 识别区 先识别柱线!"); return; }
            double gaodu = double.Parse(TxtQiangHeigh.Text);
            PromptEntitySResult SSele = t.SelectEntityS("请选择对象", (Entity e) =>
            {
                if (e is MBZhu)
                    return true;
                else if (e is DbLine || e is DbPolyline)
                    return zhuLayers.Contains(e.Layer);
                return false;
            });
            if (SSele.Status != PromptStatus.OK) return;
            if (SSele.Value.Length == 0) return;
            DivisionPath adiv = new DivisionPath();
            Action<Point2d, Point2d> FF = (p1, p2) => { adiv.AddLine(p1.X, p1.Y, p2.X, p2.Y); };
            t.StartRecord();
            foreach (Entity ent in SSele.Value)
            {
                if (ent is MBZhu)
                {
                    t.Remove(ent);
                }
                else if (ent is DbLine)
                {
                    DbLine line = (DbLine)ent;
                    FF(line.StartPoint().To2d(), line.EndPoint().To2d());
                }
                else if (ent is DbPolyline)
                {
                    DbPolyline poly = (DbPolyline)ent;
                    // Segment count of an open polyline. For example, four vertices give 3
                    // segments, and a polyline flagged Colsed adds one more for the closing edge.
                    int cc = poly.PointCount - 1;
                    PolyPoint p1 = poly.P_Point(0);
                    PolyPoint p2 = poly.P_Point(1);
                    // Only polylines whose first two vertices both have C equal to 0 contribute
                    // segments. Any other polyline is skipped entirely.
                    if (p1.C == 0 && p2.C == 0)
                    {
                        List<Point2d> pts = poly.GetPoints().ToList();
                        bool close = false;
                        if (poly.Colsed) { cc++; close = true; }
                        else if (ECommon.PtSame(pts[0], pts.Last(), 3)) close = true;
                        for (int a = 0; a < cc; a++)
                        {
                            FF(poly.Line(a).StartPoint, poly.Line(a).EndPoint);
                        }
                    }
                }
            }
            t.EndRecord();
            List<Entity> listzhu = new List<Entity>();
            List<Point2d[]> ds = adiv.GetPolygon<Point2d>();
            if (ds != null)
            {
                string txt = TxtZhuNum.Text;
                ds.ForEach(polygon =>
                {
                    if (polygon.Length > 2)
                    {
                        MBZhu zhuTemp = new MBZhu(new Polygon(polygon), gaodu);
                        zhuTemp.BianHao = txt.TrimEnd('+');
                        txt = IncreaseFilling(txt);
                        listzhu.Add(zhuTemp);
                    }
                });
            }
            // The polygons are extracted before the DivisionPath is disposed. The new columns are
            // added in one AddEntitys call after EndRecord, outside the recorded removals.
            adiv.Dispose();
            t.AddEntitys(listzhu);
            t.Created();
            t.Draw();
        }
        #endregion

        private void BtnArcLiang_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBArcLiang_Fun");
        }
        private void ShiQuArcLiang(object dc)
        {
        }
        private void MovePointArcLiang(Entity e, Point3d pt)
        { }
        #region 连梁点布
        private void Btn_L_Dian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBLiangD_Fun");
        }
        /// <summary>
        /// The beam section comes from the selected texts: the loop stops once a name and a
        /// positive width are both found, and W and H are taken only when both are positive. With
        /// no text selection, the width is 0, the height comes from TxtLiangGD and the name from
        /// TxtLiangNum, and only then does the number box advance. Point groups are then gathered
        /// until a pick yields fewer than four points, and every group adds stations to one
        /// BeamShape.
        /// </summary>
        private void Calc_Liang_Dian(object dc)
        {
            double num = double.Parse(TxtLiangGD.Text);
            double lw=0, lh=0;
            string btxt=null;
            Editor t = (Editor)dc;
            PromptEntitySResult jt = t.SelectEntityS("请选择编号和截面", e =>
                {
                    if (e is DbText)
                        return true;
                    return false;

                });
            bool NotTextString = false;
            if (jt.Status == PromptStatus.OK)
            {
                foreach (Entity item in jt.Value)
                {
                    if (!string.IsNullOrEmpty(btxt) && lw > 0) break;
                    IdenJM jm = IdenJM.CEJieMian(item as DbText);
                    if (jm == null) continue;
                    if (jm.W > 0 && jm.H > 0)
                    {
                        lw = jm.W;
                        lh = jm.H;
                    }
                    if (jm.LName != "")
                        btxt = jm.LName;
                }
            }
            else
            {
                NotTextString = true;
                lw = 0;
                lh = num;
                btxt = TxtLiangNum.Text.TrimEnd('+');
            }
            t.ClearSeleEntityS();
            List<List<Point2d>> pts = new List<List<Point2d>>();
            List<Point2d> ddpt = _DianXuan(t);
            // The first group must have at least four points, otherwise nothing is created. Later
            // short groups only end the gathering loop.
            if (ddpt == null || ddpt.Count < 4) return;
            pts.Add(ddpt);
            List<Point2d> dps=null;
            while (true)
            {
                dps = _DianXuan(t);
                if (dps == null || dps.Count < 4) { break; }
                pts.Add(dps);
            }
            if (pts.Count == 0) return;
            BeamShape beam = new BeamShape();
            beam.BianHao = btxt;
            foreach (var item in pts)
            {
                // getLiangLine splits the group into its two sides. Pairing segment a of one side
                // with segment a of the other gives two connecting segments whose midpoints define
                // the centre line of that span.
                List<List<IdenLine>> pts_ = getLiangLine(item);
                List<IdenLine> linePts = pts_[0];
                List<IdenLine> linePts1 = pts_[1];
                for (int a = 0; a < linePts.Count; a++)
                {
                    if (a > linePts1.Count)
                        break;
                    var ia = linePts[a];
                    var ib = linePts1[a];
                    IdenLine ca1 = new IdenLine(ib.SP, ia.SP);
                    IdenLine ca2 = new IdenLine(ib.EP, ia.EP);
                    Point2d
                    mid1 = ca1.SL.MidPoint(),
                    mid2 = ca2.SL.MidPoint();
                    IdenLine
                    center = new IdenLine(mid1, mid2);
                    BeamShape.IPoint shape1 = new BeamShape.IPoint(mid1.X, mid1.Y);
                    double wide = lw;
                    // A width below 51, such as the 0 used when no text was picked, is measured
                    // from the picked points instead. It is the absolute dot product of
                    // ia.N.Rotate90() with the vector from ia.SP to ib.EP.
                    if (wide < 51)
                    {
                        Vector2d Ivec = ia.N.Rotate90();
                        Vector2d Jvec = ib.EP-ia.SP;
                        wide=Math.Abs(Ivec*Jvec);
                    }
                    // Width and height are truncated to short, so fractions are dropped, e.g.
                    // 249.7 becomes 249.
                    shape1.W = (short)wide;
                    shape1.H = (short)lh;
                    Vector2d nor = center.N.Rotate90();
                    // Math.Acos is defined only on [-1, 1], so the dot product is clamped first. A
                    // rounding result such as 1.0000000002 would otherwise give NaN.
                    shape1.A = (float)Math.Acos(Math.Max(-1.0, Math.Min(1.0, nor * ca1.N)));
                    beam.AddPoint(shape1);
                    // After the last segment pair, a closing station at mid2 with width 0 ends the
                    // beam path.
                    if (a == linePts.Count - 1)
                    {
                        BeamShape.IPoint shape2 = new BeamShape.IPoint(mid2.X, mid2.Y);
                        shape2.W = 0;
                        shape2.A = (float)Math.Acos(Math.Max(-1.0, Math.Min(1.0, nor * ca2.N)));
                        beam.AddPoint(shape2);
                    }
                }
            }
            if (NotTextString)
                TxtLiangNum.Text = IncreaseFilling(TxtLiangNum.Text);
            Add(t, beam);
        }
        /// <summary>
        /// Turns n points into n - 1 consecutive segments. A list of zero or one point gives an
        /// empty list.
        /// </summary>
        private List<IdenLine> ptToLine(List<Point2d> pts)
        {
            List<IdenLine> Lines = new List<IdenLine>();
            for (int i = 0; i < pts.Count; i++)
            {
                if (i == pts.Count - 1) break;
                Lines.Add(new IdenLine(pts[i], pts[i + 1]));
            }
            return Lines;
        }
        /// <summary>
        /// Moves the second half of pts into pts2 and reverses it, which mutates the caller's list.
        /// With four points p0..p3, center is 2, the result is [p0→p1] and [p3→p2]. With five
        /// points it is [p0→p1] and [p4→p3, p3→p2]. The first side then has fewer segments than the
        /// second.
        /// </summary>
        private List<List<IdenLine>> getLiangLine(List<Point2d> pts)
        {
            List<Point2d> pts2 = new List<Point2d>();
            int center = pts.Count / 2;
            while (pts.Count > center)
            {
                pts2.Add(pts[center]);
                pts.RemoveAt(center);
            }
            pts2.Reverse();
            return new List<List<IdenLine>> { ptToLine(pts), ptToLine(pts2) };
        }
        #endregion
        #region 连梁线布
        private void Btn_L_Xian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBLiang_Fun");
        }
        /// <summary>
        /// Draws beams repeatedly with one KLiang set up once from both stored layer lists. Each
        /// round first resolves the section from picked text, remembered values or typed input,
        /// then takes a path of points, searches the area around the path for beam-layer,
        /// column-layer and BeamShape entities, and hands them to k.Step1 inside one undo record. A
        /// cancelled start point ends the command and clears the remembered section.
        /// </summary>
        private void NewCalc_Liang(object dc)
        {
            double num = double.Parse(TxtLiangGD.Text);
            double lw = 0, lh = 0;
            string lname = null;
            Editor t = (Editor)dc;
            List<object> lists = getTuZhiSet();
            if (lists == null || lists.Count != 2) { MessageBox.Show("请先识别梁柱墙线"); return; }
            List<string> zhuLayers = (List<string>)lists[0];
            List<string> liangLayers=(List<string>)lists[1];
            if (zhuLayers == null || zhuLayers.Count == 0 || liangLayers == null || liangLayers.Count == 0) { MessageBox.Show("请先识别梁柱墙线"); return; }

            KLiang k = new KLiang();
            k.draw = t;
            k.Ents = new GetEntity(lists);
            k.TxtEnts = new List<IdenTxt>();
            k.Start();
            while (true)
            {
                bool NotTextString = false;
                bool useInput = false;
                // Resets the locals each round. They shadow the fields lw, lh and lNme, which is
                // why the field accesses below use this.
                lw = 0; lh = 0;
                lname = "";
                PromptEntitySResult jt = t.SelectEntityS("请选择编号和截面", e =>
                {
                    if (e is DbText) return true;
                    return false;
                });
                if (jt.Status == PromptStatus.OK)
                {
                    foreach (Entity item in jt.Value)
                    {
                        if (lname != "" && lw > 0) break;
                        IdenJM jm = IdenJM.CEJieMian(item as DbText);
                        if (jm == null) continue;
                        if (jm.W > 0 && jm.H > 0)
                        {
                            lw = jm.W;
                            lh = jm.H;
                            NotTextString = true;
                        }
                        if (jm.LName != "")
                            lname = jm.LName;
                    }
                    // When 拾取 is checked, the section just read is stored in the fields and marked
                    // as text-derived, so later rounds with an empty text selection reuse it. When
                    // unchecked, a text pick clears the remembered values.
                    if (CB_IsChongFu.Checked)
                    {
                        this.lw = lw;
                        this.lh = lh;
                        this.lNme = lname;
                        NotTextString = true;
                    }
                    else
                    {
                        this.lw = 0;
                        this.lh = 0;
                        this.lNme = null;
                    }
                }
                else
                if (CB_IsChongFu.Checked)
                {
                    lw = this.lw;
                    lh = this.lh;
                    lname = this.lNme;
                    NotTextString = true;
                }
                else
                {
                    // Typed-input path: the width is fixed at 1000 and the height comes from
                    // TxtLiangGD. useInput skips the name and size checks below.
                    lw = 1000;
                    lh = num;
                    lname = TxtLiangNum.Text.TrimEnd('+');
                    useInput = true;
                }
                if (!useInput)
                {
                    // A text-derived or remembered section must have a name. If its width or
                    // height is under 51, k.GetJM(lname) supplies both, and the round ends if that
                    // still leaves a value under 51.
                    if (string.IsNullOrEmpty(lname)) return;
                    if (lw < 51 || lh < 51)
                    {
                        var mk = k.GetJM(lname);
                        if (mk == null) return;
                        lw = mk[0];
                        lh = mk[1];
                    }
                    if (lw < 51 || lh < 51) return;
                }
                PromptPointResult jt1 = t.GetPoint("指定起点");
                if (jt1.Status != PromptStatus.OK)
                {
                    this.lw = 0;
                    this.lh = 0;
                    lNme = null;
                    return;
                }
                // The polyline starts with two copies of the start point. LiangMovePoint moves the
                // last vertex with the cursor, and each click appends a new last vertex. The
                // trailing rubber-band vertex is therefore dropped after the loop.
                DbPolyline
                    dpl = new DbPolyline(new List<Point2d> { jt1.Value.To2d(), jt1.Value.To2d() }, 10, false);
                dpl.color = Color.Red;
                while (true)
                {
                    PromptPointResult jt2 = t.GetPoint("指定下一点", dpl, new Action<Entity, Point3d>(LiangMovePoint));
                    if (jt2.Status != PromptStatus.OK) { break; }
                    dpl.AddPoint(jt2.Value.To2d());
                }
                dpl.RemoveAt(dpl.PointCount - 1);
                BanBox box = new BanBox(dpl.GetPoints());
                // The BanBox around the path gets FangDa(lw) applied with the beam width before
                // its MPt and NPt are used as the search window corners.
                box.FangDa(lw);
                Point3d
                mpt = box.MPt.To3d(),
                npt = box.NPt.To3d();
                List<Entity> LiangEnts = new List<Entity>();
                List<Entity> ZhuEnts = new List<Entity>();
                List<Entity> FindEntitys = t.FindEntityAll(npt, mpt, false, F => F != null);
                List<BeamShape> liangType = new List<BeamShape>();
                // Beam-layer membership is tested first, then column layers, then BeamShape type.
                // An entity matching several tests lands only in the first matching list.
                FindEntitys.ForEach(F =>
                {
                    if (liangLayers.Contains(F.Layer))
                    {
                        LiangEnts.Add(F);
                    }
                    else if (zhuLayers.Contains(F.Layer))
                    {
                        ZhuEnts.Add(F);
                    }
                    else if (F is BeamShape)
                    {
                        liangType.Add((BeamShape)F);
                    }
                });
                k.Ents.SetLiangTypeZhuLines(liangType, true);

                t.StartRecord();
                k.Step1(LiangEnts, ZhuEnts, dpl, lw, lh, lname, NotTextString);
                t.EndRecord();
                // The number box advances only when the section did not come from text with a full
                // size and the 拾取 option was not checked, e.g. after typed input "L5+" becomes
                // "L6+".
                if (!NotTextString)
                    TxtLiangNum.Text = IncreaseFilling(TxtLiangNum.Text);
                t.ClearSeleEntityS();
            }
        }

        

        /// <summary>
        /// Moves the preview polyline's last vertex to the cursor. This is the callback that
        /// GetPoint calls while the user chooses the next point.
        /// </summary>
        private void LiangMovePoint(Entity e, Point3d pt)
        {
            DbPolyline dpl = (DbPolyline)e;
            dpl.SetPoint(dpl.PointCount - 1, pt.To2d());
        }
        #endregion
        #region 布板包围
        private void Btn_B_Hua_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBBanD_Fun");
        }
        #endregion
        private void Btn_B_Dian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            // Hands the Txt_Ban_BianHao box itself to BuBan.Num before the BuBan command runs. The
            // same assignment is made before the line-based slab command.
            BuBan.Num = Txt_Ban_BianHao;
            draw.Command("MB_SBBanD_Fun1");
        }
        /// <summary>
        /// Reached through the "MB_SBBanD_Fun" command from the 包围 button. The thickness is taken
        /// from EStep's BHouDu, which Txt_Ban_HouDu_TextChanged saves, not read from the box. Each
        /// outline of at least three points becomes one MBEntity, and a shorter or cancelled pick
        /// ends the command.
        /// </summary>
        private void Calc_Ban_Dian(object dc)
        {
            Editor t = (Editor)dc;
            double banHouDu = EStep.GetModel().BHouDu;
            while (true)
            {
                List<Point2d> pts = _DianXuan(t);
                if (pts == null || pts.Count < 3) return;
                MBEntity f = new MBEntity(pts.ToArray(), "", banHouDu);
                f.BianHao = Txt_Ban_BianHao.Text.TrimEnd('+');
                Txt_Ban_BianHao.Text = IncreaseFilling(Txt_Ban_BianHao.Text);
                Add(t, f);
            }
        }
        #region 板布线
        private void Btn_B_Xian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            BuBan.Num = Txt_Ban_BianHao;
            draw.Command("MB_SBBan_Fun");
        }
        #endregion
        #region 板附助线
        private void Btn_B_FuZhuXian_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBBanFuZhuD_Fun");
        }
        #endregion
        #region 绘制模板分割线
        private void btn_addPartLine_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBPartLine_Fun");
        }
        /// <summary>
        /// Same rubber-band callback as LiangMovePoint, made static so the static PartLine_Fun can
        /// pass it.
        /// </summary>
        private static void MovePolyline(Entity e, Point3d pt)
        {
            DbPolyline p = (DbPolyline)e;
            int index = p.PointCount;
            p.SetPoint(index - 1, pt.To2d());
        }
        /// <summary>
        /// Both OK and Absolutize results count as picked points, and any other result finishes the
        /// line. Trace: start, two clicks, then cancel gives 4 vertices; dropping the rubber-band
        /// vertex leaves 3, and a PartLine is added. Start then cancel leaves 1 vertex, so nothing
        /// is added.
        /// </summary>
        private static void PartLine_Fun(object dc)
        {
            Editor t = (Editor)dc;
            t.ClearSeleEntityS();
            PromptPointResult res = t.GetPoint("指定起点");
            if (res.Status != PromptStatus.OK && res.Status != PromptStatus.Absolutize) return;
            Point2d pt = res.Value.To2d();
            DbPolyline line = new DbPolyline(new Point2d[] { pt, pt });
            line.color = Color.Yellow;
            t.StartRecord();
            while (true)
            {
                PromptPointResult res1 = t.GetPoint("指下一点", line, MovePolyline);
                if (res1.Status != PromptStatus.OK && res1.Status != PromptStatus.Absolutize)
                {
                    line.RemoveAt(line.PointCount - 1);
                    if (line.PointCount > 1)
                    {
                        t.AddEntity(new PartLine(line.GetPoints().ToList()));
                    }
                    break;
                }
                line.AddPoint(res1.Value.To2d());
            }
            t.EndRecord();
            t.Created();
            t.Draw();
            t.Commit();
        }
        #endregion
        #region 计算分割
        /// <summary>
        /// Cuts template entities with every PartLine in the drawing. For each line, each MBBase
        /// gets a RevokeModify record before CalcPartLine runs, so undo restores it, and any
        /// returned pieces are collected. A CirZhu that returns pieces is removed and replaced by
        /// them. The PartLines are removed inside the loop and re-added at the end with all pieces,
        /// so they remain in the drawing.
        /// </summary>
        private void btn_calcPartLine_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            List<MBBase> Ents = new List<MBBase>();
            List<PartLine> PLs = new List<PartLine>();
            List<CirZhu> CirZhus = new List<CirZhu>();
            draw.ForEach(F =>
            {
                // PartLine is tested before MBBase, so a PartLine is only counted as a dividing
                // line even if it also matches a later type test.
                if (F is PartLine)
                {
                    PartLine pl = (PartLine)F;
                    PLs.Add(pl);
                }
                else if (F is MBBase)
                    Ents.Add((MBBase)F);
                else if (F is CirZhu)
                    CirZhus.Add((CirZhu)F);
            });
            if (PLs.Count == 0)
            {
                MessageBox.Show("未检测到\"模板分割线\"", "温馨提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
                return;
            }
            draw.StartRecord();
            List<Entity> temp = new List<Entity>();
            // Ents and CirZhus are gathered once before this loop, so pieces created by one
            // PartLine are not passed to the following PartLines.
            foreach (PartLine pl in PLs)
            {
                List<PLine> Lines = pl.GetLines();
                foreach (MBBase ent in Ents)
                {
                    RevokeModify ddm = new RevokeModify(ent);
                    draw.AddRecord(ddm);
                    List<Entity> res = ent.CalcPartLine(Lines, pl.Bound);
                    if (res != null)
                    {
                        temp.AddRange(res);
                    }
                }
                foreach (CirZhu ent in CirZhus)
                {
                    List<Entity> res = ent.CalcPartLine(Lines, pl.Bound);
                    if (res != null)
                    {
                        temp.AddRange(res);
                        draw.Remove(ent);
                    }
                }
                draw.Remove(pl);
            }
            temp.AddRange(PLs);
            draw.AddEntityS(temp);
            draw.EndRecord();
            draw.Created();
            draw.Draw();
            draw.Commit();

        }
        #endregion
        #region 隐藏显示
        private void Btn_Sigle_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_YinCang_Fun");
        }
        /// <summary>
        /// Uses the current selection if it holds MBBase or CirZhu entities, otherwise prompts for
        /// them. Each chosen entity is set visible, FShow is set, and the Btn_ShowLZB caption
        /// follows FShow.
        /// </summary>
        private void YinCang_Fun(object obj)
        {
            Editor t = (Editor)obj;
            Entity[] jhtj = t.PresentSele();
            Entity[] ents = null;
            if (jhtj != null)
            {
                ents = jhtj.Where(F => F is CirZhu || F is MBBase).ToArray();
            }
            if (ents == null || ents.Length == 0)
            {
                t.ClearSeleEntityS();
                PromptEntitySResult SSele = t.SelectEntityS("请选择模板图形", F => F is MBBase || F is CirZhu);
                if (SSele.Status != PromptStatus.OK) return;
                ents = SSele.Value;
            }
            if (ents != null)
            {
                foreach (Entity item in ents)
                {
                    if (item is MBBase || item is CirZhu)
                    {
                        FShow = true;
                        item.Visible = true;
                    }
                }
                if (FShow)
                {
                    t.ClearSeleEntityS();
                    t.Created();
                    t.Commit();
                    t.Draw();
                }
            }
            Btn_ShowLZB.Text = FShow ? "显示全部" : "只显模板图形";
        }
        /// <summary>
        /// Display state shared by YinCang_Fun and Btn_ShowLZB_Click. It decides that button's
        /// caption and the next state Btn_ShowLZB_Click applies.
        /// </summary>
        private bool FShow = false;
        #endregion
        private void Btn_ShowLZB_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            // Each click flips the state. MBBase, CirZhu and Hole entities get Visible = false
            // with IsPrint set to the new state, and every other entity gets Visible equal to the
            // new state.
            var _fff = !FShow;
            draw.ForEach(F =>
            {
                if (F is MBBase || F is CirZhu || F is Hole)
                {
                    F.Visible = false;
                    if (F is MBBase)
                    {
                        ((MBBase)F).IsPrint = _fff;
                    }
                    else if (F is CirZhu)
                    {
                        ((CirZhu)F).IsPrint = _fff;
                    }
                    else if (F is Hole)
                    {
                        ((Hole)F).IsPrint = _fff;
                    }
                }
                else
                {
                    F.Visible = _fff;
                }
            });
            FShow = _fff;
            draw.Created();
            draw.ShowAll();
            Btn_ShowLZB.Text = FShow ? "显示全部" : "只显模板图形";
        }
        #region 显示转换
        /// <summary>
        /// Hides every entity, clears the drawing, and re-adds the same entities in an order that
        /// alternates on each click. When changeShow is false, template entities (MBBase, CirZhu)
        /// go first and the rest after; when true, the reverse.
        /// </summary>
        private void Btn_ChangeEntity_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            List<Entity> OthEntity = new List<Entity>();
            List<Entity> AllEntity = new List<Entity>();
            draw.ToList().ForEach(F =>
            {
                F.Visible = false;
                if (F is MBBase || F is CirZhu)
                {
                    AllEntity.Add(F);
                }
                else
                {
                    OthEntity.Add(F);
                }
            });
            draw.RemoveAll(F => F != null);
            if (changeShow)
            {
                draw.AddEntityS(OthEntity);
                draw.AddEntityS(AllEntity);
            }
            else
            {
                draw.AddEntityS(AllEntity);
                draw.AddEntityS(OthEntity);
            }
            draw.ClearSeleEntityS();
            draw.Created();
            draw.Draw();
            draw.Commit();
            changeShow = !changeShow;
        }
        private bool changeShow = false;
        #endregion
        #region 板内造洞
        private void Btn_B_ZhuDong_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_SBBanDong_Fun");
        }
        /// <summary>
        /// Repeats: pick an MBEntity, drag a rectangle, and subtract it from the slab's AreaList as
        /// a hole. The RevokeModify record is added before the subtraction so that undo restores
        /// the previous area. Cancelling either pick, a side under 5 units, or a rectangle whose
        /// bounds do not intersect the slab's Bound ends the whole command.
        /// </summary>
        private void Calc_Ban_Dong(object dc)
        {
            Editor t = (Editor)dc;
            while (true)
            {
                PromptEntityResult res = t.SelectEntity("请选择板", F => F is MBEntity);
                if (res.Status != PromptStatus.OK) return;
                t.ClearSeleEntityS();
                Point3d p1 = new Point3d(); Point3d p2 = new Point3d(); ;
                myBox box = _XianXuan(t, ref p1, ref p2);
                if (null == box) return;
                MBEntity mBEntity = (MBEntity)res.Value;
                Bound2d bnd = new Bound2d(p1.To2d(), p2.To2d());
                double dif_num = bnd.X2 - bnd.X1; double dif_num1 = bnd.Y2 - bnd.Y1;
                if (Math.Abs(dif_num) < 5 || Math.Abs(dif_num1) < 5) return;
                if (!mBEntity.Bound.Intersect(bnd)) return;
                // The Bound2d corners are reordered into one rectangle polygon, so the hole is the
                // same whichever corner was picked first.
                Point2d[] pts = new Point2d[] { new Point2d(bnd.X2, bnd.Y2), new Point2d(bnd.X1, bnd.Y2), new Point2d(bnd.X1, bnd.Y1), new Point2d(bnd.X2, bnd.Y1) };
                PolygonList pl = new PolygonList(); pl.Add(new Polygon(pts));
                t.StartRecord();
                RevokeModify dd = new RevokeModify(mBEntity);
                t.AddRecord(dd);
                mBEntity.AreaList -= pl;
                t.Created();
                t.ClearSeleEntityS();
                t.EndRecord();
                t.Commit();
                t.Draw();
            }
        }
        #endregion

        private void Btn_UpdateBG_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            draw.Command("MB_UpdateBG_Fun");
        }
        /// <summary>
        /// Uses the current selection if it holds MBBase, BELine2d or CirZhu entities, otherwise
        /// prompts for them. BiaoGao from the dialog is read before the result is checked but
        /// applied only on OK, to each entity's own BiaoGao property. The selection is cleared at
        /// the end whether or not anything changed.
        /// </summary>
        private void UpdateBG_Fun(object obj)
        {
            Editor t = (Editor)obj;
            Entity[] jhtj = t.PresentSele();
            Entity[] ents = null;
            if(jhtj != null)
            {
                ents = jhtj.Where(F =>(F is MBBase || F is BELine2d)||F is CirZhu).ToArray();
            }
            if (ents == null || ents.Length == 0)
            {
                t.ClearSeleEntityS();
                PromptEntitySResult SSele = t.SelectEntityS("请选择模板图形", F => (F is MBBase || F is BELine2d) || F is CirZhu);
                if (SSele.Status != PromptStatus.OK) return;
                ents = SSele.Value;
            }
            if (ents != null)
            {
                BiaoGao_From form = new BiaoGao_From();
                DialogResult ss = form.ShowDialog();
                double val = form.BiaoGao;
                if (ss == DialogResult.OK)
                {
                    foreach (Entity item in ents)
                    {
                        if (item is MBBase)
                        {
                            ((MBBase)item).BiaoGao = val;
                        }
                        else if (item is BELine2d)
                        {
                            ((BELine2d)item).BiaoGao = val;
                        }
                        else if (item is CirZhu)
                        {
                            ((CirZhu)item).BiaoGao = val;
                        }
                    }
                }
                form.Dispose();
            }
            t.ClearSeleEntityS();
        }

        private void Btn_BreaKLiang_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey())
                return; 
            draw.Command("MB_SBLiangBreak_Fun");
        }


        private void Btn_ConLiang_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey())
                return;
            draw.Command("MB_SBLiangCon_Fun");
        }

        private void btn_Arrangement_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey())
                return;
            draw.Command("MB_ConnZhu_Fun");
        }
        private void Btn_Zhu_ZhuDong_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey())
                return;
            draw.Command("MB_ZhuDong_Fun");
        }
        #region 公共方法
        private void __MovePolyline(Entity e, Point3d pt)
        {
            DbPolyline dpl = (DbPolyline)e;
            dpl.SetPoint(dpl.PointCount - 1, pt.To2d());
        }
        private void txt_zhuDongBG_TextChanged(object sender, EventArgs e)
        {
            // Expects exactly two integers separated by one space: "200 -200" saves ZhuDongGD 200
            // and ZhuDongBG -200. "200  -200" splits into three parts and is ignored.
            string[] str = txt_zhuDongBG.Text.Split(new char[] { ' ' });
            if (str.Length != 2) return;
            int gd, bg;
            if (!int.TryParse(str[0], out gd) || !int.TryParse(str[1], out bg)) return;
            EStep step = EStep.GetModel();
            step.ZhuDongGD = gd;
            step.ZhuDongBG = bg;
            step.SaveConfig();
        }
        private void button1_Click(object sender, EventArgs e)
        {
            if (getKey())
                return;
            addForm();
        }
        /// <summary>
        /// Collects MBBase, BELine2d and CirZhu entities from a selection, builds the table with
        /// NewBianCalc.GetLiaoBiao, makes sure the MainForm is open through addForm, and loads the
        /// table into it. An empty or cancelled selection does nothing.
        /// </summary>
        private void button2_Click(object sender, EventArgs F)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            List<MBBase> ebs = new List<MBBase>();
            List<CirZhu> cirzhus = new List<CirZhu>();
            List<BELine2d> bel2ds = new List<BELine2d>();
            draw.Awaken();
            PromptEntitySResult GGs = draw.UGetEntityS("请选择对象", e => (e is MBBase || e is BELine2d) || e is CirZhu);
            if (GGs.Status != PromptStatus.OK) return;
            foreach (Entity item in GGs.Value)
                if (item is MBBase) ebs.Add((MBBase)item);
                else if (item is BELine2d) bel2ds.Add((BELine2d)item);
                else if (item is CirZhu) cirzhus.Add((CirZhu)item);
            if (ebs.Count == 0 && bel2ds.Count == 0 && cirzhus.Count == 0) return;
            draw.ClearSeleEntityS();
            DataTable dt = NewBianCalc.GetLiaoBiao(ebs, bel2ds,cirzhus);
            addForm();
            ECommon.f.SetData(dt);
        }
        private void Btn_Calc_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            if (getKey()) return;
            // The file is saved with SaveFile(false) before the calculation command runs.
            ECommon.SaveFile(false);
            draw.Command("MB_SBCalc_Fun");
        }
        private void Btn_3d_Click(object sender, EventArgs e)
        {
            if (getKey()) return;
            Xuan.To3D();
        }
        #endregion
        #region 计算算量
        /// <summary>
        /// stop and start are handed to SaveTip as Funtion1 and Funtion, which lets that dialog
        /// pause and resume timer1.
        /// </summary>
        private void stop()
        {
            timer1.Stop();
        }
        private void start()
        {
            timer1.Start();
        }
        /// <summary>
        /// Runs every 3000 ms. savedata counts ticks, and on the 600th (about 30 minutes) the
        /// backup goes to savePath and the count resets. While EStep.ISTime is false, Data7 grows
        /// by 3 per tick and fires after 581 ticks (1743 &gt; 1740), refreshing ECommon.f with
        /// EStep.vData and then clearing it.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("GetSnowDraw");
            if (draw == null) return;
            BanBox.jishu += 3;
            savedata++;
            if (BanBox.jishu >= Data6 * 60)
            {
                new SaveTip() { Funtion = start, Funtion1 = stop, SaveFile = true }.ShowDialog();
            }
            if (savedata > 599)
            {
                EStep.SaveBack(savePath);
                savedata = 0;
            }
            if (EStep.ISTime == false)
            {
                Data7 += 3;
                if (Data7 > 1740)
                {
                    NewFrom();
                    Data7 = 0;
                    ECommon.f.UpNews(EStep.vData);
                    EStep.UdTime();
                    ECommon.f = null;
                }
            }
        }
        #endregion
        private void ETemlate_Load(object sender, EventArgs e)
        {
            // A MainForm is created before the check below, so ECommon.f exists even when loading
            // stops early.
            ECommon.f = new MainForm();
            // When PartLine.Rd1() returns null, only EHelp.WriteUrl runs. The title hook and the
            // restoring of saved inputs are skipped, so the boxes keep their designer defaults.
            if (PartLine.Rd1() == null) { EHelp.WriteUrl(); 
            return; }
            EStep step = EStep.GetModel();
            step.UdTime1();
            UserControl ctl = (UserControl)sender;
            Form cform = ctl.ParentForm;
            // The title gets EStep.vData appended before form_TextChanged is subscribed, which
            // keeps that handler from rewriting this first change.
            cform.Text += EStep.vData;
            EStep.DeleteBackup();
            cform.TextChanged += form_TextChanged;
            // Each assignment fires the TextChanged handlers wired in InitializeComponent, which
            // save the same values back through SaveConfig.
            TxtLiangNum.Text = step.LBianHao;
            TxtLiangGD.Text = step.LHouDu + "";
            TxtZhuNum.Text = step.ZBianHao;
            TxtQiangHeigh1.Text = step.ZHouDu1 + "";
            TxtQiangHeigh.Text = step.ZHouDu + "";
            Txt_Ban_BianHao.Text = step.BBianHao;
            Txt_Ban_HouDu.Text = step.BHouDu + "";
            txt_zhuDongBG.Text = step.ZhuDongGD + " " + step.ZhuDongBG;
            // Subscribed only after the restored text is set, so loading does not trigger a save
            // for this box.
            txt_zhuDongBG.TextChanged += new EventHandler(txt_zhuDongBG_TextChanged);
            YunSuan.MiJiWeiShu = step.MiWeiShu;
        }
        #region 控件大小改变

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            // Centres the tab control horizontally when it is narrower than the control and pins
            // it left otherwise. Example: width 400 with a 241-wide tab gives Left (400 - 241) / 2
            // = 79.
            if (MB_TPage.Width < this.Width)
            {
                MB_TPage.Left = (this.Width - MB_TPage.Width) / 2;
            }
            else
            {
                MB_TPage.Left = 0;
            }
        }
        #endregion

        #region
        string savePath = "";
        /// <summary>
        /// The guard matters because setting f.Text below raises this event again, and the second
        /// call sees vData and returns. The title must have more than four characters, and after
        /// trimming the rest must keep at least two, since the first and last characters are cut
        /// off to form the path, e.g. " (p) " becomes "p". The path is kept for the timer backups
        /// and backed up at once.
        /// </summary>
        private void form_TextChanged(object sender, EventArgs e)
        {
            Form f = (Form)sender;
            if (f.Text.Contains(EStep.vData)) return;
            string txt = f.Text.Substring(4);
            f.Text = "模板计算"+EStep.vData+"  " + txt;
            txt = txt.Trim().Substring(1);
            txt = txt.Substring(0, txt.Length - 1);
            savePath = txt;
            EStep.SaveBack(txt);
        }
        #endregion
        #region
        private void TxtQiangHeigh_TextChanged(object sender, EventArgs e)
        {
            int value;
            // The height boxes save only whole numbers, so "3000.5" is ignored and the last saved
            // value stays.
            if (!int.TryParse(TxtQiangHeigh.Text, out value)) return;
            EStep step = EStep.GetModel();
           step.ZHouDu= value;
            step.SaveConfig();
        }

        private void Txt_Ban_HouDu_TextChanged(object sender, EventArgs e)
        {
            int value;
            if (!int.TryParse(Txt_Ban_HouDu.Text, out value)) return;
            EStep step = EStep.GetModel();
            step.BHouDu = value;
            step.SaveConfig();
        }

        private void Txt_Ban_BianHao_TextChanged(object sender, EventArgs e)
        {
            // Number boxes save on every change, including empty text, so the saved number follows
            // each IncreaseFilling step.
            EStep step = EStep.GetModel();
            step.BBianHao = Txt_Ban_BianHao.Text;
            step.SaveConfig();
        }

        private void TxtZhuNum_TextChanged(object sender, EventArgs e)
        {
            EStep step = EStep.GetModel();
            step.ZBianHao = TxtZhuNum.Text;
            step.SaveConfig();
        }

        private void TxtLiangNum_TextChanged(object sender, EventArgs e)
        {
            EStep step = EStep.GetModel();
            step.LBianHao = TxtLiangNum.Text;
            step.SaveConfig();
        }

        private void TxtLiangGD_TextChanged(object sender, EventArgs e)
        {
            int value;
            if (!int.TryParse(TxtLiangGD.Text, out value)) return;
            EStep step = EStep.GetModel();
            step.LHouDu = value;
            step.SaveConfig();
        }
        #endregion
        #region 公共函数
        private bool getKey()
        {
            // The return value is inverted: true means the caller must stop. That happens when
            // ECommon.FF(NewFrom, 1, null, null) returns null, after the message box has been
            // shown.
            object EA = ECommon.FF(NewFrom, 1, null, null);
            if (EA == null) { 
                MessageBox.Show("请插入模板加密锁!", "E筋模板");  return true; }
                return false;
        }

        /// <summary>
        /// 标号自增如B1+->B2+
        /// </summary>
        public static string IncreaseFilling(string str)
        {
            // Text that is blank or does not end in "+" is returned unchanged. The first
            // digits-then-"+" match gives the number, and that many characters plus one are cut
            // from the end, e.g. "L12+" becomes "L" + 13 + "+" = "L13+", and "B9+" becomes "B10+".
            // "B+" has no digits, so int.Parse throws and the caught message is shown. An
            // out-of-range value such as "99999999999+" is handled the same way, and the text is
            // returned unchanged.
            if (string.IsNullOrWhiteSpace(str) || !str.EndsWith("+")) return str;
            string text;
            try
            {
                Match match = Regex.Match(str, @"(?<A>\d+)\+");
                int number = int.Parse(match.Groups["A"].Value);
                string str1 = str.Substring(0, str.Length - (match.Groups["A"].Value.Length + 1));
                text = str1 + (number + 1) + "+";
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return str;
            }
            return text;
        }
        /// <summary>
        /// MovePoint
        /// </summary>
        private void MovePoint(Entity e, Point3d pt)
        {
            // Moves only Ept, so the preview rectangle is drawn from the fixed first corner to the
            // cursor.
            myBox mb = (myBox)e;
            mb.Ept = pt.To2d();
        }
        /// <summary>
        /// _XianXuan
        /// </summary>
        private myBox _XianXuan(Editor t, ref Point3d s, ref Point3d e)
        {
            // Returns null if either pick is cancelled. s is written before the second prompt, so
            // a cancelled second pick still changes the caller's first point. Callers use the ref
            // points for geometry and the returned box only as a success signal.
            PromptPointResult ddt = t.GetPoint("指定起点");
            if (ddt.Status != PromptStatus.OK) return null;
            Point2d start = ddt.Value.To2d();
            s = ddt.Value; myBox box = new myBox(start, start);
            PromptPointResult pt = t.GetPoint("指定终点", box, MovePoint);
            if (pt.Status != PromptStatus.OK) return null;
            e = pt.Value;
            return box;
        }
        /// <summary>
        /// dian_MovePolyline
        /// </summary>
        private void dian_MovePolyline(Entity e, Point3d pt)
        {
            // Moves the last vertex of the closed preview polyline to the cursor while the next
            // point is chosen.
            DbPolyline p = (DbPolyline)e;
            int index = p.PointCount;
            p.SetPoint(index - 1, pt.To2d());
        }
        /// <summary>
        /// _DianXuan
        /// </summary>
        private List<Point2d> _DianXuan(Editor t)
        {
            // Collects clicked points until a non-OK result. It returns null only when the first
            // pick is cancelled, and otherwise a list of at least one point, which callers check
            // for their own minimum.
            List<Point2d> pt = new List<Point2d>();
            PromptPointResult s = t.GetPoint("请选取点");
            if (s.Status != PromptStatus.OK) return null;
            pt.Add(s.Value.To2d());
            DbPolyline dpl = new DbPolyline(new Point2d[] { pt[0], pt[0] }, 1, true);
            while (true)
            {
                PromptPointResult xy = t.GetPoint("请选取点", dpl, dian_MovePolyline);
                if (xy.Status != PromptStatus.OK)
                {
                    break;
                }
                pt.Add(xy.Value.To2d());
                // Appending and then pinning the vertex before it keeps the preview consistent:
                // [p0,c] becomes [p0,p1,p1] after clicking p1, and the new last vertex follows the
                // cursor. The returned list holds only the clicked points, without the preview
                // duplicates.
                dpl.AddPoint(pt.Last());
                dpl.SetPoint(dpl.PointCount - 2, pt.Last());
            }
            return pt;
        }
        private void Add(Editor t, Entity ent)
        {
            // Each single entity gets its own undo record, then the change is committed and
            // redrawn, so one undo removes exactly one placed entity.
            t.StartRecord();
            t.AddEntity(ent);
            t.EndRecord();
            t.Commit();
            t.Draw();
        }
        #endregion
        /// <summary>
        /// Tick counters for timer1_Tick. Data7 grows by 3 per tick and savedata by 1, and each
        /// resets after its action fires.
        /// </summary>
        private int Data7 = 0;
        private int savedata = 0;
        #region 记录输入值
        private string lNme = null;//记录了上次图纸画连梁的尺寸
        /// <summary>
        /// Beam width and height remembered across rounds of NewCalc_Liang while 拾取 is checked.
        /// They are cleared when a start point is cancelled or a text pick is made with the option
        /// off.
        /// </summary>
        private double lw = 0, lh = 0;
        private void TxtZhuNum_Leave(object sender, EventArgs e)
        {
            if (!Regex.IsMatch(TxtZhuNum.Text, @"\d+"))
                TxtZhuNum.Text = "0";
            Match ma = Regex.Match(TxtZhuNum.Text, @"\d+");
            TxtZhuNum.Text = ma.Value;
        }
        #endregion
        /// <summary>
        /// Ensures a live MainForm, hands it to the host through "AddForm", and shows it maximized
        /// at the origin.
        /// </summary>
        private void addForm() { NewFrom(); SnowAttribute.Command("AddForm", ECommon.f); ECommon.f.WindowState = System.Windows.Forms.FormWindowState.Maximized; ECommon.f.Location = new Point(); }
        /// <summary>
        /// Recreates the form when it is null or already disposed, e.g. after the user closed it or
        /// after timer1_Tick cleared ECommon.f.
        /// </summary>
        private void NewFrom() { if (ECommon.f == null || ECommon.f.IsDisposed) ECommon.f = new MainForm(); }

        private void button3_Click(object sender, EventArgs e)
        {   
            
        }

        protected override void Dispose(bool disposing)
        {
            // components holds timer1, so disposing it stops and releases the timer along with the
            // control.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the four tabs and their controls. timer1 is created enabled with a 3000 ms
        /// interval, so ticks start as soon as the control exists, before ETemlate_Load runs. The
        /// TextChanged handlers wired here are the ones that fire when Load restores saved values.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.Btn_ShiBie_LiangXian = new System.Windows.Forms.Button();
            this.Btn_ShiBie_ZhuXian = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.Txt_Ban_BianHao = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.Txt_Ban_HouDu = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.Btn_LiangCalc = new System.Windows.Forms.Button();
            this.Btn_ZhuCalc = new System.Windows.Forms.Button();
            this.Btn_ShiBie_StartArea = new System.Windows.Forms.Button();
            this.TxtQiangHeigh1 = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.Btn_ShiBie_Start = new System.Windows.Forms.Button();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.Btn_B_FuZhuXian = new System.Windows.Forms.Button();
            this.Btn_B_Xian = new System.Windows.Forms.Button();
            this.Btn_B_Hua = new System.Windows.Forms.Button();
            this.Btn_B_Dian = new System.Windows.Forms.Button();
            this.MB_TPage = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.boxLianLiang = new System.Windows.Forms.GroupBox();
            this.Btn_LLiang_Show = new System.Windows.Forms.Button();
            this.Btn_LLiang_ShiQu = new System.Windows.Forms.Button();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.Btn_L_Xian = new System.Windows.Forms.Button();
            this.Btn_L_Dian = new System.Windows.Forms.Button();
            this.label7 = new System.Windows.Forms.Label();
            this.TxtLiangGD = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.TxtLiangNum = new System.Windows.Forms.TextBox();
            this.CB_IsChongFu = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.Btn_Z_Xian = new System.Windows.Forms.Button();
            this.Btn_Z_Dian = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.TxtQiangHeigh = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.TxtZhuNum = new System.Windows.Forms.TextBox();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.btn_Arrangement = new System.Windows.Forms.Button();
            this.Btn_UpdateBG = new System.Windows.Forms.Button();
            this.Btn_ConLiang = new System.Windows.Forms.Button();
            this.Btn_BreaKLiang = new System.Windows.Forms.Button();
            this.Btn_Sigle = new System.Windows.Forms.Button();
            this.groupBox6 = new System.Windows.Forms.GroupBox();
            this.btn_calcPartLine = new System.Windows.Forms.Button();
            this.btn_addPartLine = new System.Windows.Forms.Button();
            this.groupBox8 = new System.Windows.Forms.GroupBox();
            this.txt_zhuDongBG = new System.Windows.Forms.TextBox();
            this.Btn_Zhu_ZhuDong = new System.Windows.Forms.Button();
            this.groupBox7 = new System.Windows.Forms.GroupBox();
            this.Btn_ChangeEntity = new System.Windows.Forms.Button();
            this.Btn_B_ZhuDong = new System.Windows.Forms.Button();
            this.Btn_ShowLZB = new System.Windows.Forms.Button();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.button2 = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.Btn_3d = new System.Windows.Forms.Button();
            this.Btn_Calc = new System.Windows.Forms.Button();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.Btn_Z_Kuang = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.MB_TPage.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.boxLianLiang.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.groupBox6.SuspendLayout();
            this.groupBox8.SuspendLayout();
            this.groupBox7.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.SuspendLayout();
            // 
            // Btn_ShiBie_LiangXian
            // 
            this.Btn_ShiBie_LiangXian.Location = new System.Drawing.Point(13, 117);
            this.Btn_ShiBie_LiangXian.Name = "Btn_ShiBie_LiangXian";
            this.Btn_ShiBie_LiangXian.Size = new System.Drawing.Size(86, 28);
            this.Btn_ShiBie_LiangXian.TabIndex = 3;
            this.Btn_ShiBie_LiangXian.Text = "识别梁线";
            this.Btn_ShiBie_LiangXian.UseVisualStyleBackColor = true;
            this.Btn_ShiBie_LiangXian.Click += new System.EventHandler(this.Btn_ShiBie_LiangXian_Click);
            // 
            // Btn_ShiBie_ZhuXian
            // 
            this.Btn_ShiBie_ZhuXian.Location = new System.Drawing.Point(13, 83);
            this.Btn_ShiBie_ZhuXian.Name = "Btn_ShiBie_ZhuXian";
            this.Btn_ShiBie_ZhuXian.Size = new System.Drawing.Size(86, 28);
            this.Btn_ShiBie_ZhuXian.TabIndex = 2;
            this.Btn_ShiBie_ZhuXian.Text = "识别柱线";
            this.Btn_ShiBie_ZhuXian.UseVisualStyleBackColor = true;
            this.Btn_ShiBie_ZhuXian.Click += new System.EventHandler(this.Btn_ShiBie_ZhuXian_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label1.Location = new System.Drawing.Point(10, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(37, 15);
            this.label1.TabIndex = 23;
            this.label1.Text = "编号";
            // 
            // Txt_Ban_BianHao
            // 
            this.Txt_Ban_BianHao.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Txt_Ban_BianHao.Location = new System.Drawing.Point(47, 11);
            this.Txt_Ban_BianHao.Name = "Txt_Ban_BianHao";
            this.Txt_Ban_BianHao.Size = new System.Drawing.Size(57, 24);
            this.Txt_Ban_BianHao.TabIndex = 24;
            this.Txt_Ban_BianHao.Text = "B1+";
            this.Txt_Ban_BianHao.TextChanged += new System.EventHandler(this.Txt_Ban_BianHao_TextChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label4.Location = new System.Drawing.Point(107, 16);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(37, 15);
            this.label4.TabIndex = 21;
            this.label4.Text = "厚度";
            // 
            // Txt_Ban_HouDu
            // 
            this.Txt_Ban_HouDu.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Txt_Ban_HouDu.Location = new System.Drawing.Point(146, 11);
            this.Txt_Ban_HouDu.Name = "Txt_Ban_HouDu";
            this.Txt_Ban_HouDu.Size = new System.Drawing.Size(57, 24);
            this.Txt_Ban_HouDu.TabIndex = 22;
            this.Txt_Ban_HouDu.Text = "100";
            this.Txt_Ban_HouDu.TextChanged += new System.EventHandler(this.Txt_Ban_HouDu_TextChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.Btn_LiangCalc);
            this.groupBox1.Controls.Add(this.Btn_ZhuCalc);
            this.groupBox1.Controls.Add(this.Btn_ShiBie_StartArea);
            this.groupBox1.Controls.Add(this.TxtQiangHeigh1);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.Btn_ShiBie_Start);
            this.groupBox1.Controls.Add(this.Btn_ShiBie_LiangXian);
            this.groupBox1.Controls.Add(this.Btn_ShiBie_ZhuXian);
            this.groupBox1.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.groupBox1.Location = new System.Drawing.Point(8, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(215, 158);
            this.groupBox1.TabIndex = 25;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "梁柱线识别";
            // 
            // Btn_LiangCalc
            // 
            this.Btn_LiangCalc.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_LiangCalc.Location = new System.Drawing.Point(112, 117);
            this.Btn_LiangCalc.Name = "Btn_LiangCalc";
            this.Btn_LiangCalc.Size = new System.Drawing.Size(86, 28);
            this.Btn_LiangCalc.TabIndex = 22;
            this.Btn_LiangCalc.Text = "分析梁";
            this.Btn_LiangCalc.UseVisualStyleBackColor = true;
            this.Btn_LiangCalc.Click += new System.EventHandler(this.Btn_LiangCalc_Click);
            // 
            // Btn_ZhuCalc
            // 
            this.Btn_ZhuCalc.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_ZhuCalc.Location = new System.Drawing.Point(112, 83);
            this.Btn_ZhuCalc.Name = "Btn_ZhuCalc";
            this.Btn_ZhuCalc.Size = new System.Drawing.Size(86, 28);
            this.Btn_ZhuCalc.TabIndex = 21;
            this.Btn_ZhuCalc.Text = "分析柱";
            this.Btn_ZhuCalc.UseVisualStyleBackColor = true;
            this.Btn_ZhuCalc.Click += new System.EventHandler(this.Btn_ZhuCalc_Click);
            // 
            // Btn_ShiBie_StartArea
            // 
            this.Btn_ShiBie_StartArea.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_ShiBie_StartArea.Location = new System.Drawing.Point(13, 49);
            this.Btn_ShiBie_StartArea.Name = "Btn_ShiBie_StartArea";
            this.Btn_ShiBie_StartArea.Size = new System.Drawing.Size(86, 28);
            this.Btn_ShiBie_StartArea.TabIndex = 20;
            this.Btn_ShiBie_StartArea.Text = "连续识别";
            this.Btn_ShiBie_StartArea.UseVisualStyleBackColor = true;
            this.Btn_ShiBie_StartArea.Click += new System.EventHandler(this.Btn_ShiBie_StartArea_Click);
            // 
            // TxtQiangHeigh1
            // 
            this.TxtQiangHeigh1.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold);
            this.TxtQiangHeigh1.Location = new System.Drawing.Point(94, 19);
            this.TxtQiangHeigh1.Name = "TxtQiangHeigh1";
            this.TxtQiangHeigh1.Size = new System.Drawing.Size(100, 24);
            this.TxtQiangHeigh1.TabIndex = 19;
            this.TxtQiangHeigh1.Text = "3000";
            this.TxtQiangHeigh1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.TxtQiangHeigh1.TextChanged += new System.EventHandler(this.TxtQiangHeigh1_TextChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(26, 24);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(63, 14);
            this.label5.TabIndex = 18;
            this.label5.Text = "柱高(mm)";
            // 
            // Btn_ShiBie_Start
            // 
            this.Btn_ShiBie_Start.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold);
            this.Btn_ShiBie_Start.Location = new System.Drawing.Point(112, 49);
            this.Btn_ShiBie_Start.Name = "Btn_ShiBie_Start";
            this.Btn_ShiBie_Start.Size = new System.Drawing.Size(86, 28);
            this.Btn_ShiBie_Start.TabIndex = 15;
            this.Btn_ShiBie_Start.Text = "一键分析";
            this.Btn_ShiBie_Start.UseVisualStyleBackColor = true;
            this.Btn_ShiBie_Start.Click += new System.EventHandler(this.Btn_ShiBie_Start_Click);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.Btn_B_FuZhuXian);
            this.groupBox3.Controls.Add(this.Btn_B_Xian);
            this.groupBox3.Controls.Add(this.Btn_B_Hua);
            this.groupBox3.Controls.Add(this.Btn_B_Dian);
            this.groupBox3.Controls.Add(this.Txt_Ban_HouDu);
            this.groupBox3.Controls.Add(this.label1);
            this.groupBox3.Controls.Add(this.Txt_Ban_BianHao);
            this.groupBox3.Controls.Add(this.label4);
            this.groupBox3.Location = new System.Drawing.Point(7, 144);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(218, 93);
            this.groupBox3.TabIndex = 27;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "板";
            // 
            // Btn_B_FuZhuXian
            // 
            this.Btn_B_FuZhuXian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_B_FuZhuXian.Location = new System.Drawing.Point(21, 36);
            this.Btn_B_FuZhuXian.Name = "Btn_B_FuZhuXian";
            this.Btn_B_FuZhuXian.Size = new System.Drawing.Size(81, 26);
            this.Btn_B_FuZhuXian.TabIndex = 32;
            this.Btn_B_FuZhuXian.Text = "辅 助 线";
            this.Btn_B_FuZhuXian.UseVisualStyleBackColor = true;
            this.Btn_B_FuZhuXian.Click += new System.EventHandler(this.Btn_B_FuZhuXian_Click);
            // 
            // Btn_B_Xian
            // 
            this.Btn_B_Xian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_B_Xian.Location = new System.Drawing.Point(116, 36);
            this.Btn_B_Xian.Name = "Btn_B_Xian";
            this.Btn_B_Xian.Size = new System.Drawing.Size(81, 26);
            this.Btn_B_Xian.TabIndex = 30;
            this.Btn_B_Xian.Text = "一键布板";
            this.Btn_B_Xian.UseVisualStyleBackColor = true;
            this.Btn_B_Xian.Click += new System.EventHandler(this.Btn_B_Xian_Click);
            // 
            // Btn_B_Hua
            // 
            this.Btn_B_Hua.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_B_Hua.Location = new System.Drawing.Point(32, 64);
            this.Btn_B_Hua.Name = "Btn_B_Hua";
            this.Btn_B_Hua.Size = new System.Drawing.Size(70, 26);
            this.Btn_B_Hua.TabIndex = 31;
            this.Btn_B_Hua.Text = "包 围";
            this.Btn_B_Hua.UseVisualStyleBackColor = true;
            this.Btn_B_Hua.Click += new System.EventHandler(this.Btn_B_Hua_Click);
            // 
            // Btn_B_Dian
            // 
            this.Btn_B_Dian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_B_Dian.Location = new System.Drawing.Point(116, 64);
            this.Btn_B_Dian.Name = "Btn_B_Dian";
            this.Btn_B_Dian.Size = new System.Drawing.Size(70, 26);
            this.Btn_B_Dian.TabIndex = 31;
            this.Btn_B_Dian.Text = "点 布";
            this.Btn_B_Dian.UseVisualStyleBackColor = true;
            this.Btn_B_Dian.Click += new System.EventHandler(this.Btn_B_Dian_Click);
            // 
            // MB_TPage
            // 
            this.MB_TPage.Controls.Add(this.tabPage1);
            this.MB_TPage.Controls.Add(this.tabPage2);
            this.MB_TPage.Controls.Add(this.tabPage4);
            this.MB_TPage.Controls.Add(this.tabPage3);
            this.MB_TPage.Location = new System.Drawing.Point(3, 3);
            this.MB_TPage.Name = "MB_TPage";
            this.MB_TPage.SelectedIndex = 0;
            this.MB_TPage.Size = new System.Drawing.Size(241, 265);
            this.MB_TPage.TabIndex = 30;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.boxLianLiang);
            this.tabPage1.Controls.Add(this.groupBox1);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(233, 239);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "识别区";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // boxLianLiang
            // 
            this.boxLianLiang.Controls.Add(this.Btn_LLiang_Show);
            this.boxLianLiang.Controls.Add(this.Btn_LLiang_ShiQu);
            this.boxLianLiang.Font = new System.Drawing.Font("宋体", 10F);
            this.boxLianLiang.Location = new System.Drawing.Point(8, 172);
            this.boxLianLiang.Name = "boxLianLiang";
            this.boxLianLiang.Size = new System.Drawing.Size(215, 61);
            this.boxLianLiang.TabIndex = 27;
            this.boxLianLiang.TabStop = false;
            this.boxLianLiang.Text = "连梁表";
            // 
            // Btn_LLiang_Show
            // 
            this.Btn_LLiang_Show.Font = new System.Drawing.Font("宋体", 11F);
            this.Btn_LLiang_Show.Location = new System.Drawing.Point(112, 20);
            this.Btn_LLiang_Show.Name = "Btn_LLiang_Show";
            this.Btn_LLiang_Show.Size = new System.Drawing.Size(86, 28);
            this.Btn_LLiang_Show.TabIndex = 1;
            this.Btn_LLiang_Show.Text = "查看数据";
            this.Btn_LLiang_Show.UseVisualStyleBackColor = true;
            this.Btn_LLiang_Show.Click += new System.EventHandler(this.Btn_LLiang_Show_Click);
            // 
            // Btn_LLiang_ShiQu
            // 
            this.Btn_LLiang_ShiQu.Font = new System.Drawing.Font("宋体", 11F);
            this.Btn_LLiang_ShiQu.Location = new System.Drawing.Point(13, 20);
            this.Btn_LLiang_ShiQu.Name = "Btn_LLiang_ShiQu";
            this.Btn_LLiang_ShiQu.Size = new System.Drawing.Size(86, 28);
            this.Btn_LLiang_ShiQu.TabIndex = 0;
            this.Btn_LLiang_ShiQu.Text = "拾取数据";
            this.Btn_LLiang_ShiQu.UseVisualStyleBackColor = true;
            this.Btn_LLiang_ShiQu.Click += new System.EventHandler(this.Btn_LLiang_ShiQu_Click);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.groupBox5);
            this.tabPage2.Controls.Add(this.groupBox2);
            this.tabPage2.Controls.Add(this.groupBox3);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(233, 239);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "绘制区";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.Btn_L_Xian);
            this.groupBox5.Controls.Add(this.Btn_L_Dian);
            this.groupBox5.Controls.Add(this.label7);
            this.groupBox5.Controls.Add(this.TxtLiangGD);
            this.groupBox5.Controls.Add(this.label8);
            this.groupBox5.Controls.Add(this.TxtLiangNum);
            this.groupBox5.Controls.Add(this.CB_IsChongFu);
            this.groupBox5.Location = new System.Drawing.Point(7, 6);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(218, 68);
            this.groupBox5.TabIndex = 32;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "梁";
            // 
            // Btn_L_Xian
            // 
            this.Btn_L_Xian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_L_Xian.Location = new System.Drawing.Point(58, 38);
            this.Btn_L_Xian.Name = "Btn_L_Xian";
            this.Btn_L_Xian.Size = new System.Drawing.Size(70, 26);
            this.Btn_L_Xian.TabIndex = 28;
            this.Btn_L_Xian.Text = "线 布";
            this.Btn_L_Xian.UseVisualStyleBackColor = true;
            this.Btn_L_Xian.Click += new System.EventHandler(this.Btn_L_Xian_Click);
            // 
            // Btn_L_Dian
            // 
            this.Btn_L_Dian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_L_Dian.Location = new System.Drawing.Point(136, 38);
            this.Btn_L_Dian.Name = "Btn_L_Dian";
            this.Btn_L_Dian.Size = new System.Drawing.Size(70, 26);
            this.Btn_L_Dian.TabIndex = 29;
            this.Btn_L_Dian.Text = "点 布";
            this.Btn_L_Dian.UseVisualStyleBackColor = true;
            this.Btn_L_Dian.Click += new System.EventHandler(this.Btn_L_Dian_Click);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label7.Location = new System.Drawing.Point(106, 17);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(37, 15);
            this.label7.TabIndex = 24;
            this.label7.Text = "高度";
            // 
            // TxtLiangGD
            // 
            this.TxtLiangGD.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TxtLiangGD.Location = new System.Drawing.Point(144, 12);
            this.TxtLiangGD.Name = "TxtLiangGD";
            this.TxtLiangGD.Size = new System.Drawing.Size(57, 24);
            this.TxtLiangGD.TabIndex = 25;
            this.TxtLiangGD.Text = "300";
            this.TxtLiangGD.TextChanged += new System.EventHandler(this.TxtLiangGD_TextChanged);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label8.Location = new System.Drawing.Point(7, 17);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(37, 15);
            this.label8.TabIndex = 22;
            this.label8.Text = "编号";
            // 
            // TxtLiangNum
            // 
            this.TxtLiangNum.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TxtLiangNum.Location = new System.Drawing.Point(45, 12);
            this.TxtLiangNum.Name = "TxtLiangNum";
            this.TxtLiangNum.Size = new System.Drawing.Size(57, 24);
            this.TxtLiangNum.TabIndex = 23;
            this.TxtLiangNum.Text = "L1+";
            this.TxtLiangNum.TextChanged += new System.EventHandler(this.TxtLiangNum_TextChanged);
            // 
            // CB_IsChongFu
            // 
            this.CB_IsChongFu.AutoSize = true;
            this.CB_IsChongFu.Location = new System.Drawing.Point(14, 43);
            this.CB_IsChongFu.Name = "CB_IsChongFu";
            this.CB_IsChongFu.Size = new System.Drawing.Size(48, 16);
            this.CB_IsChongFu.TabIndex = 33;
            this.CB_IsChongFu.Text = "拾取";
            this.CB_IsChongFu.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.Btn_Z_Kuang);
            this.groupBox2.Controls.Add(this.Btn_Z_Xian);
            this.groupBox2.Controls.Add(this.Btn_Z_Dian);
            this.groupBox2.Controls.Add(this.label3);
            this.groupBox2.Controls.Add(this.TxtQiangHeigh);
            this.groupBox2.Controls.Add(this.label2);
            this.groupBox2.Controls.Add(this.TxtZhuNum);
            this.groupBox2.Location = new System.Drawing.Point(6, 76);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(218, 68);
            this.groupBox2.TabIndex = 28;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "墙柱";
            // 
            // Btn_Z_Xian
            // 
            this.Btn_Z_Xian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_Z_Xian.Location = new System.Drawing.Point(3, 39);
            this.Btn_Z_Xian.Name = "Btn_Z_Xian";
            this.Btn_Z_Xian.Size = new System.Drawing.Size(70, 26);
            this.Btn_Z_Xian.TabIndex = 21;
            this.Btn_Z_Xian.Text = "线 布";
            this.Btn_Z_Xian.UseVisualStyleBackColor = true;
            this.Btn_Z_Xian.Click += new System.EventHandler(this.Btn_Z_Xian_Click);
            // 
            // Btn_Z_Dian
            // 
            this.Btn_Z_Dian.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_Z_Dian.Location = new System.Drawing.Point(74, 39);
            this.Btn_Z_Dian.Name = "Btn_Z_Dian";
            this.Btn_Z_Dian.Size = new System.Drawing.Size(70, 26);
            this.Btn_Z_Dian.TabIndex = 21;
            this.Btn_Z_Dian.Text = "点 布";
            this.Btn_Z_Dian.UseVisualStyleBackColor = true;
            this.Btn_Z_Dian.Click += new System.EventHandler(this.Btn_Z_Dian_Click);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label3.Location = new System.Drawing.Point(108, 18);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(37, 15);
            this.label3.TabIndex = 17;
            this.label3.Text = "高度";
            // 
            // TxtQiangHeigh
            // 
            this.TxtQiangHeigh.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TxtQiangHeigh.Location = new System.Drawing.Point(146, 13);
            this.TxtQiangHeigh.Name = "TxtQiangHeigh";
            this.TxtQiangHeigh.Size = new System.Drawing.Size(57, 24);
            this.TxtQiangHeigh.TabIndex = 18;
            this.TxtQiangHeigh.Text = "3000";
            this.TxtQiangHeigh.TextChanged += new System.EventHandler(this.TxtQiangHeigh_TextChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.label2.Location = new System.Drawing.Point(9, 18);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(37, 15);
            this.label2.TabIndex = 15;
            this.label2.Text = "编号";
            // 
            // TxtZhuNum
            // 
            this.TxtZhuNum.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.TxtZhuNum.Location = new System.Drawing.Point(47, 13);
            this.TxtZhuNum.Name = "TxtZhuNum";
            this.TxtZhuNum.Size = new System.Drawing.Size(57, 24);
            this.TxtZhuNum.TabIndex = 16;
            this.TxtZhuNum.Text = "Q1+";
            this.TxtZhuNum.TextChanged += new System.EventHandler(this.TxtZhuNum_TextChanged);
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.btn_Arrangement);
            this.tabPage4.Controls.Add(this.Btn_UpdateBG);
            this.tabPage4.Controls.Add(this.Btn_ConLiang);
            this.tabPage4.Controls.Add(this.Btn_BreaKLiang);
            this.tabPage4.Controls.Add(this.Btn_Sigle);
            this.tabPage4.Controls.Add(this.groupBox6);
            this.tabPage4.Controls.Add(this.groupBox8);
            this.tabPage4.Controls.Add(this.groupBox7);
            this.tabPage4.Controls.Add(this.Btn_ShowLZB);
            this.tabPage4.Location = new System.Drawing.Point(4, 22);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage4.Size = new System.Drawing.Size(233, 239);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Text = "修改区";
            this.tabPage4.UseVisualStyleBackColor = true;
            // 
            // btn_Arrangement
            // 
            this.btn_Arrangement.Font = new System.Drawing.Font("宋体", 10F);
            this.btn_Arrangement.Location = new System.Drawing.Point(14, 174);
            this.btn_Arrangement.Name = "btn_Arrangement";
            this.btn_Arrangement.Size = new System.Drawing.Size(100, 27);
            this.btn_Arrangement.TabIndex = 41;
            this.btn_Arrangement.Text = "连 接 柱";
            this.btn_Arrangement.UseVisualStyleBackColor = true;
            this.btn_Arrangement.Click += new System.EventHandler(this.btn_Arrangement_Click);
            // 
            // Btn_UpdateBG
            // 
            this.Btn_UpdateBG.Font = new System.Drawing.Font("宋体", 10F);
            this.Btn_UpdateBG.Location = new System.Drawing.Point(115, 174);
            this.Btn_UpdateBG.Name = "Btn_UpdateBG";
            this.Btn_UpdateBG.Size = new System.Drawing.Size(100, 27);
            this.Btn_UpdateBG.TabIndex = 40;
            this.Btn_UpdateBG.Text = "改 标 高";
            this.Btn_UpdateBG.UseVisualStyleBackColor = true;
            this.Btn_UpdateBG.Click += new System.EventHandler(this.Btn_UpdateBG_Click);
            // 
            // Btn_ConLiang
            // 
            this.Btn_ConLiang.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_ConLiang.ForeColor = System.Drawing.Color.Navy;
            this.Btn_ConLiang.Location = new System.Drawing.Point(115, 205);
            this.Btn_ConLiang.Name = "Btn_ConLiang";
            this.Btn_ConLiang.Size = new System.Drawing.Size(100, 27);
            this.Btn_ConLiang.TabIndex = 29;
            this.Btn_ConLiang.Text = "连 接 梁";
            this.Btn_ConLiang.UseVisualStyleBackColor = true;
            this.Btn_ConLiang.Click += new System.EventHandler(this.Btn_ConLiang_Click);
            // 
            // Btn_BreaKLiang
            // 
            this.Btn_BreaKLiang.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_BreaKLiang.ForeColor = System.Drawing.Color.Crimson;
            this.Btn_BreaKLiang.Location = new System.Drawing.Point(14, 205);
            this.Btn_BreaKLiang.Name = "Btn_BreaKLiang";
            this.Btn_BreaKLiang.Size = new System.Drawing.Size(100, 27);
            this.Btn_BreaKLiang.TabIndex = 29;
            this.Btn_BreaKLiang.Text = "打 断 梁";
            this.Btn_BreaKLiang.UseVisualStyleBackColor = true;
            this.Btn_BreaKLiang.Click += new System.EventHandler(this.Btn_BreaKLiang_Click);
            // 
            // Btn_Sigle
            // 
            this.Btn_Sigle.Font = new System.Drawing.Font("宋体", 10F);
            this.Btn_Sigle.Location = new System.Drawing.Point(115, 144);
            this.Btn_Sigle.Name = "Btn_Sigle";
            this.Btn_Sigle.Size = new System.Drawing.Size(100, 27);
            this.Btn_Sigle.TabIndex = 27;
            this.Btn_Sigle.Text = "选择隐藏图形";
            this.Btn_Sigle.UseVisualStyleBackColor = true;
            this.Btn_Sigle.Click += new System.EventHandler(this.Btn_Sigle_Click);
            // 
            // groupBox6
            // 
            this.groupBox6.Controls.Add(this.btn_calcPartLine);
            this.groupBox6.Controls.Add(this.btn_addPartLine);
            this.groupBox6.Location = new System.Drawing.Point(7, 98);
            this.groupBox6.Name = "groupBox6";
            this.groupBox6.Size = new System.Drawing.Size(214, 44);
            this.groupBox6.TabIndex = 38;
            this.groupBox6.TabStop = false;
            this.groupBox6.Text = "分割线";
            // 
            // btn_calcPartLine
            // 
            this.btn_calcPartLine.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_calcPartLine.Location = new System.Drawing.Point(111, 13);
            this.btn_calcPartLine.Name = "btn_calcPartLine";
            this.btn_calcPartLine.Size = new System.Drawing.Size(97, 26);
            this.btn_calcPartLine.TabIndex = 36;
            this.btn_calcPartLine.Text = "计算分割";
            this.btn_calcPartLine.UseVisualStyleBackColor = true;
            this.btn_calcPartLine.Click += new System.EventHandler(this.btn_calcPartLine_Click);
            // 
            // btn_addPartLine
            // 
            this.btn_addPartLine.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btn_addPartLine.ForeColor = System.Drawing.Color.Maroon;
            this.btn_addPartLine.Location = new System.Drawing.Point(8, 13);
            this.btn_addPartLine.Name = "btn_addPartLine";
            this.btn_addPartLine.Size = new System.Drawing.Size(97, 26);
            this.btn_addPartLine.TabIndex = 35;
            this.btn_addPartLine.Text = "绘 制";
            this.btn_addPartLine.UseVisualStyleBackColor = true;
            this.btn_addPartLine.Click += new System.EventHandler(this.btn_addPartLine_Click);
            // 
            // groupBox8
            // 
            this.groupBox8.Controls.Add(this.txt_zhuDongBG);
            this.groupBox8.Controls.Add(this.Btn_Zhu_ZhuDong);
            this.groupBox8.Location = new System.Drawing.Point(6, 52);
            this.groupBox8.Name = "groupBox8";
            this.groupBox8.Size = new System.Drawing.Size(215, 44);
            this.groupBox8.TabIndex = 39;
            this.groupBox8.TabStop = false;
            this.groupBox8.Text = "墙开洞";
            // 
            // txt_zhuDongBG
            // 
            this.txt_zhuDongBG.Font = new System.Drawing.Font("宋体", 11F, System.Drawing.FontStyle.Bold);
            this.txt_zhuDongBG.Location = new System.Drawing.Point(11, 15);
            this.txt_zhuDongBG.Name = "txt_zhuDongBG";
            this.txt_zhuDongBG.Size = new System.Drawing.Size(97, 24);
            this.txt_zhuDongBG.TabIndex = 35;
            this.txt_zhuDongBG.Text = "200 -200";
            this.txt_zhuDongBG.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // Btn_Zhu_ZhuDong
            // 
            this.Btn_Zhu_ZhuDong.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_Zhu_ZhuDong.Location = new System.Drawing.Point(126, 14);
            this.Btn_Zhu_ZhuDong.Name = "Btn_Zhu_ZhuDong";
            this.Btn_Zhu_ZhuDong.Size = new System.Drawing.Size(68, 27);
            this.Btn_Zhu_ZhuDong.TabIndex = 33;
            this.Btn_Zhu_ZhuDong.Text = "开 洞";
            this.Btn_Zhu_ZhuDong.UseVisualStyleBackColor = true;
            this.Btn_Zhu_ZhuDong.Click += new System.EventHandler(this.Btn_Zhu_ZhuDong_Click);
            // 
            // groupBox7
            // 
            this.groupBox7.Controls.Add(this.Btn_ChangeEntity);
            this.groupBox7.Controls.Add(this.Btn_B_ZhuDong);
            this.groupBox7.Location = new System.Drawing.Point(6, 6);
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Size = new System.Drawing.Size(215, 44);
            this.groupBox7.TabIndex = 39;
            this.groupBox7.TabStop = false;
            this.groupBox7.Text = "板开洞";
            // 
            // Btn_ChangeEntity
            // 
            this.Btn_ChangeEntity.Font = new System.Drawing.Font("宋体", 10F);
            this.Btn_ChangeEntity.Location = new System.Drawing.Point(110, 13);
            this.Btn_ChangeEntity.Name = "Btn_ChangeEntity";
            this.Btn_ChangeEntity.Size = new System.Drawing.Size(99, 27);
            this.Btn_ChangeEntity.TabIndex = 34;
            this.Btn_ChangeEntity.Text = "显示转换";
            this.Btn_ChangeEntity.UseVisualStyleBackColor = true;
            this.Btn_ChangeEntity.Click += new System.EventHandler(this.Btn_ChangeEntity_Click);
            // 
            // Btn_B_ZhuDong
            // 
            this.Btn_B_ZhuDong.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_B_ZhuDong.Location = new System.Drawing.Point(11, 13);
            this.Btn_B_ZhuDong.Name = "Btn_B_ZhuDong";
            this.Btn_B_ZhuDong.Size = new System.Drawing.Size(68, 27);
            this.Btn_B_ZhuDong.TabIndex = 33;
            this.Btn_B_ZhuDong.Text = "开 洞";
            this.Btn_B_ZhuDong.UseVisualStyleBackColor = true;
            this.Btn_B_ZhuDong.Click += new System.EventHandler(this.Btn_B_ZhuDong_Click);
            // 
            // Btn_ShowLZB
            // 
            this.Btn_ShowLZB.Font = new System.Drawing.Font("宋体", 10F);
            this.Btn_ShowLZB.Location = new System.Drawing.Point(14, 144);
            this.Btn_ShowLZB.Name = "Btn_ShowLZB";
            this.Btn_ShowLZB.Size = new System.Drawing.Size(100, 27);
            this.Btn_ShowLZB.TabIndex = 26;
            this.Btn_ShowLZB.Text = "只显模板图形";
            this.Btn_ShowLZB.UseVisualStyleBackColor = true;
            this.Btn_ShowLZB.Click += new System.EventHandler(this.Btn_ShowLZB_Click);
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.groupBox4);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(233, 239);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "计算区";
            this.tabPage3.UseVisualStyleBackColor = true;
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.button2);
            this.groupBox4.Controls.Add(this.button1);
            this.groupBox4.Controls.Add(this.Btn_3d);
            this.groupBox4.Controls.Add(this.Btn_Calc);
            this.groupBox4.Location = new System.Drawing.Point(7, 7);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(215, 102);
            this.groupBox4.TabIndex = 37;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "功能区域";
            // 
            // button2
            // 
            this.button2.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.button2.Location = new System.Drawing.Point(112, 61);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(97, 30);
            this.button2.TabIndex = 34;
            this.button2.Text = "生成计算表";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // button1
            // 
            this.button1.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.button1.Location = new System.Drawing.Point(11, 61);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(97, 30);
            this.button1.TabIndex = 33;
            this.button1.Text = "计算表界面";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // Btn_3d
            // 
            this.Btn_3d.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_3d.Location = new System.Drawing.Point(112, 22);
            this.Btn_3d.Name = "Btn_3d";
            this.Btn_3d.Size = new System.Drawing.Size(97, 30);
            this.Btn_3d.TabIndex = 14;
            this.Btn_3d.Text = "查看3D";
            this.Btn_3d.UseVisualStyleBackColor = true;
            this.Btn_3d.Click += new System.EventHandler(this.Btn_3d_Click);
            // 
            // Btn_Calc
            // 
            this.Btn_Calc.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_Calc.Location = new System.Drawing.Point(11, 22);
            this.Btn_Calc.Name = "Btn_Calc";
            this.Btn_Calc.Size = new System.Drawing.Size(97, 30);
            this.Btn_Calc.TabIndex = 15;
            this.Btn_Calc.Text = "综合计算";
            this.Btn_Calc.UseVisualStyleBackColor = true;
            this.Btn_Calc.Click += new System.EventHandler(this.Btn_Calc_Click);
            // 
            // timer1
            // 
            this.timer1.Enabled = true;
            this.timer1.Interval = 3000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // Btn_Z_Kuang
            // 
            this.Btn_Z_Kuang.Font = new System.Drawing.Font("宋体", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.Btn_Z_Kuang.Location = new System.Drawing.Point(145, 39);
            this.Btn_Z_Kuang.Name = "Btn_Z_Kuang";
            this.Btn_Z_Kuang.Size = new System.Drawing.Size(70, 26);
            this.Btn_Z_Kuang.TabIndex = 22;
            this.Btn_Z_Kuang.Text = "框 选";
            this.Btn_Z_Kuang.UseVisualStyleBackColor = true;
            this.Btn_Z_Kuang.Click += new System.EventHandler(this.Btn_Z_Kuang_Click);
            // 
            // ETemlate
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.MB_TPage);
            this.Name = "ETemlate";
            this.Size = new System.Drawing.Size(249, 273);
            this.Load += new System.EventHandler(this.ETemlate_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.MB_TPage.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.boxLianLiang.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.groupBox5.ResumeLayout(false);
            this.groupBox5.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.tabPage4.ResumeLayout(false);
            this.groupBox6.ResumeLayout(false);
            this.groupBox8.ResumeLayout(false);
            this.groupBox8.PerformLayout();
            this.groupBox7.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
