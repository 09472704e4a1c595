/*
 * Computes a value for every data row of a grid and writes it into a result cell. It uses a table
 * stored as JSON in TableSetup.Jgdj, or GetDefaultJgdj when that setting is empty. Each table
 * row's first entry becomes a key, and entries 1 to 9 are split into nine Hashtables under that
 * key. For each grid row, one cell's text minus its first character picks the table entry. The
 * diagram object in another cell then picks which column's expression is joined with row text and
 * passed to Eval. The flags TableSetup.Azhjj and TableSetup.Gjagjj switch between whole branches.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        public void jiagongjijia(DataGridView dgv2)
        {
            // Every loop below stops before the last row, so a grid with one row or none has
            // nothing to process.
            if (dgv2.Rows.Count < 2)
            {
                return;
            }
            JavaScriptSerializer jss = new JavaScriptSerializer();
            // Raised to int.MaxValue so a large table string is not rejected by the serializer's
            // default length limit.
            jss.MaxJsonLength = int.MaxValue;
            if (TableSetup.Jgdj == "")
            {
                TableSetup.Jgdj = GetDefaultJgdj();
            }
            List<String[]> YuanShuJu = new List<String[]>();
            // The loop below reads indexes 0 to 9, so every deserialized row must have at least
            // ten entries.
            YuanShuJu = jss.Deserialize<List<String[]>>(TableSetup.Jgdj);
            Hashtable hchailiao = new Hashtable();
            Hashtable hone = new Hashtable();
            Hashtable htwo = new Hashtable();
            Hashtable hxinzeng = new Hashtable();
            Hashtable hxiugai = new Hashtable();
            Hashtable hzhongliang = new Hashtable();
            Hashtable hchecha = new Hashtable();
            Hashtable hkzkuan = new Hashtable();
            Hashtable hzzbhao = new Hashtable();
            int colsnum = YuanShuJu[0].Length;
            Ediagram.List_diagram dc;
            string biaoqian;
            string pinhao;
            string gongshi;
            string jianma;
            string jieguo;
            string[] fenduan;
            List<string> jtou;
            string[] leixing;
            int jishu;
            int changdu;
            int[] fanwei;

            // Hashtable.Add throws on a duplicate key, so first entries must be unique. A key that
            // is looked up later but not found yields null, which Convert.ToString and
            // string.Concat treat as empty text.
            for (int y = 0; y < YuanShuJu.Count; y++)
            {
                hchailiao.Add(YuanShuJu[y][0], YuanShuJu[y][1]);
                hone.Add(YuanShuJu[y][0], YuanShuJu[y][2]);
                htwo.Add(YuanShuJu[y][0], YuanShuJu[y][3]);
                hxinzeng.Add(YuanShuJu[y][0], YuanShuJu[y][4]);
                hxiugai.Add(YuanShuJu[y][0], YuanShuJu[y][5]);
                hzhongliang.Add(YuanShuJu[y][0], YuanShuJu[y][6]);
                hchecha.Add(YuanShuJu[y][0], YuanShuJu[y][7]);
                hkzkuan.Add(YuanShuJu[y][0], YuanShuJu[y][8]);
                hzzbhao.Add(YuanShuJu[y][0], YuanShuJu[y][9]);
            }

            int z;
            if (dgv2.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31272)].HeaderText == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31304))
            {
                for (z = 0; z < dgv2.Rows.Count - 1; z++)
                {
                    dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31312), z].Tag = dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31344), z].Value;
                }
            }
            dgv2.Columns[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31376)].HeaderText = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31408);

            // In this mode every row is computed from hchailiao alone, and the method returns
            // early. Rows that fail the length check keep whatever result they already held,
            // because nothing clears them here.
            if (TableSetup.Azhjj)
            {
                for (z = 0; z < dgv2.Rows.Count - 1; z++)
                {
                    pinhao = Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31416), z].Value);
                    biaoqian = Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31444), z].Value);
                    if (pinhao.Length >= 2 && biaoqian.Length != 0)
                    {
                        // A code cell of "A12" gives the key "12". The stored expression, a fixed
                        // text, the row's text and another fixed text are joined and passed to
                        // Eval with 2.
                        dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31468), z].Value = Eval(string.Concat(hchailiao[pinhao.Substring(1)], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31500), biaoqian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31506)), 2);
                    }
                }
                return;
            }

            for (z = 0; z < dgv2.Rows.Count - 1; z++)
            {
                // The result cell is cleared before the checks, so a row skipped by continue ends
                // up blank instead of keeping an earlier result.
                jieguo = "";
                pinhao = Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31520), z].Value);
                gongshi = Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31548), z].Value);
                biaoqian = Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31572), z].Value);
                dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31596), z].Value = "";
                if (pinhao.Length < 2 || gongshi.Length == 0)
                {
                    continue;
                }
                jianma = pinhao.Substring(1);
                // This cell must hold a List_diagram object. Its shuoming value chooses the
                // branch, and for any value not matched below, its arrow list is used instead.
                dc = (Ediagram.List_diagram)dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31628), z].Value;
                // For these three shuoming values the table entry must contain a '/'. For example,
                // "a/b" splits into "a" and "b". With fewer than two parts, a message is shown and
                // the method returns. Rows after this one then keep their old results, while
                // earlier rows are already written.
                if (dc.shuoming == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31658))
                {
                    fenduan = Convert.ToString(hone[jianma]).Split('/');
                    if (fenduan.Length < 2)
                    {
                        MessageBox.Show(jianma + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31664), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31698),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                    // With Gjagjj set, the part after the slash is joined with the row's formula
                    // text and passed to Eval with -1. Otherwise the part before the slash is
                    // joined with the row's other text and passed to Eval with 2.
                    if (TableSetup.Gjagjj)
                    {
                        jieguo = Eval(fenduan[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31706) + gongshi, -1);
                    }
                    else
                    {
                        jieguo = Eval(fenduan[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31712) + biaoqian + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31718), 2);
                    }
                }
                else if (dc.shuoming == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31732))
                {
                    fenduan = Convert.ToString(htwo[jianma]).Split('/');
                    if (fenduan.Length < 2)
                    {
                        MessageBox.Show(jianma + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31738), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31772),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                    if (TableSetup.Gjagjj)
                    {
                        jieguo = Eval(fenduan[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31780) + gongshi, -1);
                    }
                    else
                    {
                        jieguo = Eval(fenduan[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31786) + biaoqian + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31792), 2);
                    }
                }
                else if (dc.shuoming == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31806))
                {
                    fenduan = Convert.ToString(hzzbhao[jianma]).Split('/');
                    if (fenduan.Length < 2)
                    {
                        MessageBox.Show(jianma + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31812), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31846),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                    if (TableSetup.Gjagjj)
                    {
                        jieguo = Eval(fenduan[1] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31854) + gongshi, -1);
                    }
                    else
                    {
                        jieguo = Eval(fenduan[0] + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31860) + biaoqian + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31866), 2);
                    }
                }
                else
                {
                    // For all other diagrams, jishu counts the arrow labels that contain a fixed
                    // text. leixing holds what GetJtouFenlei returns for the same diagram.
                    jtou = Ediagram.List_diagram.GetAllJtou(dc);
                    leixing = GetJtouFenlei(dc);
                    jishu = 0;
                    for (int y = 0; y < jtou.Count; y++)
                    {
                        if (jtou[y].Contains(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31880)))
                        {
                            jishu++;
                        }
                    }
                    // When any label matched, the count is appended to the expression. For
                    // example, 3 matches end it with "3". hxinzeng is used for one type or none,
                    // and hxiugai for more than one.
                    if (jishu > 0)
                    {
                        if (leixing.Length <= 1)
                        {
                            jieguo = Eval(string.Concat(hxinzeng[jianma], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31934), gongshi, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31940), jishu), -1);
                        }
                        else
                        {
                            jieguo = Eval(string.Concat(hxiugai[jianma], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31922), gongshi, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31928), jishu), -1);
                        }
                    }
                    else if (leixing.Length <= 1)
                    {
                        // changdu comes from MaxLength of one cell's text. fanwei comes from
                        // eryuancai on the Has_yccd entry under the same key, and it must hold at
                        // least two numbers.
                        changdu = MaxLength(Convert.ToString(dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31966), z].Value));
                        fanwei = eryuancai(Convert.ToString(TableSetup.Has_yccd[pinhao.Substring(1)]));
                        // yuanli is true only when changdu lies at least 81 away from both fanwei
                        // values. With fanwei {6000, 9000}, changdu 7000 gives true and uses
                        // hzhongliang. changdu 6050 gives false and uses hkzkuan. changdu 5919 is
                        // exactly 81 away and counts as far.
                        bool yuanli = (changdu <= fanwei[0] - 81 || changdu >= fanwei[0] + 81)
                            && (changdu <= fanwei[1] - 81 || changdu >= fanwei[1] + 81);
                        if (yuanli)
                        {
                            jieguo = Eval(string.Concat(hzhongliang[jianma], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32018), biaoqian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32024)), 2);
                        }
                        else
                        {
                            jieguo = Eval(string.Concat(hkzkuan[jianma], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31998), biaoqian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32004)), 2);
                        }
                    }
                    else
                    {
                        // Reached when no label matched and there is more than one type. The
                        // hchecha expression is joined with the row's text and passed to Eval with
                        // 2.
                        jieguo = Eval(string.Concat(hchecha[jianma], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31946), biaoqian, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(31952)), 2);
                    }
                }
                // Written for every row that got past the checks, including an empty jieguo if no
                // branch assigned one.
                dgv2[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(32038), z].Value = jieguo;
            }
        }
    }
}
