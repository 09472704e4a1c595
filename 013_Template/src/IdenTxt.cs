/*
 * Holds a text entity's angle, height, width and a reference point, with V as the unit baseline
 * direction derived from A. isCreat accepts text containing two digit runs joined by '*', 'X', 'x'
 * or '×'. IsHave checks whether another text runs alongside this one and stores a perpendicular
 * distance in PxJL. getTxtPt moves the insertion point according to the alignment code.
 */
using Snow;
using System;
using System.Text.RegularExpressions;

namespace Template
{
    public class IdenTxt
    {
        /// <summary>
        /// Rebuilt from A on every read, and Math.Cos takes A as radians.
        /// </summary>
        public Vector2d V { get { return new Vector2d(Math.Cos(A), Math.Sin(A)); } }
        public double A;
        public double TH;
        public double TW;
        public Point2d InPt;
        public double PxJL = 0;
        public IdenTxt()
        {
        }
        public static bool isCreat(DbText txt)
        {
            var ma = Regex.Match(txt.Text, @"(?<A>\d+)[*Xx×](?<B>\d+)");
            return ma.Success;
        }
        public IdenTxt(DbText txt)
        {
            TH = txt.Height;
            TW = Geometry.GetStringWidth(txt.Text, TH, txt.XScale);
            A = txt.Angle;
            InPt = txt.Point.To2d();
        }
        /// <summary>
        /// Rejects bt when its direction opposes vn, and rejects any pair of texts more than about
        /// 3.6 degrees apart. The two baseline midpoints, compared along V, must lie within half
        /// this text's width. On success, PxJL holds P's offset across the baseline from this
        /// midpoint.
        /// </summary>
        public bool IsHave(Vector2d vn, IdenTxt bt, Point2d P)
        {
            Vector2d v1 = V;
            Vector2d v2 = bt.V;

            //判断同向
            if (vn * v2 < 0) return false;
            //判断平行
            if (Math.Abs(v1 * v2) < 0.998) return false;


            //判断是否在一条线上
            Point2d p1 = InPt + v1 * TW * 0.5;
            Point2d p2 = bt.InPt + v2 * bt.TW * 0.5;
            double l = Math.Abs(v1 * (p2 - p1));
            if (l > TW * 0.5) return false;
            ///找到与这个点的垂直投影
            v1 = v1.Rotate90();
            PxJL = v1 * (P - p1);
            return true;
        }

        public void getTxtPt(DbText txt)
        {
            TH = txt.Height;
            TW = Geometry.GetStringWidth(txt.Text, TH, txt.XScale);
            A = txt.Angle;
            Point2d pt = txt.Point.To2d();
            Vector2d v1 = V;
            // Each alignment code shifts the point back by whole or half TW along V and by whole
            // or half TH across it. Example: code 1 moves back half the width. Unlisted codes
            // leave the point unchanged.
            switch (txt.Alignment)
            {
                case 1://                MiddleCenter = 1,
                    pt -= v1 * TW * 0.5;
                    break;
                case 2://                    MiddleLeft = 2,
                    pt -= v1 * TW;
                    break;
                case 4://                MiddleRight = 4,  //是正中不 是右中 
                    v1 = v1.Rotate90();
                    pt -= v1 * TH * 0.5;
                    break;
                case 5://                TopCenter = 5,
                    pt -= v1 * TW * 0.5;
                    v1 = v1.Rotate90();
                    pt -= v1 * TH * 0.5;
                    break;
                case 6://                TopLeft = 6,
                    pt -= v1 * TW;
                    v1 = v1.Rotate90();
                    pt -= v1 * TH * 0.5;
                    break;
                case 8://                TopRight = 8,  //是左上
                    v1 = v1.Rotate90();
                    pt -= v1 * TH;
                    break;
                case 9://                LeftBaseline = 9, 
                    pt -= v1 * TW * 0.5;
                    v1 = v1.Rotate90();
                    pt -= v1 * TH;
                    break;
                case 10:             //    Aligned =10,
                    pt -= v1 * TW;
                    v1 = v1.Rotate90();
                    pt -= v1 * TH;
                    break;
                default:
                    break;
            }
            InPt = pt;
        }

        public override string ToString()
        {
            return "\r\n文字高度:" + TH + "\r\n文字宽度:" + TW;
        }

    }
}
