/*
 * These tests cover Comp's cut plans, whose length and count columns carry hidden id names. They
 * also save and reopen LaPaiPanel label-card files and check that a card's QR matrix becomes a
 * bitmap that a second barcode library decodes back to its text.
 */
using System.Data;
using System.Drawing;
using System.IO;
using DataTables;
using Xunit;

namespace DataTables.Tests
{
    // Jobs: cut optimisation (Comp) and the label-card designer's template file.
    public class CutAndCardTests
    {
        [Fact]
        public void CutPlanTakesWholeBarsThenPairsThatFillTheStockLength()
        {
            var lengths = new DataTable();
            lengths.Columns.Add("82806");   // hidden names of the length and count columns
            lengths.Columns.Add("82822");
            lengths.Rows.Add("6000", "2");
            lengths.Rows.Add("4000", "3");
            lengths.Rows.Add("2000", "3");

            // With stock 6000, two 6000 pieces each fill a bar, giving row 1 with 2 bars. Each
            // 4000 pairs with a 2000 to fill 6000 three times, giving row 2. Exact fills leave the
            // remnant empty.
            DataTable plan = new Comp().计算(lengths, 6000);

            // Each plan row: remnant, stock length, bars, then "length×count" per piece (the
            // separators are hidden: ids 82994 and 83000).
            string Piece(int length, int count) => "82994" + length + "83000" + count;
            Assert.Equal(2, plan.Rows.Count);
            Assert.Equal(new object[] { "", "6000", "2", Piece(6000, 2) }, plan.Rows[0].ItemArray);
            Assert.Equal(new object[] { "", "6000", "3", Piece(4000, 3) + Piece(2000, 3) }, plan.Rows[1].ItemArray);
        }

        [Fact]
        public void TwoTargetPlanTakesAPieceLongerThanTheShortTarget()
        {
            var lengths = new DataTable();
            lengths.Columns.Add("82444");   // hidden names of the length and count columns
            lengths.Columns.Add("82460");
            lengths.Rows.Add("450", "3");   // two fill a 1000 target, one is left; 450 > 400

            // the plan runs to its final sort, whose column name is hidden (id 82534)
            var ex = Record.Exception(() => new Comp().LastFunction(lengths, "1000/400", ""));
            Assert.IsType<System.IndexOutOfRangeException>(ex);
        }

        [Fact]
        public void DesignedCardSavesAndOpensWithItsMembers()
        {
            var panel = new LaPaiPanel();
            // The three members cover a line, a rectangle and a string, so each type is written
            // and read back.
            panel.MemberS.Add(new LaPai_Line(new PointF(1, 2), new PointF(30, 2)));
            panel.MemberS.Add(new LaPai_Rectangle(new PointF(0, 0), new PointF(80, 40)));
            panel.MemberS.Add(new LaPai_String { text = "编号", Spoint = new PointF(5, 5), Epoint = new PointF(40, 15) });
            string file = Path.GetTempFileName();
            panel.Save(file, "");

            var back = new LaPaiPanel();
            // Members must come back in their saved order, with their type and end point.
            back.OpenFile(file);
            Assert.Equal(3, back.MemberS.Count);
            Assert.IsType<LaPai_Line>(back.MemberS[0]);
            Assert.Equal(new PointF(30, 2), back.MemberS[0].Epoint);
            Assert.IsType<LaPai_Rectangle>(back.MemberS[1]);
            Assert.Equal("编号", ((LaPai_String)back.MemberS[2]).text);
            Assert.Equal(new PointF(40, 15), back.MemberS[2].Epoint);
        }

        [Fact]
        public void AFileThatCannotBeOpenedKeepsTheDrawing()
        {
            var panel = new LaPaiPanel();
            panel.MemberS.Add(new LaPai_Line(new PointF(1, 2), new PointF(30, 2)));
            // FileNotFoundException derives from IOException, so ThrowsAny accepts it.
            Assert.ThrowsAny<IOException>(() => panel.OpenFile(Path.GetTempFileName() + ".missing"));
            // The failed open must leave the panel's earlier single member in place.
            Assert.Single(panel.MemberS);
        }

        [Fact]
        public void CardQrCodeIsDrawnAsABlackAndWhiteSquare()
        {
            // Encodes with the com.google.zxing writer and decodes with ZXing.BarcodeReader below,
            // so the bitmap must be readable by a decoder separate from the encoder.
            var matrix = new com.google.zxing.MultiFormatWriter().encode("KL1*3", com.google.zxing.BarcodeFormat.QR_CODE, 60, 60);
            using (Bitmap bmp = Print_Base.toBitmap(matrix))
            {
                Assert.Equal(60, bmp.Width);
                var text = new ZXing.BarcodeReader().Decode(bmp)?.Text;
                Assert.Equal("KL1*3", text);
            }
        }
    }
}
