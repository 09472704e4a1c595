/*
 * Turns picks and typed sizes from a CAD session into text arithmetic expressions and writes them
 * as rows of a DataGridView. Each picking method connects through M, loops over prompts and builds
 * up to three expression strings, one each for the mbljss, tljss and tyjss columns. It then hands
 * them to DataToDataGridView, which fills or appends a row. DataCompute evaluates each expression
 * times the row's sl value into the mbl, tl and tyl columns and wraps long expression text. The
 * fields gjmc, p_bl, p_hd, mbljs, tljs and tyjs are shared scratch state that each method resets
 * or overwrites before use.
 */
using System;
using System.Windows.Forms;

namespace LANMEREX
{
    public class CadQuantityExporter
    {
        private Publics.Acad M;
        /// <summary>
        /// Parses numbers (TextToNum), splits size text (TextSplit) and evaluates the expression
        /// strings (Eval) for every method here.
        /// </summary>
        DataTables.TongYongBiao tybdb;
        /// <summary>
        /// Each entry point stores its grid here, but the methods work on their own dgv parameter.
        /// </summary>
        DataGridView dgv;
        string gjmc;
        float p_bl, p_hd;
        string mbljs, tljs, tyjs;
        /// <summary>
        /// The constructor leaves this unset, so callers must assign it before any method that
        /// reads MinColumnWidth or RowSpacing. Those values are pasted into the expression text as
        /// they are.
        /// </summary>
        public LANMEREXSetup c_setup;

        public CadQuantityExporter()
        {
            M = new Publics.Acad();
            tybdb = new DataTables.TongYongBiao();
        }

        //点选柱子(矩形)
        public void PickRectanglePillar(DataGridView dgv)
        {
            this.dgv = dgv;
            // When the connect call on M returns false, the grid is left untouched.
            if (!M.ConnectCAD(null)) return;
            try
            {
                // Caps the session at 99 picks; entering 0 at the prompt ends it sooner.
                for (int i = 1; i < 100; i++)
                {
                    if (M.PromptInputNumber("点选柱子（1继续，0退出）", 1) == 0)
                        break;
                    // Clears the previous pick so that a pick returning nothing fails the check
                    // below instead of reusing old values.
                    gjmc = "";
                    p_bl = 0;
                    p_hd = 0;
                    M.MB_PickPillarData(ref gjmc, ref p_bl, ref p_hd, Publics.GlobalSetup.sqhwzys);
                    if (gjmc != "" && p_bl > 0 && p_hd > 0)
                    {
                        // Example: p_bl 400, p_hd 600, MinColumnWidth 3.6 and RowSpacing 0.12 give
                        // "(0.4+0.6)*2*(3.6-0.12)". The /1000f turns the picked sizes into the
                        // units the expression uses.
                        mbljs = "(" + p_bl / 1000f + "+" + p_hd / 1000f + ")*2*(" + c_setup.MinColumnWidth + "-" + c_setup.RowSpacing + ")";
                        tljs = p_bl / 1000f + "*" + p_hd / 1000f + "*(" + c_setup.MinColumnWidth + "-" + c_setup.RowSpacing + ")";
                        tyjs = p_bl / 1000f + "*" + p_hd / 1000f;
                        // Passes dybh true, so a row already listing this gjmc with an empty
                        // mbljss is filled in before any new row is added.
                        DataToDataGridView(dgv, true, gjmc, 1, mbljs, tljs, tyjs, "");      //数据输出到表格
                    }
                }
                M.SetWindow(1);
            }
            catch (Exception ex)
            {
                M.SetWindow(1);
                MessageBox.Show(ex.Message, "点选柱子出错!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        //点选柱子(墙柱)
        public void PickWallPillar(DataGridView dgv, float bl = 1f)
        {
            this.dgv = dgv;
            if (!M.ConnectCAD(null)) return;
            string[] nums;
            int scts;
            try
            {
                for (int i = 1; i < 100; i++)
                {
                    // The typed count becomes the row's sl, so DataCompute multiplies every
                    // expression by it. A count of 0 ends the loop.
                    scts = M.PromptInputNumber("输入数量（0退出）", 1);
                    if (scts == 0)
                        break;
                    // A bl of 0 only switches the prompt text; bl is also passed on to the
                    // polyline call.
                    gjmc = M.PickText(bl == 0f ? "选择墙编号" : "选择柱编号", Publics.GlobalSetup.sqhwzys);
                    nums = M.MB_GetPolyLine_GetAreaLength(bl, Publics.GlobalSetup.hxxk, Publics.GlobalSetup.sqhwzys, Publics.GlobalSetup.bzzg);
                    // nums[1] is wrapped in parentheses because it may itself be a sum. nums[0]
                    // goes into tljs and also stands alone as the tyjss text.
                    mbljs = "(" + nums[1] + ")*(" + c_setup.MinColumnWidth + "-" + c_setup.RowSpacing + ")";
                    tljs = nums[0] + "*(" + c_setup.MinColumnWidth + "-" + c_setup.RowSpacing + ")";
                    DataToDataGridView(dgv, false, gjmc, scts, mbljs, tljs, nums[0], "");      //数据输出到表格
                }
                M.SetWindow(1);
            }
            catch (Exception ex)
            {
                M.SetWindow(1);
                MessageBox.Show(ex.Message, "点选墙柱出错!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        //楼板计算
        public void FloorCompute(DataGridView dgv)
        {
            this.dgv = dgv;
            if (!M.ConnectCAD(null)) return;
            string[] nums;
            nums = M.MB_GetPolyLine_GetAreaLength(1f, Publics.GlobalSetup.hxxk, Publics.GlobalSetup.sqhwzys, Publics.GlobalSetup.bzzg);
            dgv.Rows.Add();
            // Rows.Add appends before the grid's trailing new-row, so the added row sits at
            // RowCount - 2. The same pattern is used in DataToDataGridView.
            int row = dgv.RowCount - 2;
            dgv.Rows[row].Cells["jh"].Value = row + 1;
            dgv.Rows[row].Cells["gjmc"].Value = "板";
            dgv.Rows[row].Cells["sl"].Value = 1;
            float kc = 0;
            // Sums the kcmj cells of every earlier row, skipping null cells. The total is
            // subtracted as a plain number in the mbljss text.
            for (int j = 0; j < row; j++)
            {
                if (dgv.Rows[j].Cells["kcmj"].Value != null)
                    kc += tybdb.TextToNum(dgv.Rows[j].Cells["kcmj"].Value.ToString());
            }
            // Example: nums "50" and "30", RowSpacing 0.12 and kc 1.5 give "50+(30)*0.12-1.5".
            dgv.Rows[row].Cells["mbljss"].Value = nums[0] + "+(" + nums[1] + ")*" + c_setup.RowSpacing + "-" + kc;
            dgv.Rows[row].Cells["tljss"].Value = nums[0] + "*" + c_setup.RowSpacing;
            dgv.Rows[row].Cells["tyjss"].Value = nums[0];
            dgv.Rows[row].Cells["bz"].Value = "楼板";
            // Called directly rather than through DataToDataGridView, so floor rows never merge
            // with existing rows.
            DataCompute(dgv, row);
            M.SetWindow(1);
        }

        //孔洞计算
        public void HoleCompute(DataGridView dgv)
        {
            this.dgv = dgv;
            if (!M.ConnectCAD(null)) return;
            M.AddLayer("Polyline", 1);
            for (int i = 1; i < 100; i++)
            {
                // The try sits inside the loop, so an error shows a message and the next hole type
                // is prompted for instead of ending the session.
                try
                {
                    int zt = M.PromptInputNumber("洞口类型（1板洞多段线，2板洞尺寸，3墙洞多段线，4墙洞尺寸，0退出）", 1);
                    if (zt == 0)
                    {
                        M.SetWindow(1);
                        return;
                    }
                    mbljs = "";
                    tljs = "";
                    tyjs = "";
                    // Slab holes use RowSpacing as depth. Wall holes (types 3 and 4) ask for a
                    // thickness, and an empty or zero entry falls back to 0.2.
                    float hd = c_setup.RowSpacing;
                    if (zt == 3 || zt == 4)
                    {
                        string hds = M.PromptInputString("输入墙厚（m）", "");
                        hd = tybdb.TextToNum(hds);
                        if (hd == 0f)
                            hd = 0.2f;
                    }
                    if (zt == 1 || zt == 3)
                    {
                        string[] nums;
                        for (int j = 1; j < 20; j++)
                        {
                            nums = M.MB_GetPolyLine_GetAreaLength(1f, Publics.GlobalSetup.hxxk, Publics.GlobalSetup.sqhwzys, Publics.GlobalSetup.bzzg);
                            // An empty or null area from the polyline call is how the user
                            // finishes this hole group.
                            if (nums[0] == null || nums[0].Length <= 0)
                            {
                                // Each piece adds a leading '+', so a length above 3 means at
                                // least one piece was added. Substring(1) strips that first '+'.
                                if (mbljs.Length > 3)
                                {
                                    if (zt == 1)
                                    {
                                        gjmc = "板洞口";
                                        mbljs = mbljs.Substring(1) + "-(" + tyjs.Substring(1) + ")";
                                    }
                                    else
                                    {
                                        gjmc = "墙洞口";
                                        // Wall holes subtract the opening area twice, slab holes
                                        // once. tyjs only feeds this subtraction and is not
                                        // written to the tyjss column.
                                        mbljs = mbljs.Substring(1) + "-(" + tyjs.Substring(1) + ")*2";
                                    }
                                    // The tl expression is negated as a whole so the row reduces
                                    // the total.
                                    tljs = "-(" + tljs.Substring(1) + ")";
                                    DataToDataGridView(dgv, false, gjmc, 1, mbljs, tljs, "", "");
                                }
                                break;
                            }
                            mbljs = mbljs + "+(" + nums[1] + ")*" + hd;
                            tljs = tljs + "+" + nums[0] + "*" + hd;
                            tyjs = tyjs + "+" + nums[0];
                        }
                    }
                    else if (zt == 2 || zt == 4)
                    {
                        string size;
                        for (int j = 1; j < 20; j++)
                        {
                            size = M.PromptInputString("输入洞口尺寸（宽*高，输入0结束）", "");
                            // Example: type 2 with hd 0.12, entering "1*2" then "0" gives mbljss
                            // "(1+2)*2*0.12-(1*2)" and tljss "-(1*2*0.12)".
                            if (size == "0")
                            {
                                if (mbljs.Length > 3)
                                {
                                    if (zt == 2)
                                    {
                                        gjmc = "板洞口";
                                        mbljs = mbljs.Substring(1) + "-(" + tyjs.Substring(1) + ")";
                                    }
                                    else
                                    {
                                        gjmc = "墙洞口";
                                        mbljs = mbljs.Substring(1) + "-(" + tyjs.Substring(1) + ")*2";
                                    }
                                    tljs = "-(" + tljs.Substring(1) + ")";
                                    DataToDataGridView(dgv, false, gjmc, 1, mbljs, tljs, "", "");
                                }
                                break;
                            }
                            // Splits the typed "w*h" on '*' and uses w+h as half the perimeter,
                            // hence the *2.
                            mbljs = mbljs + "+(" + tybdb.TextSplit(size, "*", 0) + "+" + tybdb.TextSplit(size, "*", 1) + ")*2*" + hd;
                            tljs = tljs + "+" + size + "*" + hd;
                            tyjs = tyjs + "+" + size;
                        }
                    }
                }
                catch (Exception ex)
                {
                    M.SetWindow(1);
                    MessageBox.Show(ex.Message, "标注洞口出错!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                // Runs after every pass, error or not. SetWindow(1) is called only on exit.
                M.SetWindow(-1);
            }
            M.SetWindow(1);
        }

        //测量长度
        public void MeasuringLength(DataGridView dgv)
        {
            this.dgv = dgv;
            if (!M.ConnectCAD(null)) return;
            try
            {
                string section = M.PromptInputString("输入梁截面（宽*高）", "");
                // An empty section ends the command before any point is picked.
                if (section == "")
                {
                    M.SetWindow(1);
                    return;
                }
                tljs = "";
                tyjs = "";
                M.AddLayer("Polyline", 1);
                double[] point1 = new double[3];
                double[] point2 = new double[3];
                double[] tpl = new double[3], sp = new double[4];
                double lx = 0, ly = 0, pl = 0;
                string point = "";
                // Each pass takes a pair of clicks. An exception from picking, such as a cancelled
                // click, breaks the loop and keeps the segments measured so far.
                for (int i = 1; i < 100; i++)
                {
                    try
                    {
                        point1 = M.ClickSelectPoint("选择第" + i + "点:");
                        point2 = M.ClickSelectPoint(point1, "选择第" + i + "点:");
                        lx = Math.Abs(point2[0] - point1[0]);
                        ly = Math.Abs(point2[1] - point1[1]);
                        // Straight-line distance divided by 1000 and rounded to 3 decimals.
                        // Example: points (0,0) and (3000,4000) give 5.
                        pl = Math.Round(Math.Sqrt(lx * lx + ly * ly) / 1000, 3);
                        // The label is placed at the midpoint of the two clicks and angled along
                        // the segment.
                        tpl[0] = (point1[0] + point2[0]) / 2;
                        tpl[1] = (point1[1] + point2[1]) / 2;
                        M.DimensionText("Polyline", pl.ToString(), tpl, Publics.GlobalSetup.bzzg, M.PointToRadian(point1, point2));
                        sp[0] = point1[0];
                        sp[1] = point1[1];
                        sp[2] = point2[0];
                        sp[3] = point2[1];
                        M.DrawPolyLine("Polyline", sp, Publics.GlobalSetup.hxxk * 2f, -1, -1f);
                        // Builds "+l1+l2…" with a leading '+', which Substring(1) removes below.
                        point = point + "+" + pl;
                    }
                    catch (Exception)
                    { break; }
                }
                // pl holds only the last measured length, and is 0 when no pair was measured.
                if (pl > 0)
                {
                    string[] sizes = section.Split('*');
                    // Splitting "+5.2+3.1" gives three parts (an empty one first), so more than
                    // two parts means several segments that need parentheses.
                    string[] lengths = point.Split('+');
                    if (sizes.Length > 1)
                    {
                        if (lengths.Length > 2)
                        {
                            // Example: section "0.3*0.6" and lengths 5.2 and 3.1 give
                            // "(5.2+3.1)*(0.3+0.6*2)", "(5.2+3.1)*0.3*0.6" and "(5.2+3.1)*0.3".
                            mbljs = "(" + point.Substring(1) + ")*(" + sizes[0] + "+" + sizes[1] + "*2)";
                            tljs = "(" + point.Substring(1) + ")*" + section;
                            tyjs = "(" + point.Substring(1) + ")*" + sizes[0];
                        }
                        else
                        {
                            mbljs = point.Substring(1) + "*(" + sizes[0] + "+" + sizes[1] + "*2)";
                            tljs = point.Substring(1) + "*" + section;
                            tyjs = point.Substring(1) + "*" + sizes[0];
                        }
                    }
                    else
                    {
                        // A section without '*' yields only mbljss. tljs and tyjs stay as the
                        // empty strings set earlier, so those columns are skipped.
                        if (lengths.Length > 2)
                            mbljs = "(" + point.Substring(1) + ")*" + sizes[0];
                        else
                            mbljs = point.Substring(1) + "*" + sizes[0];
                    }
                    DataToDataGridView(dgv, false, "梁", 1, mbljs, tljs, tyjs, "");
                }
            }
            catch
            { }
            M.SetWindow(1);
        }

        public void DataAdjust(DataGridView dgv)
        {
            this.dgv = dgv;
            if (!M.ConnectCAD(null)) return;
            tljs = "";
            M.AddLayer("Polyline", 1);
            string hds = M.PromptInputString("输入厚度（m）", "");
            // An empty thickness skips picking entirely. A value that parses to 0 falls back to
            // 0.1.
            if (hds != "")
            {
                float hd = tybdb.TextToNum(hds);
                if (hd == 0f)
                    hd = 0.1f;
                string[] nums;
                for (int i = 1; i < 20; i++)
                {
                    nums = M.MB_GetPolyLine_GetAreaLength(1f, Publics.GlobalSetup.hxxk, Publics.GlobalSetup.sqhwzys, Publics.GlobalSetup.bzzg);
                    // Only null ends the loop here, unlike HoleCompute, which also stops on an
                    // empty string.
                    if (nums[0] == null)
                    {
                        if (tljs.Length > 1)
                        {
                            string[] areas = tljs.Split('+');
                            // Example: hd 0.1 with areas 12.5 and 8 gives "0.1*(12.5+8)". A single
                            // area gives "0.1*12.5".
                            if (areas.Length > 2)
                                tljs = hd + "*(" + tljs.Substring(1) + ")";
                            else
                                tljs = hd + "*" + tljs.Substring(1);
                            // Only the tljss column is filled, so DataCompute sets tl alone for
                            // this row.
                            DataToDataGridView(dgv, false, "垫层", 1, "", tljs, "", ""); //数据输出到表格
                        }
                        break;
                    }
                    tljs = tljs + "+" + nums[0];
                }
            }
            M.SetWindow(1);
        }

        //数据输出到表格（数据加载）
        public void DataToDataGridView(DataGridView dgv, bool dybh, string gjmc, int sl, string mbljss, string tljss, string tyjss, string bz)
        {
            int row;
            bool found = false;
            #region 数据输出到表格
            // With dybh set, every earlier row with the same gjmc and an empty mbljss is filled,
            // not just the first. Their sl value is left as it was.
            if (dybh)
            {
                // RowCount - 1 leaves out the trailing new-row.
                for (int i = 0; i < dgv.RowCount - 1; i++)
                {
                    if (Convert.ToString(dgv.Rows[i].Cells["gjmc"].Value) != ""
                        && gjmc.Equals(Convert.ToString(dgv.Rows[i].Cells["gjmc"].Value))
                        && Convert.ToString(dgv.Rows[i].Cells["mbljss"].Value) == "")
                    {
                        dgv.Rows[i].Cells["jh"].Value = i + 1;
                        dgv.Rows[i].Cells["mbljss"].Value = mbljss;
                        dgv.Rows[i].Cells["tljss"].Value = tljss;
                        dgv.Rows[i].Cells["tyjss"].Value = tyjss;
                        dgv.Rows[i].Cells["bz"].Value = bz;
                        DataCompute(dgv, i);
                        found = true;
                    }
                }
            }
            // A new row is appended only when no existing row was filled.
            if (found)
                return;
            dgv.Rows.Add();
            row = dgv.RowCount - 2;
            dgv.Rows[row].Cells["jh"].Value = row + 1;
            dgv.Rows[row].Cells["gjmc"].Value = gjmc;
            dgv.Rows[row].Cells["sl"].Value = sl;
            dgv.Rows[row].Cells["mbljss"].Value = mbljss;
            dgv.Rows[row].Cells["tljss"].Value = tljss;
            dgv.Rows[row].Cells["tyjss"].Value = tyjss;
            dgv.Rows[row].Cells["bz"].Value = bz;
            DataCompute(dgv, row);
            #endregion
        }

        //表格数据计算
        public void DataCompute(DataGridView dgv, int row)
        {
            string s;
            string a;
            int pos;
            // The sl text is appended as a multiplier, so each result is the expression times that
            // count.
            a = Convert.ToString(dgv.Rows[row].Cells["sl"].Value);
            if (Convert.ToString(dgv.Rows[row].Cells["mbljss"].Value) != "")
            {
                s = dgv.Rows[row].Cells["mbljss"].Value.ToString();
                // The unwrapped text is evaluated first, with Eval given 3 as its second argument.
                dgv.Rows[row].Cells["mbl"].Value = tybdb.Eval("(" + s + ")*" + a, 3);
                if (s.Length > 40)
                {
                    s = s.Replace("\n", "");
                    // Looks for a '+' within ten characters from index 35. Math.Min keeps the
                    // search inside the string for lengths from 41 to 45.
                    pos = s.IndexOf("+", 35, Math.Min(10, s.Length - 36));
                    if (pos > 0)
                    {
                        // A break goes after a '+' or, failing that, before a '*'. Newlines are
                        // stripped first so that re-running on wrapped text breaks it only once.
                        dgv.Rows[row].Cells["mbljss"].Value = s.Insert(pos + 1, "\n");
                    }
                    else
                    {
                        pos = s.IndexOf("*", 35, Math.Min(10, s.Length - 36));
                        if (pos > 0)
                            dgv.Rows[row].Cells["mbljss"].Value = s.Insert(pos, "\n");
                    }
                    // Only mbljss rows get the taller height; the tljss wrapping below does not
                    // change it.
                    dgv.Rows[row].Height = 45;
                }
            }
            if (Convert.ToString(dgv.Rows[row].Cells["tljss"].Value) != "")
            {
                s = Convert.ToString(dgv.Rows[row].Cells["tljss"].Value);
                dgv.Rows[row].Cells["tl"].Value = tybdb.Eval("(" + s + ")*" + a, 3);
                // Same wrapping as mbljss, with a 30-character trigger and a search from index 25.
                if (s.Length > 30)
                {
                    s = s.Replace("\n", "");
                    pos = s.IndexOf("+", 25, Math.Min(10, s.Length - 26));
                    if (pos > 0)
                    {
                        dgv.Rows[row].Cells["tljss"].Value = s.Insert(pos + 1, "\n");
                    }
                    else
                    {
                        pos = s.IndexOf("*", 25, Math.Min(10, s.Length - 26));
                        if (pos > 0)
                            dgv.Rows[row].Cells["tljss"].Value = s.Insert(pos, "\n");
                    }
                }
            }
            // tyl is computed only when tyjss has text and is never wrapped.
            if (Convert.ToString(dgv.Rows[row].Cells["tyjss"].Value) == "")
                return;
            dgv.Rows[row].Cells["tyl"].Value = tybdb.Eval("(" + dgv.Rows[row].Cells["tyjss"].Value + ")*" + a, 3);
        }
    }
}
