using System;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// 标注样式; new DimType() is the default style.
    /// </summary>
    public class DimType
    {
        public enum ARROW_TYPE { Arrow, ArrowArch }

        public double TextHeight = 250;
        public ARROW_TYPE ArrowType = ARROW_TYPE.ArrowArch;
        public double ArrowSize = 150;
        public Color TextColor = Color.White;
    }

    /// <summary>文字对齐: (row &lt;&lt; 2) | column, row 0 bottom (baseline), 1 middle, 2 top; column 0 left, 1 centre, 2 right.</summary>
    public enum TextAlign
    {
        BottomLeft = 0, BottomCenter = 1, BottomRight = 2,
        MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6,
        TopLeft = 8, TopCenter = 9, TopRight = 10
    }
}
