/*
 * Lays out and prints a single cover page for a table: HeadTextSplit sets the top, bottom and left
 * margins from TableSetup and a centered, ellipsis-trimmed text format, then each print-page event
 * draws the cover through DaYinFengMian and ends the job after that page.
 */
using System.Windows.Forms;
using Publics;
using Ediagram;
using System.Drawing;
using NPOI.HSSF.UserModel;
using NPOI.HPSF;
using NPOI.POIFS.FileSystem;
using NPOI.SS.UserModel;
using System.Runtime.CompilerServices;

namespace DataTables
{
    public class Print_Cover : Print_Base
    {

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void HeadTextSplit()
        {
            // Each margin value from TableSetup is scaled by 3.98 before met.ceiling is applied
            // with 1.
            PTop = met.ceiling(TableSetup.Lb_ymsbj * 3.98, 1);
            PBottom = met.ceiling(TableSetup.Lb_ymxbj * 3.98, 1);
            PLeft = met.ceiling(TableSetup.Lb_ymzbj * 3.98, 1);
            // Text drawn with StrFormat is centered in both directions, and overlong text is cut
            // at a character with an ellipsis.
            StrFormat.Alignment = StringAlignment.Center;
            StrFormat.LineAlignment = StringAlignment.Center;
            StrFormat.Trimming = StringTrimming.EllipsisCharacter;
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void ComputeTotalPage()
        {
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void YeMaFanWei()
        {
        }

        //打印预览：执行.ShowDialog();或打印：PrintDocument.Print();方法时发生。
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void dgvPrinter_PrintPage(object sende, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // If dgv3 is null or has at most one row, the page stays blank.
            if (dgv3 != null && dgv3.RowCount > 1)
            {
                DaYinFengMian(e);
            }

            // This is set false on every call, so printing or preview stops after one page.
            e.HasMorePages = false;
        }

    }
}
