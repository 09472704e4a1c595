/*
 * Rebuilds the rows of a grid as a sorted, merged table. It then matches those rows against rows
 * of a second grid by a code and a value range, splits amounts between the two, and writes the
 * result back into the first grid. DWXZ_GY does all of this in one pass: it copies and scales the
 * first grid into a DataTable, sorts and merges it, checks the second grid's layout before
 * matching, fills empty cells, then clears and refills the first grid by column index. Two small
 * helpers scale one cell of each filled grid row by 10, up or down.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using Publics;


namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        private void DWXZ_GY(DataGridView dgv, DataGridView f, string YCCD)
        {
            int i;
            DataTable dtDaYin;
            DataRow dr;
            int c;
            DataTable dtYDDYRW;
            string sCLLXDM;
            int iCDZD_LX;
            int CDZD_LJ;
            int CDZH_LJ;
            int ZDDM_LJ;
            int YGZH_LJ;
            int G;

            // The seven columns are filled by position below, so their order must match the
            // columns of dgv.
            dtDaYin = new DataTable();
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35646), typeof(string));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35654), typeof(decimal));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35662), typeof(string));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35670), typeof(string));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35678), typeof(string));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35688), typeof(string));
            dtDaYin.Columns.Add(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35696), typeof(char));

            // The factor for column 1 is 1 unless Lb_cddw equals one of two values, which select
            // 10 or 1000.
            iCDZD_LX = 1;
            if (TableSetup.Lb_cddw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35706))
            {
                iCDZD_LX = 10;
            }
            else if (TableSetup.Lb_cddw == nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35714))
            {
                iCDZD_LX = 1000;
            }

            // The grid's last row is skipped, as in every grid loop in this file.
            for (i = 0; i < dgv.RowCount - 1; i++)
            {
                dr = dtDaYin.NewRow();
                for (c = 0; c < dgv.Columns.Count; c++)
                {
                    if (c == 1)
                    {
                        // Column 1 is parsed, multiplied by the factor and passed to ceiling with
                        // 10. Every other cell is copied as is. A grid with more than seven
                        // columns makes dr[c] throw.
                        dr[c] = ceiling(TextToNum(dgv.Rows[i].Cells[c].Value.ToString()) * iCDZD_LX, 10);
                    }
                    else
                    {
                        dr[c] = dgv.Rows[i].Cells[c].Value;
                    }
                }
                // The char column gets the first character of column 0. An empty column 0 makes
                // Remove(1) throw.
                dr[6] = dr[0].ToString().Remove(1);
                dtDaYin.Rows.Add(dr);
            }

            // The sorted copy is what later steps edit and write back, while dtDaYin itself stays
            // unsorted.
            dtDaYin.DefaultView.Sort = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35720);
            dtYDDYRW = dtDaYin.DefaultView.ToTable();

            // The loop walks backwards so RemoveAt never shifts rows not yet visited. It stops at
            // 1 because each row is compared with the one before it. Only adjacent rows are
            // merged, so duplicates are caught only where the sort put them together.
            for (i = dtYDDYRW.Rows.Count - 1; i > 0; i--)
            {
                if (TextToInt(dtYDDYRW.Rows[i][2].ToString()) == 0)
                {
                    dtYDDYRW.Rows.RemoveAt(i);
                }
                else if (dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35768)] + "" + dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35776)]
                         == dtYDDYRW.Rows[i - 1][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35784)] + "" + dtYDDYRW.Rows[i - 1][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35792)])
                {
                    // The earlier row takes Eval of both values joined by a separator, and the
                    // later row is dropped. Three equal rows fold into the first one, one step at
                    // a time.
                    dtYDDYRW.Rows[i - 1][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35800)] = Eval(dtYDDYRW.Rows[i - 1][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35808)]
                        + nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35816)
                        + dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35822)], -1);
                    dtYDDYRW.Rows.RemoveAt(i);
                }
            }
            // Row 0 is never checked inside the loop, so its zero test happens here.
            if (dtYDDYRW.Rows.Count > 0 && TextToInt(dtYDDYRW.Rows[0][2].ToString()) == 0)
            {
                dtYDDYRW.Rows.RemoveAt(0);
            }

            // Matching runs only if the second grid has exactly 7 columns, at least one row
            // besides the last, and the expected first header. Otherwise a message is shown, but
            // the steps below still run and dgv is still rewritten.
            if (f.ColumnCount != 7 || f.RowCount <= 1 || f.Columns[0].HeaderText != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35830))
            {
                MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35922), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35956), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            else
            {
                for (i = 0; i < f.RowCount - 1; i++)
                {
                    sCLLXDM = f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35838)].Value.ToString();
                    CDZD_LJ = TextToInt(f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35846)].Value.ToString());
                    CDZH_LJ = TextToInt(f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35854)].Value.ToString());
                    for (c = 0; c < dtYDDYRW.Rows.Count; c++)
                    {
                        ZDDM_LJ = TextToInt(dtYDDYRW.Rows[c][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35862)].ToString());
                        // A row matches on the code and on ZDDM_LJ <= CDZD_LJ < ZDDM_LJ + 200. For
                        // ZDDM_LJ 1000, values 1000 to 1199 match and 1200 does not. The break
                        // means only the first match is used.
                        if (dtYDDYRW.Rows[c][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35870)].ToString() == sCLLXDM
                            && ZDDM_LJ + 200 > CDZD_LJ && CDZD_LJ >= ZDDM_LJ)
                        {
                            YGZH_LJ = TextToInt(dtYDDYRW.Rows[c][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35878)].ToString());
                            // G is the amount both sides share, and each side keeps its remainder.
                            // For CDZH_LJ 500 and YGZH_LJ 300, G is 300, the table row keeps 0 and
                            // the grid row keeps 200.
                            G = Math.Min(CDZH_LJ, YGZH_LJ);
                            dtYDDYRW.Rows[c][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35886)] = G;
                            dtYDDYRW.Rows[c][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35894)] = YGZH_LJ - G;
                            f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35904)].Value = G;
                            f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35912)].Value = CDZH_LJ - G;
                            break;
                        }
                    }
                }
            }

            // Empty cells are filled after matching, so the matching above sees them still empty.
            for (i = 0; i < dtYDDYRW.Rows.Count; i++)
            {
                if (dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35964)].ToString() == "")
                {
                    dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35974)] = dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35984)];
                }
                // Rows whose GlobalSetup.has_yccd entry turns into an empty string get a fixed
                // value in one column.
                if (GlobalSetup.has_yccd[dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(35992)].ToString()].ToString() == "")
                {
                    dtYDDYRW.Rows[i][nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36000)] = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36008);
                }
            }

            // Table column c goes to grid column c. Merged and removed rows therefore vanish from
            // dgv, and grid rows added by the user are replaced.
            dgv.Rows.Clear();
            for (i = 0; i < dtYDDYRW.Rows.Count; i++)
            {
                dgv.Rows.Add();
                for (c = 0; c < dgv.Columns.Count; c++)
                {
                    dgv.Rows[i].Cells[c].Value = dtYDDYRW.Rows[i][c];
                }
            }
        }

        private void setMaterialAndCuttingMingxi(DataGridView f)
        {
            int i;
            bool j;
            for (i = 0; i < f.RowCount - 1; i++)
            {
                j = f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36166)].Value.ToString() != "";
                if (j)
                {
                    // In each row whose checked cell is not empty, the target cell becomes the
                    // parsed number times 10, so 12 becomes 120.
                    f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36174)].Value = TextToInt(f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36182)].Value.ToString()) * 10;
                }
            }
        }

        private void setBuildingMingxi(DataGridView f)
        {
            int i;
            bool j;
            for (i = 0; i < f.RowCount - 1; i++)
            {
                j = f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36190)].Value.ToString() != "";
                if (j)
                {
                    // This is integer division, so the result is truncated: 25 becomes 2, and the
                    // lost digit cannot be restored by the multiply-by-10 helper above.
                    f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36198)].Value = TextToInt(f.Rows[i].Cells[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(36206)].Value.ToString()) / 10;
                }
            }
        }
    }
}
