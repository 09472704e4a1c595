using System.CodeDom;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DataTables
{
    public partial class MingXiBiao : E_dgv
    {
        /// <summary>
        /// Consolidates the rows of table in several passes and shows the result in grid. Every
        /// pass after the sort edits only the sorted table, so only that table reaches the grid.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void Gene6(System.Data.DataTable table, DataGridView grid, string option = "")
        {
            string valueColumn;
            string sumText;
            string joined;
            string code;
            string text;
            string firstTag, secondTag, thirdTag, fourthTag;
            int i;
            int amount;
            int factor;
            int last;
            int k;
            System.Data.DataTable sorted;
            bool markedPair, flaggedPair;
            bool hasItem;
            bool differs;
            string[] parts, prevParts;
            System.Collections.Generic.List<string> items, prevItems;

            // An empty table stops here with a message, so the row-0 reads below always have a
            // row.
            if (Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(table)) == 0)
            {
                t36tG0TKTE485rDjy8b(nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25212), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25232), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }

            // The first column is the default. When option is not empty, the second column is used
            // instead.
            valueColumn = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25244);
            if (sDW0cE9OSfvQS9qX1ZO(option, ""))
                valueColumn = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25258);

            // The running sum and joined text start from row 0. Each row whose key differs from
            // the next row's gets the totals for its run, and the totals then restart from that
            // next row.
            sumText = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25294)));
            joined = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), 0), valueColumn));
            // Only neighbouring rows are compared, so equal keys that are not adjacent stay in
            // separate runs. Example: keys A, A, B with amounts 2, 3, 5 give 5 on the second A row
            // and 5 on the B row.
            for (i = 0; i < Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(table)); i++)
            {
                // The last row has no next row, so the current totals always land on it.
                if (i == Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(table)) - 1)
                {
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25318), sumText);
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25348), joined);
                }
                else if (WO3Od99bgVVDtwElGVs(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25384))), DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25416)))))
                {
                    sumText = (string)DcpNcA9zhIR3TxqHDMw(IsNumeric(sumText) + IsNumeric((string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25448)))));
                    joined = (string)cGKvk19L7OfKYe305w3(joined, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25472), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i + 1), valueColumn));
                }
                else
                {
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25478), sumText);
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25508), joined);
                    sumText = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i + 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25544)));
                    joined = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i + 1), valueColumn));
                }
            }

            // This loop walks backwards so that removing a row does not shift rows it has not
            // visited yet.
            for (i = Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(table)) - 1; i >= 0; i--)
            {
                // Rows whose checked column is empty are removed before any recoding.
                if (WO3Od99bgVVDtwElGVs(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25568))), ""))
                {
                    EEuEoisUC3cSwilZXZZ(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i));
                    continue;
                }
                code = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25598)));
                // The code's first character becomes one column, and the rest becomes a number
                // offset by 200. Example: "K12" gives "K" and 212.
                H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25626), BkyFPVTkaoTVkkZ0M4G(code, 0, 1));
                H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25650), 200 + IsNumeric((string)yYAY6rTVwO5vrjpagpe(code, 1)));
                amount = IsNumeric((string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25674))));
                // Positive amounts map into the 100000 range. Other amounts map into the 200000
                // range by text length. Example: 35 gives 100035, and 0 with a 4-character text
                // gives 200004. The two ranges stay apart only while amounts are below 100000.
                if (amount <= 0)
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25738), 200000 + UevKaJT77QLoFt5dYQA(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25770)).ToString()));
                else
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(table), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25706), 100000 + amount);
            }

            LQvBaMso506CYp3sFcj(Q1s9I8sSNBDDfGqxhQG(table), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25802));
            sorted = (System.Data.DataTable)xlbgjislvyCspaPXxlg(Q1s9I8sSNBDDfGqxhQG(table));
            // The scaling factor is the product of two settings and is applied to matching rows
            // below.
            factor = TableSetup.Lb_jtcdqz * TableSetup.Lb_cddwxs;
            // Row 0 has no previous row, so it is compared with row 1 instead. A single-row table
            // is never scaled.
            if (Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(sorted)) > 1
                && WO3Od99bgVVDtwElGVs(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25940)).ToString(), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(25972)).ToString()))
            {
                H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26004), oJVP6fsGxJJ9e8wvDfw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), 0), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26034)), factor));
            }

            // A row from 1 onward is scaled only if it matches the previous row in both columns,
            // its text is longer than 4 characters, and the number read from its first character
            // is below 7.
            for (i = 1; i < Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(sorted)); i++)
            {
                text = (string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26064)));
                if (WO3Od99bgVVDtwElGVs(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26082)).ToString(), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26114)).ToString())
                    && WO3Od99bgVVDtwElGVs(text, PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26146)).ToString())
                    && UevKaJT77QLoFt5dYQA(text) > 4
                    && TextToInt((string)BkyFPVTkaoTVkkZ0M4G(text, 0, 1)) < 7)
                {
                    H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26164), oJVP6fsGxJJ9e8wvDfw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26194)), factor));
                }
            }

            firstTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26224);
            secondTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26298);
            thirdTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26348);
            fourthTag = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26374);

            // This loop walks backwards because each merge folds row i into row i - 1 and removes
            // row i. The surviving row is then compared with the row before it, so a chain of
            // matching rows collapses into one.
            for (i = Gj9JtDTrT89R0iiFjep(igfbZsTCgaiRfPDiRLy(sorted)) - 1; i > 0; i--)
            {
                // Only rows whose checked text is 4 or 5 characters long can merge.
                if (UevKaJT77QLoFt5dYQA(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26400)).ToString()) >= 6
                    || UevKaJT77QLoFt5dYQA(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26432)).ToString()) <= 3)
                    continue;
                // The values built from the two columns must be equal on both rows.
                if (!R8QZlOT0drDTydqivM9(
                        cv6Mn79VniDWgFNhojv(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26450)), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26478))),
                        cv6Mn79VniDWgFNhojv(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26510)), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26538)))))
                    continue;

                // A marked pair needs both rows to carry the third tag, or both to carry the
                // fourth. A flagged pair is tested only when the pair is not marked.
                markedPair = false;
                flaggedPair = false;
                if ((rHMcyJTDNhFjDOiWu2a(thirdTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26570))))
                        && rHMcyJTDNhFjDOiWu2a(thirdTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26588)))))
                    || (rHMcyJTDNhFjDOiWu2a(fourthTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26606))))
                        && rHMcyJTDNhFjDOiWu2a(fourthTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26624))))))
                {
                    markedPair = true;
                }
                else if (rHMcyJTDNhFjDOiWu2a(secondTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26642))))
                    && rHMcyJTDNhFjDOiWu2a(secondTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26660)))))
                {
                    flaggedPair = true;
                }

                // Rows that differ in this column can still merge if both carry the first tag or
                // the pair is marked or flagged.
                if (!WO3Od99bgVVDtwElGVs(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26678))), DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26696))))
                    && !(rHMcyJTDNhFjDOiWu2a(firstTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26714))))
                        && rHMcyJTDNhFjDOiWu2a(firstTag, DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26732)))))
                    && !flaggedPair
                    && !markedPair)
                    continue;

                parts = (string[])LAQkbBTa0Bhp86CWPuR(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26750)));
                prevParts = (string[])LAQkbBTa0Bhp86CWPuR(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26780)));
                // Equal part counts above one are required, unless the column holds the given
                // value or the pair is marked.
                if (!(parts.Length == prevParts.Length && parts.Length > 1)
                    && !WO3Od99bgVVDtwElGVs(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26810))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26828))
                    && !markedPair)
                    continue;

                // The check above can pass with different part counts, so this keeps
                // prevParts[last] in range.
                last = parts.Length - 1;
                if (prevParts.Length - 1 < last)
                    continue;
                // The end parts must match either in the same order or reversed. Example: A-B-C
                // and C-B-A pass.
                if (!((WO3Od99bgVVDtwElGVs(parts[0], prevParts[0]) && WO3Od99bgVVDtwElGVs(parts[last], prevParts[last]))
                    || (WO3Od99bgVVDtwElGVs(parts[0], prevParts[last]) && WO3Od99bgVVDtwElGVs(parts[last], prevParts[0]))))
                    continue;
                if (parts.Length > 3)
                {
                    // Rows with six or more parts never merge.
                    if (parts.Length > 5)
                        continue;
                    if ((sDW0cE9OSfvQS9qX1ZO(parts[1], prevParts[1]) && sDW0cE9OSfvQS9qX1ZO(parts[last - 1], prevParts[last - 1]))
                        || (sDW0cE9OSfvQS9qX1ZO(parts[1], prevParts[last - 1]) && sDW0cE9OSfvQS9qX1ZO(parts[last - 1], prevParts[1])))
                        continue;
                }

                items = Ediagram.List_diagram.GetAllJtou(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26842)));
                prevItems = Ediagram.List_diagram.GetAllJtou(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26872)));
                hasItem = false;
                // The item lists are searched only when the column holds this value. The current
                // row is searched first and the previous row only if needed.
                if (WO3Od99bgVVDtwElGVs(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26902))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26920)))
                {
                    for (k = 0; k < CBqPAZ9SEhQpbVNvXiv(items); k++)
                    {
                        if (hCoUuSJNM6Ko6MIpHPl(items[k], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26934)))
                        {
                            hasItem = true;
                            break;
                        }
                    }
                    if (!hasItem)
                    {
                        for (k = 0; k < CBqPAZ9SEhQpbVNvXiv(prevItems); k++)
                        {
                            if (hCoUuSJNM6Ko6MIpHPl(prevItems[k], nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(26976)))
                            {
                                hasItem = true;
                                break;
                            }
                        }
                    }
                }

                // Unless the pair is marked or flagged, rows under this rule must have item lists
                // of the same length that are equal position by position.
                if (!markedPair && !flaggedPair
                    && (sDW0cE9OSfvQS9qX1ZO(DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27018))), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27036)) || hasItem))
                {
                    if (CBqPAZ9SEhQpbVNvXiv(items) != CBqPAZ9SEhQpbVNvXiv(prevItems))
                        continue;
                    differs = false;
                    for (k = 0; k < CBqPAZ9SEhQpbVNvXiv(items); k++)
                    {
                        if (sDW0cE9OSfvQS9qX1ZO(items[k], prevItems[k]))
                        {
                            differs = true;
                            break;
                        }
                    }
                    if (differs)
                        continue;
                }

                // The amounts are added into the earlier row, the texts are joined, and row i is
                // then removed.
                H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27050),
                    TextToInt((string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27080))))
                    + TextToInt((string)DcpNcA9zhIR3TxqHDMw(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27110)))));
                H25NPCstwiHsq8Gj6mg(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27140),
                    cGKvk19L7OfKYe305w3(PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i - 1), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27176)), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27212), PE0RUcTTlTiD74CLObV(JU1l3vT8DmxKnEkNWJE(igfbZsTCgaiRfPDiRLy(sorted), i), nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(27218))));
                gb3Z0Ls5IcTB9ir7IFQ(igfbZsTCgaiRfPDiRLy(sorted), i);
            }

            Dr1lHexIWP(sorted, grid);
            // This extra grid step runs only when option is not empty, the same test that chose
            // the value column.
            if (sDW0cE9OSfvQS9qX1ZO(option, ""))
                CHAlrDmD3M(grid);
        }
    }
}
