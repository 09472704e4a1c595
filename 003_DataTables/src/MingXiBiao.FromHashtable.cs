/*
 * Fills rows of a DataGridView from a list of Hashtables, one row per list item after index 0. It
 * either overwrites rows below curRow or appends new rows when curRow is -1. Each Hashtable is
 * read by fixed keys. An image item becomes a picture row, and a text item may fill one cell and
 * stop. Otherwise the fields are normalized and turned into a result array by ReturnSetting,
 * chaxunJiantu, zuheJisuan or BuildWidthValues. The first two result values go into two columns,
 * sheetData writes the remaining fields, and the grid finally scrolls to the first filled row.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Publics;
using System.Drawing;
using System.Text.RegularExpressions;

namespace DataTables
{
    public partial class MingXiBiao :E_dgv
    {
        /// <summary>
        /// Item 0 of arrL is never read. With curRow set, item i lands on row curRow + i, so those
        /// rows must already exist in the grid.
        /// </summary>
        public void HashtableToDetailTable(DataGridView dgv, IList arrL, int curRow)
        {
            Hashtable hasht;
            int row;
            // Stays 0 when arrL has fewer than two items, so the closing scroll then targets row
            // 0.
            int firstRow = 0;

            // Clears the shared static E_dgv.bool_up flag before any row is filled.
            E_dgv.bool_up = false;

            #region 对hashtable进行解析
            for (int i = 1; i < arrL.Count; i++)
            {
                if (curRow != -1)
                {
                    row = curRow + i;
                }
                else
                {
                    dgv.Rows.Add();
                    // After Add, RowCount - 2 addresses the row just added, which sits above the
                    // grid's trailing new-row entry.
                    row = dgv.RowCount - 2;
                }
                if (i == 1)
                    firstRow = row;

                // Every item after index 0 must be a Hashtable, or this cast throws
                // InvalidCastException.
                hasht = (Hashtable)arrL[i];

                string name = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21694)];
                string unit = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21702)];
                // A missing quantity key gives null, and Convert.ToSingle(null) returns 0.
                float qty = Convert.ToSingle(hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21710)]);
                string spec = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21718)];
                string rawText = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21730)];
                string title = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21746)];
                string code = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21756)];
                string note = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21764)];
                string extra = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21772)];
                Bitmap img = (Bitmap)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21780)];
                string cellText = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21788)];
                float[] widths = (float[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21796)];
                float[] weights = (float[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21804)];
                string[] partsA = (string[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21820)];
                string[] partsB = (string[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21828)];
                string[] partsC = (string[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21836)];
                string partC = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21844)];
                string[] partsD = (string[])hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21854)];
                string extraText = (string)hasht[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21862)];

                // An image item only gets a picture inserted; every other field of that item is
                // ignored.
                if (img != null)
                {
                    insertPic(dgv, row, img);
                    continue;
                }

                // A text item fills one cell and ends the row unless it also carries a unit or a
                // spec.
                if (cellText != null)
                {
                    dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21870), row].Value = cellText;
                    if (unit == null && spec == null)
                        continue;
                }

                // Without a name, the name, unit and quantity are taken from named regex groups in
                // rawText. If rawText is absent, a message is shown but processing of the row
                // continues. If the text does not match, the fields keep the values read above.
                if (name == null)
                {
                    if (rawText == null)
                    {
                        MessageBox.Show(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22018));
                    }
                    else
                    {
                        string pattern = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(21894);
                        if (Regex.IsMatch(rawText, pattern))
                        {
                            Match match = Regex.Match(rawText, pattern);
                            name = match.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22000)].Value;
                            unit = match.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22006)].Value;
                            qty = TextToNum(match.Groups[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22012)].Value);
                        }
                    }
                }

                // A missing spec is built from unit and quantity, e.g. unit "m" and qty 2.5 give
                // "m2.5".
                if (spec == null)
                    spec = unit + qty;

                // A single partC is wrapped into an array only when no partsC array was given.
                if (partsC == null && partC != null)
                    partsC = new string[] { partC };

                string prefix = "";
                string suffix = "";
                // After these checks partsA and partsB each have at least one element, which the
                // partsA[0] and partsB[0] reads below rely on. A single element matching the
                // pattern is moved into prefix or suffix and blanked.
                if (partsA == null)
                {
                    partsA = new string[] { "" };
                }
                else if (partsA.Length == 1 && Regex.IsMatch(partsA[0], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22038)))
                {
                    prefix = partsA[0];
                    partsA[0] = "";
                }

                if (partsB == null)
                {
                    partsB = new string[] { "" };
                }
                else if (partsB.Length == 1 && Regex.IsMatch(partsB[0], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22052)))
                {
                    suffix = partsB[0];
                    partsB[0] = "";
                }

                // Prefix and suffix wrap partsD. For example, partsD ["x","y"] with prefix "p" and
                // suffix "s" becomes ["p","x","y","s"]. A null or single-blank partsD becomes just
                // [prefix, suffix].
                if (prefix != "" || suffix != "")
                {
                    if (partsD == null || (partsD.Length == 1 && partsD[0] == ""))
                    {
                        partsD = new string[] { prefix, suffix };
                    }
                    else
                    {
                        List<string> list = new List<string>(partsD);
                        list.Insert(0, prefix);
                        list.Add(suffix);
                        partsD = list.ToArray();
                    }
                }

                object[] result = null;
                if (widths != null)
                {
                    if (extra == null)
                        extra = "";
                    // When widths are present, this path replaces all lookup and calculation
                    // below, and a missing extra is passed as "".
                    result = (object[])BuildWidthValues(widths, partsC, partsD, weights, extraText, extra);
                }
                else
                {
                    bool useResult = false;
                    int countA = TextToInt(partsA[0]);
                    int countB = TextToInt(partsB[0]);

                    // The stored-setting lookup is tried when a code is given. It is also tried
                    // when there is a single partsC, both leading counts are under 20, and spec
                    // lacks the marker text.
                    if (code != null || (partsC != null && partsC.Length == 1 && countA < 20 && countB < 20
                        && !TextContains(spec, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22066))))
                    {
                        // The lookup key is the code itself, or else the two counts formatted and
                        // concatenated.
                        string key = code != null ? code : string.Concat(countA.ToString(V7MlUxVQJF), countB.ToString(ri));
                        string detail = "";

                        // The detail string joins partsA items after the first, then partsC, then
                        // partsB items after the first, then partsD, each with its separator.
                        if (partsA[0] != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22072))
                        {
                            for (int j = 1; j < partsA.Length; j++)
                                detail = string.Concat(detail, partsA[j], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22078));
                        }
                        detail = string.Concat(detail, string.Join(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22084), partsC));

                        if (partsB[0] != nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22090))
                        {
                            for (int j = 1; j < partsB.Length; j++)
                                detail = string.Concat(detail, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22096), partsB[j]);
                        }

                        if (partsD != null)
                            detail = string.Concat(detail, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22102),
                                string.Join(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22108), partsD));

                        result = ReturnSetting(key, detail);
                        // An empty third result element means the lookup found nothing, so the
                        // fallback below runs.
                        if ((string)result[2] != "")
                            useResult = true;
                    }

                    if (!useResult)
                    {
                        // chaxunJiantu is used only with the global ygdbwg setting on, spec
                        // containing the marker, fewer than three items in partsA and in partsB,
                        // and exactly one partsC. Every other case goes to zuheJisuan.
                        if (Publics.GlobalSetup.ygdbwg
                            && TextContains(spec, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22114))
                            && partsA.Length < 3 && partsB.Length < 3 && partsC != null && partsC.Length == 1)
                            result = chaxunJiantu(partsA, partsB, partsC[0]);
                        else
                            result = (object[])zuheJisuan(partsA, partsB, partsC, partsD, TableSetup.Hbxtfd, false);
                    }
                }

                // Only the first two result elements are written to the grid. The remaining fields
                // go through sheetData, with a missing title passed as "".
                dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22120), row].Value = result[0];
                dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22138), row].Value = result[1];
                sheetData(dgv, row, title != null ? title : "", spec, name, note);
            }
            #endregion

            // If the first filled row has the first checked column empty but the other column
            // filled, the scroll target moves one row down.
            if (Convert.ToString(dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22168), firstRow].Value) == ""
                && Convert.ToString(dgv[nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(22204), firstRow].Value) != "")
                firstRow++;
            ScrollToRow(dgv, firstRow);
        }
    }
}
