/*
 * Imports records from a fixed file into the template grid and writes summary totals for groups of
 * rows. OnImportClick checks that the form is ready, then reads length-prefixed records, flips
 * every byte, decodes each record as UTF-16 text and splits it on ':' into the fields of a
 * six-column DataTable. That table goes to FillTemplate, then OpenFile runs and the file is
 * deleted. CalculateColumnTotal sums two numeric columns over the rows below a header row.
 * BuildTemplateTable builds a one-row table and a sorted copy of it.
 */
using System;
using System.Data;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using CryptoUtilities;
using DataTables;
using Publics;

namespace E筋模板
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Scans rows i+1 up to end (exclusive). A row whose first tested cell is empty is skipped,
        /// unless a second tested cell is also empty, which ends the scan. For each counted row,
        /// when one cell is non-empty the value of another column is added (TextToNum with 3).
        /// Example: three filled rows holding 1.5, 2 and 0.25 give max 3 and tongsl 3.75 on row i,
        /// and the method returns i+3. If no row is counted, it returns i.
        /// </summary>
        private int CalculateColumnTotal(int i, int end)
        {
            int max = 0;
            int last = i;
            float tongsl = 0f;
            float bxlong = 0f;
            for (int j = i + 1; j < end; j++)
            {
                if (string.Concat(template[CryptoHelper.DecodeString(3346), j].Value) == "")
                {
                    if (string.Concat(template[CryptoHelper.DecodeString(3390), j].Value) == "")
                    {
                        break;
                    }
                    continue;
                }
                if (string.Concat(template[CryptoHelper.DecodeString(3354), j].Value) != "")
                {
                    tongsl += template.TextToNum(string.Concat(template[CryptoHelper.DecodeString(3364), j].Value), 3);
                }
                if (string.Concat(template[CryptoHelper.DecodeString(3374), j].Value) != "")
                {
                    bxlong += template.TextToNum(string.Concat(template[CryptoHelper.DecodeString(3382), j].Value), 3);
                }
                max++;
                last = j;
            }
            // Only a group of two or more rows gets a count and rounded totals on row i; with zero
            // or one row, row i is left as it was.
            if (max > 1)
            {
                template[CryptoHelper.DecodeString(3414), i].Value = CryptoHelper.DecodeString(3430) + max + CryptoHelper.DecodeString(3440);
                template[CryptoHelper.DecodeString(3452), i].Value = Math.Round(tongsl, 3);
                template[CryptoHelper.DecodeString(3462), i].Value = Math.Round(bxlong, 3);
            }
            return last;
        }

        void OnImportClick(object sender, EventArgs e)
        {
            // Import runs only when codeLabel contains a marker text and a template with at least
            // five columns is loaded.
            if (!codeLabel.Text.Contains(CryptoHelper.DecodeString(3470)) || template == null || template.ColumnCount < 5)
            {
                MessageBox.Show(CryptoHelper.DecodeString(3476), CryptoHelper.DecodeString(3506), MessageBoxButtons.OK,
                                MessageBoxIcon.Information);
                return;
            }

            string fileName = CryptoHelper.DecodeString(3518);
            if (!File.Exists(fileName))
            {
                MessageBox.Show(CryptoHelper.DecodeString(3564), CryptoHelper.DecodeString(3588), MessageBoxButtons.OK,
                                MessageBoxIcon.Information);
                return;
            }

            FileStream fs = new FileStream(fileName, FileMode.Open);
            // Six columns; the second and sixth hold ints, the rest strings.
            DataTable dt = new DataTable();
            dt.Columns.Add(CryptoHelper.DecodeString(3596), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3608), typeof(int));
            dt.Columns.Add(CryptoHelper.DecodeString(3616), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3632), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3646), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3662), typeof(int));
            try
            {
                do
                {
                    byte[] b = new byte[2];
                    fs.Read(b, 0, 2);
                    // Each record is a two-byte length read with BitConverter, followed by that
                    // many payload bytes. On a little-endian machine, the prefix bytes 0A 00 mean
                    // 10 bytes, which is 5 UTF-16 characters.
                    int recordLength = BitConverter.ToInt16(b, 0);
                    var outb = new byte[recordLength];
                    fs.Read(outb, 0, recordLength);

                    for (int k = 0; k < outb.Length; k++)
                    {
                        // Each byte becomes 255 minus itself (its bitwise complement), so 0x41
                        // turns into 0xBE; applying this twice restores the bytes.
                        outb[k] = (byte) (255 - outb[k]);
                    }
                    string record = Encoding.Unicode.GetString(outb);
                    // A record needs at least three ':'-separated fields, or indexing ss throws
                    // and the catch shows the message. The count column is always set to 1.
                    String[] ss = record.Split(':');
                    var dr = dt.NewRow();
                    dr[CryptoHelper.DecodeString(3680)] = ss[0];
                    dr[CryptoHelper.DecodeString(3692)] = 1;
                    dr[CryptoHelper.DecodeString(3700)] = ss[1];
                    dr[CryptoHelper.DecodeString(3716)] = ss[2];
                    if (ss[0] != "")
                    {
                        // Match.Value is empty when a pattern finds nothing. The second match is
                        // passed to getRowImages.
                        var m = Regex.Match(ss[0], CryptoHelper.DecodeString(3730));
                        dr[CryptoHelper.DecodeString(3746)] = m.Value;
                        var m1 = Regex.Match(ss[0], CryptoHelper.DecodeString(3762));
                        dr[CryptoHelper.DecodeString(3772)] = template.getRowImages(m1.Value);
                    }
                    dt.Rows.Add(dr);
                } while (fs.Position < fs.Length);

                // The file is deleted only after every record has been read and the template has
                // been filled. After any exception the file stays and only the message is shown.
                FillTemplate(dt);
                OpenFile(null, null);
                fs.Close();
                File.Delete(fileName);
            }
            catch (Exception ee)
            {
                if (fs != null) fs.Close();
                MessageBox.Show(ee.Message);
            }
        }

        void OnNoOpClick(object sender, EventArgs e)
        {
        }

        void OnStatusLabelClick(object sender, EventArgs e)
        {
            // Throws if the sender is not a Label.
            this.fileTree.FormAdds(((Label)sender).Text);
        }

        private void BuildTemplateTable()
        {
            // The row's fields come from regex matches on fixed strings. The view is sorted by a
            // column expression, and ToTable copies the rows in that order.
            DataTable dt = new DataTable();
            dt.Columns.Add(CryptoHelper.DecodeString(3790), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3798), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3806), typeof(string));
            dt.Columns.Add(CryptoHelper.DecodeString(3814), typeof(int));
            DataRow dr = dt.NewRow();
            dr[CryptoHelper.DecodeString(3826)] = CryptoHelper.DecodeString(3834);
            dr[CryptoHelper.DecodeString(3842)] = CryptoHelper.DecodeString(3850);
            Match m = Regex.Match(CryptoHelper.DecodeString(3858), CryptoHelper.DecodeString(3866));
            dr[CryptoHelper.DecodeString(3882)] = m.Value;
            Match m1 = Regex.Match(CryptoHelper.DecodeString(3890), CryptoHelper.DecodeString(3898));
            dr[CryptoHelper.DecodeString(3908)] = m1.Value;
            dt.Rows.Add(dr);
            dt.DefaultView.Sort = CryptoHelper.DecodeString(3920);
            DataTable sorted = dt.DefaultView.ToTable();
        }
    }
}
