using System.IO;
using System.Text;
using System.Windows.Forms;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Job: PDF export of the detail table (Export_PDF). The font paths are hidden (ids 76952,
    // 77056, 77114), so the export says so and writes with the PDF library's standard font; the
    // cells' Latin text is kept.
    public class PdfExportTests
    {
        [Fact]
        public void DetailTableIsWrittenWithTheStandardFontAfterTheFontMessage()
        {
            string file = Path.Combine(Path.GetTempPath(), "dt_pdf_" + Path.GetRandomFileName() + ".pdf");
            var detail = ProjectTableTests.NewDetail();
            detail.Rows.Add("1", null, "", "", "C12");
            E_dgv.bool_up = false;        // a height set by code, not by the user's drag (no tool tip)
            detail.Rows[0].Height = 40;
            var messages = Dialogs.Answer(() =>
            {
                // the export ends by opening the file in a viewer, which this machine lacks
                var ex = Record.Exception(() => new Export_PDF().Pdf_Page(detail, ProjectTableTests.NewDetail(), "项目;一层", "L-1;梁", new string[6], new ToolStripProgressBar()));
                Assert.IsType<System.ComponentModel.Win32Exception>(ex);
            }, file);
            Assert.Contains("安装字体:76940,如果没有安装会出现文字乱码!", messages);
            var pdf = new iTextSharp.text.pdf.PdfReader(file);
            Assert.Equal(1, pdf.NumberOfPages);
            string content = Encoding.ASCII.GetString(pdf.GetPageContent(1));
            Assert.Contains("(81214)Tj", content);       // the first column's heading: a hidden name
            Assert.Contains("(C12)Tj", content);
        }
    }
}
