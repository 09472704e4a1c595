/*
 * Builds one text string for CAD from a run of DataGridView rows, starting at a given row. Each
 * usable row adds one segment: a two-letter kind code, the text of TF2 before its first '*', TF3,
 * and layer attributes looked up by the trimmed TF001 value. A bracketed suffix of distance and
 * arrow names can follow a segment. Segments are joined with no separator between rows.
 */
using Publics;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Returns the built string. It is empty when no row adds a segment.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public string TableToCAD(DataGridView dgv, int curRow)
        {
            string comamdText = "";
            // The grid's final row is never read because the loop stops at Count - 1.
            for (int i = curRow; i < dgv.Rows.Count - 1; i++)
            {
                // The start row is always read even if its JieDianGuiGe is empty. A later row with
                // an empty JieDianGuiGe ends the run.
                if (i > curRow && Convert.ToString(dgv.Rows[i].Cells["JieDianGuiGe"].Value) == "")
                {
                    break;
                }

                // A row with no Duan_Zhu or TF201 is skipped, but the scan goes on to the next
                // row.
                if (Convert.ToString(dgv.Rows[i].Cells["Duan_Zhu"].Value) == "" || Convert.ToString(dgv.Rows[i].Cells["TF201"].Value) == "")
                {
                    continue;
                }

                string col1 = Convert.ToString(dgv.Rows[i].Cells["TF"].Value);
                string col4 = Convert.ToString(dgv.Rows[i].Cells["TF3"].Value);
                string col5 = Convert.ToString(dgv.Rows[i].Cells["TF001"].Value);
                // col7 holds the layer name, colour and line type, in that order, all from the
                // same trimmed TF001 key.
                string[] col7 = new string[] { DataTable_Factory.GetCurrentLayerInfo(col5.Trim()).laye,
                    DataTable_Factory.GetCurrentLayerInfo(col5.Trim()).colo.ToString(), DataTable_Factory.GetCurrentLayerInfo(col5.Trim()).line };
                List<string> cs1 = Ediagram.List_diagram.GetAllJtou(dgv.Rows[i].Cells["JiTouZuo"].Value);
                string col6 = string.Join("/", cs1);
                // For example, a TF2 of "100*50" gives "100".
                string col8 = Convert.ToString(dgv.Rows[i].Cells["TF2"].Value).Split('*')[0];
                string col9 = Convert.ToString(dgv.Rows[i].Cells["JuLi"].Value);
                string col3 = "";
                // For example, JuLi "12" with arrows A and B gives "(12/A/B)". Arrows A alone with
                // an empty JuLi gives "(/A)".
                if (col6 != "" || col9 != "")
                {
                    if (col6 != "")
                    {
                        col6 = "/" + col6;
                    }
                    col3 = "(" + col9 + col6 + ")";
                }

                // Keeps the length before this row so the check at the end of the loop can measure
                // what this row added.
                int info_index = comamdText.Length;
                string[] multiData;

                // The TF4 and TF5 flags are checked before the TF kind, and only the first
                // matching branch runs. A row that matches none adds nothing.
                if (Convert.ToString(dgv.Rows[i].Cells["TF4"].Value) == "1")
                {
                    multiData = new string[] { comamdText, "XT", col8, col4, "*", col7[0] };
                    comamdText = string.Concat(multiData);
                }
                else if (Convert.ToString(dgv.Rows[i].Cells["TF5"].Value) == "1")
                {
                    multiData = new string[] { comamdText, "SN", col8, col4, "*", col7[0], "*", col7[1] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "S" || col1 == "STATION" || col1 == "station")
                {
                    multiData = new string[] { comamdText, "ST", col8, col4, "*ST*", col7[0] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "EB" || col1 == "NB" || col1 == "EB_NB" || col1 == "eb" || col1 == "nb" || col1 == "eb_nb")
                {
                    multiData = new string[] { comamdText, "EB", col8, col4, "*EB*", col7[0], "*", col7[1] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "SOUR" || col1 == "sour")
                {
                    multiData = new string[] { comamdText, "SO", col8, col4, "*SO*", col7[0], "*", col7[1] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "XT" || col1 == "xt" || col1 == "XX" || col1 == "xx")
                {
                    multiData = new string[] { comamdText, "XX", col8, col4, "*XX*", col7[0], "*", col7[1] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "LINE" || col1 == "line")
                {
                    multiData = new string[] { comamdText, "LI", col8, col4, "*LI*", col7[0], "*", col7[1] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "LAN" || col1 == "lan")
                {
                    multiData = new string[] { comamdText, "LA", col8, col4, "*LA*", col7[0], "*", col7[1], "*", col7[2] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "SN" || col1 == "sn")
                {
                    multiData = new string[] { comamdText, "SN", col8, col4, "*SN*", col7[0], "*", col7[1], "*", col7[2] };
                    comamdText = string.Concat(multiData);
                }
                else if (col1 == "ST" || col1 == "st" || col1 == "LABLE" || col1 == "lable")
                {
                    multiData = new string[] { comamdText, "LB", col8, col4, "*LB*", col7[0], "*", col7[1], "*", col7[2] };
                    comamdText = string.Concat(multiData);
                }

                // The suffix is added only when the segment is longer than five characters. Even
                // then, col3 must exceed four characters, so "(12)" is dropped while "(123)" is
                // kept.
                if (comamdText.Length > info_index + 5)
                {
                    comamdText = comamdText + (col3.Length > 4 ? col3 : "");
                }
            }

            return comamdText;
        }
    }
}
