/*
 * Holds shared geometry for layout members: a float point pair, a box whose size is kept in whole
 * millimetres with scaled copies that can be stored to a stream, and a base member class holding a
 * rectangle between two corner points. SetPoint orders the corners so that the width and height
 * taken from them are never negative. The millimetre properties convert through the factor
 * 3.93701. Derived members override the virtual drawing, hit-test, cursor, move and write methods,
 * and can use the protected tests find and extpoint.
 */
using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace DataTables
{
    public class MPoint
    {
        public float X;
        public float Y;
        public MPoint(float x, float y)
        {
            X = x;
            Y = y;
        }
    }
    /// <summary>
    /// W and H hold the size in millimetres. width and height are scaled copies that only the Width
    /// and Heigth setters keep in step.
    /// </summary>
    public class CRegBox
    {
        public float width = 390f;
        public float height = 236f;
        public int W = 99;
        public int H = 59;

        [CategoryAttribute("属性"), DisplayName("宽度(mm)")]
        public int Width
        {
            get { return W; }
            set
            {
                W = Math.Abs(value);
                // Rounds to one decimal, then the int cast truncates: 99 gives 389.76, then 389.8,
                // then 389.
                width = (int)Math.Round(W * 3.93701, 1);
            }
        }

        [CategoryAttribute("属性"), DisplayName("高度(mm)")]
        public int Heigth
        {
            get { return H; }
            set
            {
                H = Math.Abs(value);
                // Same conversion as Width, e.g. 59 gives 232.28, then 232.3, then 232.
                height = (int)Math.Round(H * 3.93701, 1);
            }
        }

        /// <summary>
        /// Writes W then H; the stream constructor reads them back in this same order.
        /// </summary>
        public void Write(FileStream f)
        {
            inFile.WriteInt32(f, W);
            inFile.WriteInt32(f, H);
        }

        public CRegBox() { }
        public CRegBox(FileStream f)
        {
            // Goes through the setters, so a negative stored value becomes positive and width and
            // height are recomputed.
            Width = inFile.ReadInt32(f);
            Heigth = inFile.ReadInt32(f);
        }
    }
    /// <summary>
    /// LaPaiMember基类
    /// 用于实现拉排成员类的封装
    /// 包含一个拉排成员移动、设置点、绘制等功能
    /// </summary>
    public class LaPaiMember
    {
        /// <summary>
        /// After SetPoint, Spoint is the top-left corner and Epoint the bottom-right.
        /// </summary>
        public PointF Spoint, Epoint;
        public bool Sele;
        public LaPaiMember() { Sele = false; }
        public LaPaiMember(PointF sp, PointF ep)
        {
            Sele = false;
            SetPoint(sp, ep);
        }
        /// <summary>
        /// SetPoint用于拉排成员类设置的方法
        /// 取最小、最大是为了避免坐标不规范的情况出现
        /// </summary>
        /// <param name="sp">第一个点的PointF值</param>
        /// <param name="ep">第二个点的PointF值</param>
        public virtual void SetPoint(PointF sp, PointF ep)
        {
            float x1, y1, x2, y2;
            x1 = Math.Min(sp.X, ep.X); y1 = Math.Min(sp.Y, ep.Y);
            x2 = Math.Max(sp.X, ep.X); y2 = Math.Max(sp.Y, ep.Y);
            // Width and Heigth below depend on this ordering to stay non-negative.
            Spoint = new PointF(x1, y1); Epoint = new PointF(x2, y2);
        }
        /// <summary>
        /// Draw方法用于绘制一个拉排成员
        /// </summary>
        /// <param name="g">GDI+画图面板</param>
        public virtual void Draw(Graphics g, float z) { }
        /// <summary>
        /// Select方法用于判断一个点是否在该成员上
        /// </summary>
        /// <param name="pt">需要判断的点</param>
        /// <reutrn>成功则返回真,失败则返回假</reutrn>
        public virtual Boolean Select(PointF pt, float w)
        {
            return false;
        }
        /// <summary>
        /// Default cursor for members that do not override it.
        /// </summary>
        public virtual Cursor GetCursor(PointF pt, float w)
        {
            return System.Windows.Forms.Cursors.SizeAll;
        }
        public virtual Action<MPoint> GetFunc(PointF pt, float w)
        {
            return null;
        }
        public virtual void Move(float x, float y) { }
        public virtual void Write(FileStream f) { }
        [Bindable(false),Browsable(false)]
        public float Width
        {
            get { return Epoint.X - Spoint.X; }
            // Only Epoint moves, so resizing keeps the top-left corner fixed.
            set { Epoint.X = Spoint.X + Math.Abs(value); }
        }
        [Bindable(false), Browsable(false)]
        public float Heigth
        {
            get { return Epoint.Y - Spoint.Y; }
            set { Epoint.Y = Spoint.Y + Math.Abs(value); }
        }
        /// <summary>
        /// 宽度(mm)和Width的转换
        /// </summary>
        [CategoryAttribute("属性"), DisplayName("宽度(mm)")]
        public int mmWidth
        {
            // Width 100 gives 100 / 3.93701 = 25.4, which rounds to 25.
            get { return (int)Math.Round(Width / 3.93701f); }
            set { Epoint.X = Spoint.X + (float)Math.Abs(value) * 3.93701f; }
        }
        /// <summary>
        /// 字号和高度的转换
        /// </summary>
        [CategoryAttribute("属性"), DisplayName("高度(mm)"),
         DescriptionAttribute("字号 = 高度*2，比如：高度6mm就是12号字")]
        public int mmHeigth
        {
            get { return (int)Math.Round(Heigth / 3.93701f); }
            set { Epoint.Y = Spoint.Y + (float)Math.Abs(value) * 3.93701f; }
        }
        /// <summary>
        /// find方法用于判断一个点是否在以sp和ep为端点的线段上
        /// </summary>
        /// <param name="sp">线段的端点1</param>
        /// <param name="ep">线段的端点2</param>
        /// <param name="pt">需要判断的点</param>
        /// <reutrn>成功则返回真,失败则返回假</reutrn>
        protected Boolean find(PointF sp, PointF ep, PointF pt, float w)
        {
            float x1, y1, x2, y2, ab, abl;
            Boolean ret;

            x1 = ep.X - sp.X; y1 = ep.Y - sp.Y;
            x2 = pt.X - sp.X; y2 = pt.Y - sp.Y;
            abl = (float)Math.Sqrt(x1 * x1 + y1 * y1);
            // A zero-length segment becomes a circle of radius w around sp.
            if (abl == 0) return x2 * x2 + y2 * y2 <= w * w;
            x1 /= abl; y1 /= abl;
            // ab is the distance of pt's projection along the segment from sp.
            ab = x1 * x2 + y1 * y2;
            // A point before sp is rejected, but the projection may pass ep by up to w.
            if (ab < 0 || ab > abl + w) ret = false;
            else
            {
                x2 -= ab * x1;
                y2 -= ab * y1;
                // Takes away the along-segment part and compares the perpendicular distance with
                // w. For sp (0,0), ep (10,0), pt (5,2) and w 3: ab is 5, the remainder is (0,2),
                // and 4 <= 9 returns true.
                ret = !(x2 * x2 + y2 * y2 > w * w);
            }
            return ret;
        }
        /// <summary>
        /// extpoint方法用于判断一个点是否在另一个点附近
        /// </summary>
        /// <param name="sp">点1</param>
        /// <param name="ep">点2</param>
        /// <reutrn>成功则返回真,失败则返回假</reutrn>
        protected Boolean extpoint(PointF sp, PointF ep, float w)
        {
            // Tests a square of half-side w, not a circle, and the bounds are strict, so a gap of
            // exactly w fails.
            return Math.Abs(sp.X - ep.X) < w && Math.Abs(sp.Y - ep.Y) < w;
        }
    }
}
