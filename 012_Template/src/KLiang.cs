/*
 * Turns CAD geometry into beam shapes by walking along a route. The first Step1 overload splits a
 * guide polyline into segments and gathers, in one list, pairs of parallel straight beam edges,
 * pairs of arc edges, straight column edges and circular columns, each tagged with a kind code
 * from 1 to 4 and its distance along the route. The second Step1 overload sorts that list by
 * distance and lets neighbouring items trim or merge one another through zhukua, kuazhu and
 * kuakua. It then emits BeamShape points at beam starts, beam ends and some column edges, and
 * sizes them from section text. ShiBie does the same for a list it is given, but first cuts the
 * list into groups at gaps and at refused joins, and ShiBie_2 then splits each shape at section
 * tags. Ents holds the geometry and text that all of these share, and Step1 removes beam edges
 * from its lists as they are matched.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
namespace Template
{
    public class KLiang
    {
        /// <summary>
        /// Shared working geometry and text: beam edge lines, arc beams, column lines and circles,
        /// and section text. Step1 reloads the beam and column lists on each call and removes beam
        /// edges from them as it pairs them.
        /// </summary>
        public GetEntity Ents;
        /// <summary>
        /// Target editor: Start reads its DbText entities, and the shape built by the second Step1
        /// is added to it when it is not null.
        /// </summary>
        public Snow.Editor draw;
        public Snow.SnowDraw Draw;
        /// <summary>
        /// Segments of the guide polyline from the last Step1 call, in polyline order; their
        /// lengths are summed to give the distances stored in Data.
        /// </summary>
        public List<IdenLine> DLines;
        /// <summary>
        /// Extra text entities passed along with Ents.JieMianText to each section lookup.
        /// </summary>
        public List<IdenTxt> TxtEnts;
        /// <summary>
        /// Distance by which a beam edge is pulled back inside a circular column when it is trimmed
        /// to it, so the edge ends just within the circle rather than on it.
        /// </summary>
        private int dataV = 5;
        /// <param name="DLine">方向线</param>
        /// <param name="Width">梁宽，墙宽</param>
        /// <param name="Height">混凝土结构厚度-梁高</param>
        public void Step1(List<Snow.Entity> Liang, List<Snow.Entity> Zhu, Snow.DbPolyline DLine, double Width, double Height, string LName, bool isHave = true)
        {
            // Width is also the tolerance passed to IsParal, IsParal1 and HaveLine below.
            Ents.LiangEnts(Liang);
            Ents.ZhuEnts(Zhu, true);
            Ents.SetW(Width);
            // One IdenLine per polyline segment; segments for which IdenLine.Create returns null
            // are dropped, so DLines can be shorter than PointCount - 1.
            DLines = new List<IdenLine>();
            var _DLine = DLine;
            int count = _DLine.PointCount - 1;
            List<Snow.Point2d> dLineP = _DLine.GetPoints().ToList();
            for (int i = 0; i < count; i++)
            {
                var line = IdenLine.Create(_DLine.Line(i).StartPoint, _DLine.Line(i).EndPoint);
                if (line != null)
                    DLines.Add(line);
            }
            // Each Data entry is (geometry, kind, distance along the route). Kind 1 is a
            // List<IdenLine> of two straight edges, kind 2 a List<ArcStu> of two arc edges, kind 3
            // a column edge IdenLine, and kind 4 a circular column. The distance is DLen, the
            // length of all earlier segments, plus the projection onto the current segment from
            // its start. With segments of 3000 and 2000, an item 500 along the second segment gets
            // 3500.
            var Data = new List<Tuple<object, int, double>>();
            double DLen = 0;
            for (int i = 0; i < DLines.Count; i++)
            {
                // Line across the segment at its start; Vector * (P - Point) then gives each
                // edge's signed offset to one side of the route or the other.
                var Line2d = new Snow.Line2d(DLines[i].SP, DLines[i].N.Rotate90());
                for (int j = 0; j < Ents.LiangLines.Count; j++)
                {
                    // A beam edge parallel to this segment within Width becomes the seed of a
                    // candidate beam.
                    if (DLines[i].IsParal(Ents.LiangLines[j], Width))
                    {
                        var isTrue = true;
                        // At the ends of the route some seeds are skipped: on the first segment,
                        // an edge with negative LatelyLen; on the last segment, any edge when the
                        // segment's own LatelyLen exceeds its Len.
                        if (i == 0 && Ents.LiangLines[j].LatelyLen < 0) { isTrue = false; }
                        if (i == DLines.Count - 1 && DLines[i].LatelyLen > DLines[i].Len) { isTrue = false; }
                        if (isTrue)
                        {
                            var key = new List<Tuple<IdenLine, double>>()
                            {
                                new Tuple<IdenLine, double>
                                (
                                    Ents.LiangLines[j],
                                    Line2d.Vector * (Ents.LiangLines[j].SP - Line2d.Point)
                                ),
                            };
                            // The seed leaves LiangLines, and j steps back so the outer loop
                            // continues at the element that slid into its place.
                            Ents.LiangLines.RemoveAt(j--);
                            // Every remaining edge parallel to the seed within Width is collected
                            // and removed. j is decreased whenever the removed index lies before
                            // it, so j still points at the correct next element.
                            for (int k = 0; k < Ents.LiangLines.Count; k++)
                            {
                                if (Ents.LiangLines[k].Equals(key[0].Item1)) continue;
                                if (key[0].Item1.IsParal1(Ents.LiangLines[k], Width))
                                {
                                    if (k < j)
                                        j--;
                                    key.Add(new Tuple<IdenLine, double>
                                        (
                                        Ents.LiangLines[k],
                                        Line2d.Vector * (Ents.LiangLines[k].SP - Line2d.Point)
                                        ));
                                    Ents.LiangLines.RemoveAt(k--);
                                }
                            }
                            // A lone edge forms no beam.
                            if (key.Count < 2)
                                continue;
                            // Pick the nearest edge on each side of the route: up is the smallest
                            // offset at or above 0, and down is the negative offset closest to 0.
                            // Offsets 40, 120, -60 and -200 give up = 40 and down = -60; the other
                            // two stay out of LiangLines.
                            Tuple<IdenLine, double> up = null, down = null;
                            for (int k = 0; k < key.Count; k++)
                            {
                                if (key[k].Item2 >= 0)
                                {
                                    if (up == null)
                                        up = key[k];
                                    else if (up.Item2 > key[k].Item2)
                                        up = key[k];
                                }
                                else if (key[k].Item2 < 0)
                                {
                                    if (down == null)
                                        down = key[k];
                                    else if (down.Item2 < key[k].Item2)
                                        down = key[k];
                                }
                            }
                            // Both sides are needed; edges found on one side only yield no beam.
                            if (up == null || down == null)
                                continue;
                            // Ordered by length, so the station comes from the shorter edge's
                            // midpoint. Whatever SetMin on the shorter edge returns is added back
                            // to LiangLines, where later segments can still match it.
                            var dataDown = new List<IdenLine>() { up.Item1, down.Item1 }.OrderBy(F => F.Len).ToList();
                            var len = DLen + DLines[i].N * (dataDown[0].SL.MidPoint() - DLines[i].SP);
                            Ents.LiangLines.AddRange(dataDown[0].SetMin(dataDown[1]));
                            // Both edges are turned to run with the segment direction. The
                            // trimming methods and the point building rely on this, treating SP as
                            // the start and EP as the end along the route.
                            if (dataDown[0].N * (DLines[i].N) < 0)
                                dataDown[0].Reverse();
                            if (dataDown[1].N * (DLines[i].N) < 0)
                                dataDown[1].Reverse();
                            // Order the pair so the first edge's start lies on the +v1 side of the
                            // midpoint between the two starts. The angle code in the second Step1
                            // relies on this order: with a square cut, the first start minus the
                            // second points along the cross direction and gives angle 0.
                            var v1 = DLines[i].N.Rotate90();
                            var p1 = new Snow.Point2d(dataDown[0].SP.X + (dataDown[1].SP.X - dataDown[0].SP.X) * 0.5, dataDown[0].SP.Y + (dataDown[1].SP.Y - dataDown[0].SP.Y) * 0.5);
                            if (v1 * (dataDown[0].SP - p1) < 0)
                            {
                                dataDown.Reverse();
                            }
                            Data.Add(new Tuple<object, int, double>(dataDown, 1, len));
                        }
                    }
                }
                // DLen accumulates segment lengths so that stations continue across segments.
                DLen += DLines[i].Len;
            }
            // Second pass: arc beams, with the same station bookkeeping.
            DLen = 0;
            for (int i = 0; i < DLines.Count; i++)
            {
                var Line2d = new Snow.Line2d(DLines[i].SP, DLines[i].N.Rotate90());
                for (int j = 0; j < Ents.listArcLiang.Count; j++)
                {
                    Snow.Point2d p = default(Snow.Point2d);
                    // HaveLine tests whether the arc meets this segment within Width and returns
                    // the crossing in p; the line across the route at p is the reference for
                    // pairing.
                    if (Ents.listArcLiang[j].HaveLine(DLines[i], Width, ref p))
                    {
                        Snow.Line2d Line2d2 = new Snow.Line2d(p, DLines[i].N.Rotate90());
                        var key = Ents.listArcLiang[j];
                        // LaterLen is kept with each arc as its sort key. Partners are arcs
                        // matched by GetLiangByPt in either direction, with widths between Width -
                        // 50 and Width + 50.
                        var key1 = new List<Tuple<ArcStu, double>>() { new Tuple<ArcStu, double>(key, key.LaterLen) };
                        Ents.listArcLiang.RemoveAt(j--);
                        for (int k = 0; k < Ents.listArcLiang.Count; k++)
                        {
                            if (Ents.listArcLiang[k].Equals(key)) continue;
                            if (key.GetLiangByPt(Ents.listArcLiang[k], Width + 50, Width - 50, 5, Line2d2) || Ents.listArcLiang[k].GetLiangByPt(key, Width + 50, Width - 50, 5, Line2d2))
                            {
                                if (k < j)
                                    j--;
                                key1.Add(new Tuple<ArcStu, double>(Ents.listArcLiang[k], Ents.listArcLiang[k].LaterLen));
                                Ents.listArcLiang.RemoveAt(k--);
                            }
                        }
                        if (key1.Count < 2)
                            continue;
                        // Sorted high to low, the loop keeps replacing up while LaterLen keeps its
                        // sign and takes the first value of the other sign as down, so up and down
                        // are the closest arcs on either side. For 30, 10, -5 and -20, up ends at
                        // 10 and -5 becomes down. A first value of 0 makes the next value down,
                        // whatever its sign.
                        key1 = key1.OrderByDescending(F => F.Item2).ToList();
                        ArcStu up = null, down = null;
                        double lenJL = 0;
                        while (key1.Count > 0)
                        {
                            if (up == null) up = key1[0].Item1;
                            else if (up != null && lenJL * key1[0].Item2 > 0) up = key1[0].Item1;
                            else { down = key1[0].Item1; break; }
                            lenJL = key1[0].Item2;
                            key1.RemoveAt(0);
                        }
                        if (up == null || down == null)
                            continue;
                        {
                            // Ordered by Angle, largest first.
                            var dataArc = new List<ArcStu> { up, down }.OrderByDescending(F => F.Angle).ToList();
                            up.SetMax(down);
                            //右下 左上
                            dataArc[0].Line = new IdenLine(dataArc[0].StartPoint, dataArc[0].EndPoint);
                            dataArc[0].Line.LatelyLen = 1;
                            if (dataArc[0].Line.N * (DLines[i].N) < 0)
                            {
                                dataArc[0].Line.Reverse();
                                dataArc[0].Line.LatelyLen = -1;
                            }
                            dataArc[1].Line = new IdenLine(dataArc[1].StartPoint, dataArc[1].EndPoint);
                            dataArc[1].Line.LatelyLen = 1;
                            if (dataArc[1].Line.N * (DLines[i].N) < 0)
                            {
                                dataArc[1].Line.Reverse();
                                dataArc[1].Line.LatelyLen = -1;
                            }
                            // Station of the first arc's chord midpoint.
                            var len = DLen + DLines[i].N * (new Snow.SegmentLine2d(dataArc[0].StartPoint, dataArc[0].EndPoint).MidPoint() - DLines[i].SP);
                            Data.Add(new Tuple<object, int, double>(dataArc, 2, len));
                        }
                    }
                }
                DLen += DLines[i].Len;
            }
            // Third pass: columns, kept only when they cross this segment's line inside this
            // segment's stretch of the route.
            DLen = 0;
            for (int i = 0; i < DLines.Count; i++)
            {
                var Line3 = DLines[i].SL;
                var SLine2d = new Snow.Line2d(DLines[i].SL);
                var MaxLen = DLen + DLines[i].Len;
                // Kind 3 entries: the result of ECommon.YanPt(item.SL, 15) for each column edge is
                // cut with the segment's infinite line. The first hit's station must lie between
                // DLen and MaxLen inclusive, so on a first segment of length 3000 a hit at station
                // 3100 is skipped.
                Action<List<IdenLine>> Add = (ListLine) =>
                {
                    if (ListLine == null)
                        return;
                    foreach (var item in ListLine)
                    {
                        var p = ECommon.YanPt(item.SL, 15);
                        var pts = p.IntersectPoint(SLine2d);
                        if (pts != null)
                        {
                            var len = DLen + DLines[i].N * (pts[0] - DLines[i].SP);
                            if (len < DLen || len > MaxLen)
                            {
                                continue;
                            }
                            Data.Add(new Tuple<object, int, double>(item, 3, len));
                        }
                    }
                };
                Add(Ents.ZhuLine);
                Add(Ents.ZhuLineS);
                Add(Ents.LiangTypeZhuLines);
                //圆弧
                foreach (var item in Ents.LiangTypeZhuArcs)
                {
                    var pts = item.IntersectPoint(SLine2d);
                    if (pts == null)
                        continue;
                    var len = DLen + DLines[i].N * (pts[0] - DLines[i].SP);
                    if (pts.Length == 2)
                    {
                        var len2 = DLen + DLines[i].N * (pts[1] - DLines[i].SP);
                        len = Math.Min(len, len2);
                    }
                    if (len < DLen || len > MaxLen)
                    {
                        continue;
                    }
                    Data.Add(new Tuple<object, int, double>(new ZhuStu(item.Circle, item.Radius._1()), 4, len));
                }
                // A circular column must cross the segment line at two points; a miss or a single
                // tangent hit is skipped. The first hit's station is tried, and the second is used
                // if the first is out of range.
                foreach (var item in Ents.ListCirZhu)
                {
                    var cir = new Snow.Circle2d(item.Mpt, item.Radius);
                    var pts = cir.IntersectPoint(SLine2d);
                    if (pts == null || pts.Length == 1)
                        continue;
                    var len = DLen + DLines[i].N * (pts[0] - DLines[i].SP);
                    if (len < DLen || len > MaxLen)
                    {
                        len = DLen + DLines[i].N * (pts[1] - DLines[i].SP);
                        if (len < DLen || len > MaxLen)
                        {
                            continue;
                        }
                    }
                    Data.Add(new Tuple<object, int, double>(item, 4, len));
                }
                DLen += DLines[i].Len;
            }
            // A column entry (kind 3 or 4) within 5 units of station of an earlier column entry in
            // the list is dropped, so a column found at 1000 and again at 1003 is kept once. Beam
            // entries are never removed here. The list is not sorted yet, so the later list
            // position goes, not the larger station.
            for (int i = 0; i < Data.Count; i++)
            {
                if (Data[i].Item2 == 1 || Data[i].Item2 == 2)
                    continue;
                for (int j = i + 1; j < Data.Count; j++)
                {
                    if (Data[j].Item2 == 1 || Data[j].Item2 == 2)
                        continue;
                    if (Data[i].Item3 > Data[j].Item3 - 5 && Data[i].Item3 < Data[j].Item3 + 5)
                    { Data.RemoveAt(j--); }
                }
            }
            // The second overload sorts Data, then builds, draws and returns the shape.
            Step1(Data, Width, Height, LName, isHave);
        }
        /// <summary>
        /// 实体识别】按顺序才可以处理
        /// </summary>
        /// <param name="H">梁高</param>
        public BeamShape Step1(List<Tuple<object, int, double>> Data, double W, double H, string LName, bool isHave = true)
        {
            // Sort by station so each pass below sees the items in route order.
            Data = Data.OrderBy(F => F.Item3).ToList();
            // Walk neighbouring pairs. A step that removes an item decreases i, so that after i++
            // the same index is checked again against its new neighbour.
            int i = 0;
            while (i < Data.Count - 1)
            {
                var up = Data[i];
                var down = Data[i + 1];
                // Two columns of the same kind are both kept. In a mixed pair the edge column
                // (kind 3) is dropped and the circular column (kind 4) kept.
                if ((up.Item2 == 3 || up.Item2 == 4) && (down.Item2 == 3 || down.Item2 == 4))
                {
                    if (up.Item2 == 3 && down.Item2 == 3)
                    {
                    }
                    else if (up.Item2 == 4 && down.Item2 == 4)
                    {
                    }
                    else
                    {
                        if (up.Item2 == 4)
                            Data.RemoveAt(i + 1);
                        else
                            Data.RemoveAt(i);
                        i--;
                    }
                }
                else if ((up.Item2 == 1 || up.Item2 == 2) && (down.Item2 == 1 || down.Item2 == 2))
                {
                    // kuakua returns true when it has merged down into up, which is then removed.
                    if (kuakua(up, down))
                    {
                        Data.RemoveAt(i + 1);
                        i--;
                    }
                }
                else if ((up.Item2 == 3 || up.Item2 == 4) && (down.Item2 == 1 || down.Item2 == 2))
                {
                    // Column before a beam: the beam's start is trimmed to the column.
                    zhukua(up, down);
                }
                else if ((up.Item2 == 1 || up.Item2 == 2) && (down.Item2 == 3 || down.Item2 == 4))
                {
                    // Beam before a column: the beam's end is trimmed to the column.
                    kuazhu(up, down);
                }
                i++;
            }
            // Build the shape in route order. startPt keeps the direction vector of the last beam
            // seen and is used to carry the previous point on to a closing column.
            var LiangNew = new BeamShape();
            Snow.Vector2d startPt = new Snow.Vector2d();
            for (i = 0; i < Data.Count; i++)
            {
                var item = Data[i];
                if (item.Item2 == 3 || item.Item2 == 4)
                {
                    // At the end of the list, after another column, a point is added where a line
                    // from the last point along startPt meets the column edge. This happens only
                    // if the last point's C is 0 (arc points set C) and only for an edge column.
                    if (i == Data.Count - 1)
                    {
                        if (Data[i - 1].Item2 == 3 || Data[i - 1].Item2 == 4)
                        {
                            var l1 = LiangNew[LiangNew.PointCount - 1];
                            if (l1.C == 0)
                            {
                                var line1_3 = new Snow.Line2d(l1.Point, startPt);
                                if (item.Item2 == 3)
                                {
                                    var pt = line1_3.IntersectPoint(new Snow.Line2d(((IdenLine)item.Item1).SL));

                                    var p = new BeamShape.IPoint(pt.X, pt.Y);
                                    LiangNew.AddPoint(p);
                                }
                            }
                        }
                    }
                    // A column with a column or nothing before it and a column after it adds the
                    // midpoint of its edge. Columns next to a beam add nothing, because the beam's
                    // trimmed ends supply those points, and circular columns never add a point
                    // here.
                    if (i < Data.Count - 1 && Data[i + 1].Item2 != 2 && Data[i + 1].Item2 != 1)
                    {
                        if (!(i != 0 && (Data[i - 1].Item2 == 2 || Data[i - 1].Item2 == 1)))
                        {
                            if (item.Item2 != 4)
                            {
                                var Ls_3 = (IdenLine)item.Item1;
                                var p = new BeamShape.IPoint(Ls_3.SL.MidPoint().X, Ls_3.SL.MidPoint().Y);
                                LiangNew.AddPoint(p);
                            }
                        }
                    }
                }
                else if (item.Item2 == 1)
                {
                    // The start point is the midpoint between the two edge starts.
                    var Ls = (List<IdenLine>)item.Item1;
                    var pt = new Snow.SegmentLine2d(Ls[0].SP, Ls[1].SP).MidPoint();
                    var p = new BeamShape.IPoint(pt.X, pt.Y);
                    // startPt keeps this beam's direction for a closing column at the end of the
                    // list.
                    startPt = Ls[0].N;
                    var v1 = (Ls[0].SP - Ls[1].SP).Normal();
                    var v2 = startPt.Rotate90();
                    // Height always comes from H. Width is W when isHave is true; otherwise it is
                    // the distance across the two starts, measured square to the beam.
                    p.H = (short)H;
                    if (isHave)
                    {
                        p.W = (short)W;
                    }
                    else
                    {
                        p.W = (short)(v2 * (Ls[0].SP - Ls[1].SP));
                    }
                    // A is the skew of the start cut, the angle between the line through the two
                    // starts and the square cross direction v2. Acos gives NaN when rounding
                    // pushes the dot product just past ±1, and that is read as 0; the sign of v2 %
                    // v1 gives the side. With the starts straight across and the first edge on the
                    // +v2 side, v1 * v2 = 1 and A = 0.
                    var a1 = Math.Acos(v1 * v2);
                    if (double.IsNaN(a1))
                        a1 = 0;
                    if (a1 != 0 && (v2 % (v1) < 0))
                        a1 = -a1;
                    p.A = (float)a1;
                    LiangNew.AddPoint(p);
                    //基准线终点求
                    var pt1 = new Snow.SegmentLine2d(Ls[0].EP, Ls[1].EP).MidPoint();
                    // A separate end point is added only when nothing follows or a column follows;
                    // before another beam, that beam's start point serves instead.
                    if (i == Data.Count - 1 || (i < Data.Count - 1 && (Data[i + 1].Item2 == 3 || Data[i + 1].Item2 == 4)))
                    {
                        var end = new BeamShape.IPoint(pt1.X, pt1.Y);
                        // The operands are the other way round from the start cut, so with the
                        // same edge order a square end gives v12 * v2 = -1 and A = π.
                        var v12 = (Ls[1].EP - Ls[0].EP).Normal();
                        a1 = Math.Acos(v12 * v2);
                        if (double.IsNaN(a1))
                            a1 = 0;
                        if (a1 != 0 && (v2 % (v12) < 0))
                            a1 = -a1;
                        end.A = (float)a1;
                        LiangNew.AddPoint(end);
                    }
                    //确定宽高
                    var lwj = new KBox(startPt, pt, pt1, W);
                    lwj.JieMianBiaoZhu(Ents.JieMianText, TxtEnts);
                    if (lwj.XBJM != null)
                    {
                        p.W = (short)lwj.XBJM.W;
                        p.H = (short)lwj.XBJM.H;
                    }
                }
                else if (item.Item2 == 2)
                {
                    //识别
                    var ClassData = ((List<ArcStu>)item.Item1).OrderBy(F => F.Radius).ToList();////0 右下，1 左上
                    // GetMin on the pair picks the arc whose chord gives the point's position and
                    // whose GetTuDu value goes into C; a non-zero C marks an arc point for the
                    // closing-column check above.
                    var up = ClassData[0].GetMin(ClassData[1]);
                    var angle = up.GetTuDu();
                    var SLine2d = new Snow.SegmentLine2d(ClassData[0].StartPoint, ClassData[1].StartPoint);
                    var pt = up.Line.SP;
                    var p = new BeamShape.IPoint(pt.X, pt.Y);
                    var v2 = up.Line.N.Rotate90();
                    p.H = (short)H;
                    // Width is W, or the gap between the two radii.
                    if (isHave)
                    {
                        p.W = (short)W;
                    }
                    else
                    {
                        p.W = (short)Math.Abs(ClassData[0].Radius - ClassData[1].Radius);
                    }
                    var v1 = (ClassData[0].StartPoint - ClassData[1].StartPoint).Normal();
                    // LatelyLen -1 means the chord was reversed, so this arc's StartPoint lies at
                    // the far end along the route. The cross direction is therefore flipped, the
                    // angle negated, and the start cut measured across the two EndPoints.
                    if (ClassData[0].Line.LatelyLen == -1)
                    {
                        v2 = v2.R();
                        angle = -angle;
                        v1 = (ClassData[0].EndPoint - ClassData[1].EndPoint).Normal();
                    }
                    p.C = angle;
                    var a1 = Math.Acos(v1 * v2);
                    if (double.IsNaN(a1))
                        a1 = 0;
                    if (a1 != 0 && (v2 % (v1) < 0))
                        a1 = -a1;
                    p.A = (float)a1;
                    LiangNew.AddPoint(p);
                    //基准线终点求
                    var pt1 = up.Line.EP;
                    // For arc beams startPt takes the chord direction.
                    startPt = up.Line.N;
                    // The end point follows the same rule as for straight beams; its cut uses the
                    // EndPoints, or the StartPoints when the chord was reversed.
                    if (i == Data.Count - 1 || (i < Data.Count - 1 && (Data[i + 1].Item2 == 3 || Data[i + 1].Item2 == 4)))
                    {
                        var end = new BeamShape.IPoint(pt1.X, pt1.Y);
                        v2 = up.Line.N.Rotate90();
                        v1 = (ClassData[0].EndPoint - ClassData[1].EndPoint).Normal();
                        if (ClassData[0].Line.LatelyLen == -1)
                        {
                            v2 = up.Line.N.Rotate90().R();
                            v1 = (ClassData[0].StartPoint - ClassData[1].StartPoint).Normal();
                        }
                        a1 = Math.Acos(v1 * v2);
                        if (double.IsNaN(a1))
                            a1 = 0;
                        if (a1 != 0 && (v2 % (v1) < 0))
                            a1 = -a1;
                        end.A = (float)a1;
                        LiangNew.AddPoint(end);
                    }
                    // The radius difference, which is the arc beam's width, goes to the section
                    // lookup; a match replaces W and H on p.
                    var len = Math.Abs(ClassData[0].Radius - ClassData[1].Radius);
                    var lwj = up.JieMianBiaoZhu(Ents.JieMianText, TxtEnts, len);
                    if (lwj != null)
                    {
                        p.W = (short)lwj.W;
                        p.H = (short)lwj.H;
                    }
                }
            }
            // DelZhu runs on the finished shape. The shape is only added to draw when it has at
            // least two points, but it is returned either way.
            LiangNew.BianHao = LName;
            LiangNew.DelZhu();
            if (draw != null && LiangNew.PointCount > 1)
            {
                draw.AddEntity(LiangNew);
            }
            return LiangNew;
        }
        /// <summary>
        /// Trims the start of a beam that follows a column (up is kind 3 or 4, down kind 1 or 2) so
        /// that it reaches into the column. Each case edits the beam geometry in place; a pair that
        /// matches no case is left alone.
        /// </summary>
        private void zhukua(Tuple<object, int, double> up, Tuple<object, int, double> down)
        {
            // Edge column: each beam edge starts 1 unit before its crossing with the column edge,
            // stepped back along the first edge's direction.
            if (up.Item2 == 3 && down.Item2 == 1)
            {
                var line1 = (IdenLine)up.Item1;
                var Line2 = (List<IdenLine>)down.Item1;
                var p11 = Line2[0].IntersectPt(line1);
                var p12 = Line2[1].IntersectPt(line1);
                Line2[0].SP = p11 + Line2[0].N * -1;
                Line2[1].SP = p12 + Line2[0].N * -1;
            }
            else if (up.Item2 == 4 && down.Item2 == 1)
            {
                // Circular column: of the two crossings with each edge line, the one closer to the
                // edge's EP along N is used, less dataV. For a column centred at station 0 with
                // radius 300 and EP at 5000, hits at -300 and 300 give 300, so SP = 295. A line
                // that misses the circle is left unchanged.
                var cir = (ZhuStu)up.Item1;
                var Line2 = (List<IdenLine>)down.Item1;
                Func<IdenLine, bool> func = Line =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(cir.Mpt, cir.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null)
                        return false;
                    Line.SP = Math.Abs((pts[0] - Line.EP) * Line.N) > Math.Abs((pts[1] - Line.EP) * Line.N) ? pts[1] : pts[0];
                    Line.SP = Line.SP - Line.N * dataV;
                    return true;
                };
                func(Line2[0]);
                func(Line2[1]);
            }
            else if (up.Item2 == 3 && down.Item2 == 2)
            {
                // Arc beam after an edge column: each arc's circle is cut with the column edge
                // line, and of two hits the one nearer the chord start is taken. It replaces the
                // arc end met first along the route (EndPoint when the chord was reversed,
                // otherwise StartPoint), and ResetPoint follows. A miss or a tangent leaves the
                // arc alone.
                var Line1 = (IdenLine)up.Item1;
                var Arcs = (List<ArcStu>)down.Item1;
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = (pts[0] - Arc.Line.SP).Length();
                    var len2 = (pts[1] - Arc.Line.SP).Length();
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc.Line.LatelyLen == -1) Arc.SetEndPoint(pt); else Arc.SetStartPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                func(Line1, Arcs[0]);
                func(Line1, Arcs[1]);
            }
            else if (up.Item2 == 4 && down.Item2 == 2)
            {
                // Arc beam after a circular column: the arc's circle is cut with the column
                // circle, and the hit with the larger projection along the chord direction becomes
                // the arc's first end.
                var cir = (ZhuStu)up.Item1;
                var Arcs = (List<ArcStu>)down.Item1;
                Func<ArcStu, bool> func = (Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    var pts = c1.IntersectPoint(new Snow.Circle2d(cir.Mpt, cir.Radius));
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = Arc.Line.N * (pts[0] - Arc.Line.SP);
                    var len2 = Arc.Line.N * (pts[1] - Arc.Line.SP);
                    var pt = len1 > len2 ? pts[0] : pts[1];
                    if (Arc.Line.LatelyLen == -1) Arc.SetEndPoint(pt); else Arc.SetStartPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                func(Arcs[0]);
                func(Arcs[1]);
            }
        }
        /// <summary>
        /// Mirror of zhukua for a beam followed by a column: it trims the beam's end instead of its
        /// start.
        /// </summary>
        private void kuazhu(Tuple<object, int, double> up, Tuple<object, int, double> down)
        {
            // Edge column: each edge ends 1 unit past its crossing with the column edge.
            if (up.Item2 == 1 && down.Item2 == 3)
            {
                var line1 = (IdenLine)down.Item1;
                var Line2 = (List<IdenLine>)up.Item1;
                var p11 = Line2[0].IntersectPt(line1);
                var p12 = Line2[1].IntersectPt(line1);
                Line2[0].EP = p11 + Line2[0].N * 1;
                Line2[1].EP = p12 + Line2[1].N * 1;
            }
            else if (up.Item2 == 1 && down.Item2 == 4)
            {
                // Circular column: of the two crossings, the one nearer the edge's SP along N is
                // used, plus dataV. For a beam starting at station 0 and a column at 5000 with
                // radius 300, hits at 4700 and 5300 give 4700, so EP = 4705.
                var Line = (List<IdenLine>)up.Item1;
                var cir = (ZhuStu)down.Item1;
                Func<IdenLine, bool> func = (Line2) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(cir.Mpt, cir.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line2.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null)
                        return false;
                    Line2.EP = Math.Abs((pts[0] - Line2.SP) * Line2.N) > Math.Abs((pts[1] - Line2.SP) * Line2.N) ? pts[1] : pts[0];
                    Line2.EP = Line2.EP - Line2.N * dataV;
                    return true;
                };
                func(Line[0]);
                func(Line[1]);
            }
            else if (up.Item2 == 2 && down.Item2 == 3)
            {
                // Of two hits with the column edge line, the one nearer the chord's EP replaces
                // the arc end met last along the route: StartPoint when the chord was reversed,
                // otherwise EndPoint.
                var Arcs = (List<ArcStu>)up.Item1;
                var Line1 = (IdenLine)down.Item1;
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = (pts[0] - Arc.Line.EP).Length();
                    var len2 = (pts[1] - Arc.Line.EP).Length();
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc.Line.LatelyLen == -1) Arc.SetStartPoint(pt); else Arc.SetEndPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                func(Line1, Arcs[0]);
                func(Line1, Arcs[1]);
            }
            else if (up.Item2 == 2 && down.Item2 == 4)
            {
                // Circle against circle: the hit with the smaller projection along the chord from
                // its SP becomes the arc's last end.
                var Arc = (List<ArcStu>)up.Item1;
                var cir = (ZhuStu)down.Item1;
                Func<ArcStu, bool> func = (Arc1) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc1.Mpt, Arc1.Radius);
                    var pts = c1.IntersectPoint(new Snow.Circle2d(cir.Mpt, cir.Radius));
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = Arc1.Line.N * (pts[0] - Arc1.Line.SP);
                    var len2 = Arc1.Line.N * (pts[1] - Arc1.Line.SP);
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc1.Line.LatelyLen == -1) Arc1.SetStartPoint(pt); else Arc1.SetEndPoint(pt);
                    Arc1.ResetPoint();
                    return true;
                };
                func(Arc[0]);
                func(Arc[1]);
            }
        }
        /// <summary>
        /// Joins two consecutive beams. It returns true only when down has been absorbed into up
        /// and should be removed by the caller; a false return may still have moved endpoints.
        /// </summary>
        private bool kuakua(Tuple<object, int, double> up, Tuple<object, int, double> down)
        {
            if (up.Item2 == 1 && down.Item2 == 1)
            {
                var Line1 = (List<IdenLine>)up.Item1;
                var Line2 = (List<IdenLine>)down.Item1;
                // Directions differ by more than about 3.6 degrees, since 0.998 is the cosine.
                // Each edge pair is cut at the crossing of its infinite lines, giving a mitred
                // corner, and both beams are kept. Edges are paired by index, so both lists must
                // keep the side order Step1 gives them.
                if (Line1[0].N * Line2[0].N < 0.998)
                {
                    Action<IdenLine, IdenLine> Line = (L1, L2) =>
                     {
                         Snow.Line2d l1 = new Snow.Line2d(L1.SL);
                         Snow.Line2d l2 = new Snow.Line2d(L2.SL);
                         var pt = l1.IntersectPoint(l2);
                         L1.SL.EndPoint = pt;
                         L2.SL.StartPoint = pt;
                     };
                    Line(Line1[0], Line2[0]);
                    Line(Line1[1], Line2[1]);
                    return false;
                }
                else
                {
                    Line1[0].EP = Line2[0].EP;
                    Line1[1].EP = Line2[1].EP;
                    return true;
                }
            }
            else if (up.Item2 == 2 && down.Item2 == 2)
            {
                // Arc pairs merge only when their larger arcs share a centre within 8 units;
                // otherwise nothing changes. Sorting both by radius pairs outer with outer and
                // inner with inner for SetMax.
                var Arc1 = ((List<ArcStu>)up.Item1).OrderByDescending(F => F.Radius).ToList();
                var Arc2 = ((List<ArcStu>)down.Item1).OrderByDescending(F => F.Radius).ToList();
                if (!ECommon.PtSame(Arc1[0].Mpt, Arc2[0].Mpt, 8))
                    return false;
                Arc1[0].SetMax(Arc2[0]);
                Arc1[1].SetMax(Arc2[1]);
                {
                    // For each arc of up whose chord flag is 1, a new chord over its current
                    // extents is reversed, flagged -1 and stored as its Line; an arc with any
                    // other flag keeps its Line.
                    var v1 = new IdenLine(Arc1[0].StartPoint, Arc1[0].EndPoint);
                    v1.LatelyLen = 1;
                    if (Arc1[0].Line.LatelyLen == 1)
                    {
                        v1.LatelyLen = -1;
                        v1.Reverse();
                        Arc1[0].Line = v1;
                    }
                    var v2 = new IdenLine(Arc1[1].StartPoint, Arc1[1].EndPoint);
                    v2.LatelyLen = 1;
                    if (Arc1[1].Line.LatelyLen == 1)
                    {
                        v2.LatelyLen = -1;
                        v2.Reverse();
                        Arc1[1].Line = v2;
                    }
                }
                return true;
            }
            else if (up.Item2 == 1 && down.Item2 == 2)
            {
                // Straight beam followed by an arc beam. Each edge is paired with the arc at the
                // same index. The crossing of the arc's circle with the edge line nearest the
                // edge's EP along N is found, and whichever arc end lies farther from it along N
                // is moved onto it. The result is false, so both items stay.
                var Line1 = (List<IdenLine>)up.Item1;
                var Arc1 = (List<ArcStu>)down.Item1;
                Arc1[0].Draw(draw, System.Drawing.Color.Magenta);
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null)
                        return false;
                    var pt = Math.Abs((pts[0] - Line.EP) * Line.N) > Math.Abs((pts[1] - Line.EP) * Line.N) ? pts[1] : pts[0];
                    var startVector = Arc.StartPoint - pt;
                    var endVector = Arc.EndPoint - pt;
                    var vector2d = pt - Line.EP;
                    var lineStart = Math.Abs(startVector * Line.N);
                    var lineEnd = Math.Abs(endVector * Line.N);
                    if (lineStart > lineEnd) Arc.SetStartPoint(pt); else Arc.SetEndPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                func(Line1[0], Arc1[0]);
                func(Line1[1], Arc1[1]);
            }
            else if (up.Item2 == 2 && down.Item2 == 1)
            {
                // Arc beam followed by a straight beam: the same as above, but with the hit chosen
                // nearest the edge's SP.
                var Arc1 = (List<ArcStu>)up.Item1;
                var Line1 = (List<IdenLine>)down.Item1;
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null)
                        return false;
                    var pt = Math.Abs((pts[0] - Line.SP) * Line.N) > Math.Abs((pts[1] - Line.SP) * Line.N) ? pts[1] : pts[0];
                    var startVector = Arc.StartPoint - pt;
                    var endVector = Arc.EndPoint - pt;
                    var vector2d = pt - Line.EP;
                    var lineStart = Math.Abs(startVector * Line.N);
                    var lineEnd = Math.Abs(endVector * Line.N);
                    if (lineStart > lineEnd) Arc.SetStartPoint(pt); else Arc.SetEndPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                func(Line1[0], Arc1[0]);
                func(Line1[1], Arc1[1]);
            }
            return false;
        }
        /// <summary>
        /// 收集文字并设置梁截面标注
        /// </summary>

        public void Start()
        {
            // Gathers every DbText held by draw, whatever its content, for Ents.SetLiangJieMian;
            // draw must be set before this is called.
            var LiangJieMianText = new List<Snow.DbText>();
            draw.ForEach(F =>
            {
                if (F is Snow.DbText)
                    LiangJieMianText.Add((Snow.DbText)F);
            });
            Ents.SetLiangJieMian(LiangJieMianText, false);
        }
        /// <summary>
        /// 获取宽高
        /// </summary>
        /// <param name="LName">梁名称</param>
        public double[] GetJM(string LName)
        {
            // The first entry of Ents.JieMianText named LName with both W and H at least 51 wins.
            // Entries with an empty name or a smaller size are skipped, so an entry of 300 x 50
            // never matches. Returns null when no entry qualifies.
            foreach (var item in Ents.JieMianText)
            {
                if (string.IsNullOrEmpty(item.LName) || item.W < 51 || item.H < 51)
                    continue;
                if (item.LName == LName)
                    return new double[] { item.W, item.H };
            }
            return null;
        }

        /// <summary>
        /// 实体识别
        /// </summary>
        public List<BeamShape> ShiBie(List<Tuple<object, int, double>> Data, double W, int Height, double WC)
        {
            // Sort by station, then cut the list into groups that each become one or more beams.
            // Tem collects the current group, which closes when isZuiHou is set or the last pair
            // is reached.
            Data = Data.OrderBy(F => F.Item3).ToList();
            //将数据分组
            var List = new List<List<Tuple<object, int, double>>>();
            var Tem = new List<Tuple<object, int, double>>();
            // A single item forms its own group; ShiBie_1 gives null for it when it is a column.
            if (Data.Count == 1)
            {
                List.Add(Data);
            }
            else
            {
                for (int i = 0; i < Data.Count - 1; i++)
                {
                    var up = Data[i];
                    var down = Data[i + 1];
                    var isZuiHou = false;
                    if ((up.Item2 == 3 || up.Item2 == 4) && (down.Item2 == 3 || down.Item2 == 4))
                    {
                        // Three columns in a row, of either kind, close the group after up. i is
                        // advanced so the next group starts at the third column; the middle one
                        // joins only if the jump lands on the last pair.
                        if (up.Item2 == 3 && down.Item2 == 3)
                        {
                            if (i + 2 < Data.Count)
                            {
                                var Next = Data[i + 2];
                                isZuiHou = Next.Item2 == 3 || Next.Item2 == 4;
                                if (isZuiHou)
                                    i++;
                            }
                        }
                        else if (up.Item2 == 4 && down.Item2 == 4)
                        {
                            if (i + 2 < Data.Count)
                            {
                                var Next = Data[i + 2];
                                isZuiHou = Next.Item2 == 3 || Next.Item2 == 4;
                                if (isZuiHou)
                                    i++;
                            }
                        }
                        else
                        {
                            // Mixed column kinds: the edge is dropped, the circle kept, and the
                            // pair is rechecked. When it was the last pair, the surviving column
                            // is added and the group closes.
                            if (up.Item2 == 4)
                                Data.RemoveAt(i + 1);
                            else
                                Data.RemoveAt(i);
                            i--;
                            down = null;
                            if (i + 1 != Data.Count - 1)
                                continue;
                            up = Data[i + 1];
                        }
                    }
                    else if ((up.Item2 == 3 || up.Item2 == 4) && (down.Item2 == 1 || down.Item2 == 2))
                    {
                        // zhukua_shibie trims the beam to the column. When it refuses, the column
                        // ends the current group and the beam starts the next one.
                        var rst = zhukua_shibie(up, down, WC);
                        if (!rst)
                        {
                            down = null;
                            isZuiHou = true;
                        }
                    }
                    else if ((up.Item2 == 1 || up.Item2 == 2) && (down.Item2 == 3 || down.Item2 == 4))
                    {
                        // When kuazhu_shibie refuses, the group closes after the beam and the
                        // column starts the next one.
                        var rst = kuazhu_shibie(up, down, WC);
                        if (!rst)
                        {
                            down = null;
                            isZuiHou = true;
                        }
                    }
                    else if ((up.Item2 == 1 || up.Item2 == 2) && (down.Item2 == 1 || down.Item2 == 2))
                    {
                        // Two straight beams: a gap along the first edge's direction, from up's
                        // end to down's start, larger than Ents.Max_W splits the group. Otherwise
                        // down is merged into up by extending its edges, then removed, and up is
                        // rechecked against its new neighbour.
                        var Line1 = (List<IdenLine>)up.Item1;
                        var Line2 = (List<IdenLine>)down.Item1;
                        if (Math.Abs(Line1[0].N * (Line1[0].EP - Line2[0].SP)) > Ents.Max_W)
                        {
                            isZuiHou = true;
                            down = null;
                        }
                        else
                        {
                            Data.RemoveAt(i + 1);
                            Line1[0].EP = Line2[0].EP;
                            Line1[1].EP = Line2[1].EP;
                            i--;
                            down = null;
                            if (i + 1 != Data.Count - 1)
                                continue;
                        }

                    }
                    // up always joins the current group. down joins only at the last pair, since
                    // otherwise it becomes the next iteration's up.
                    Tem.Add(up);
                    if (i == Data.Count - 2 && down != null)
                        Tem.Add(down);
                    if (isZuiHou || i == Data.Count - 2)
                    {
                        List.Add(Tem);
                        Tem = new List<Tuple<object, int, double>>();
                    }
                }
            }
            var ListLiang = new List<BeamShape>();
            // Each group is converted separately; groups that yield no shape are skipped.
            List.ForEach(F =>
            {
                var Liang = ShiBie_1(F, Height);
                if (Liang != null)
                    ListLiang.AddRange(Liang);
            });
            return ListLiang;
        }
        private List<BeamShape> ShiBie_1(List<Tuple<object, int, double>> Data, int Height)
        {
            var LiangNew = new BeamShape();
            Snow.Vector2d startPt = new Snow.Vector2d();
            //转换图元数据到构件数据
            if (Data.Count == 1 && (Data[0].Item2 == 3 || Data[0].Item2 == 4))
            {
                return null;
            }
            // Same point building as the second Step1, with these differences: widths always come
            // from the edge spacing, heights from Height, arc beams (kind 2) add no points, and no
            // section text is read here.
            for (int i = 0; i < Data.Count; i++)
            {
                var item = Data[i];
                if (item.Item2 == 3 || item.Item2 == 4)
                {
                    if (i == Data.Count - 1)
                    {
                        if (Data[i - 1].Item2 == 3 || Data[i - 1].Item2 == 4)
                        {
                            var l1 = LiangNew[LiangNew.PointCount - 1];
                            if (l1.C == 0)
                            {
                                var line1_3 = new Snow.Line2d(l1.Point, startPt);
                                if (item.Item2 == 3)
                                {
                                    var pt = line1_3.IntersectPoint(new Snow.Line2d(((IdenLine)item.Item1).SL));

                                    var p = new BeamShape.IPoint(pt.X, pt.Y);
                                    LiangNew.AddPoint(p);
                                }
                            }
                        }
                    }
                    if (i < Data.Count - 1 && Data[i + 1].Item2 != 2 && Data[i + 1].Item2 != 1)
                    {
                        if (!(i != 0 && (Data[i - 1].Item2 == 2 || Data[i - 1].Item2 == 1)))
                        {
                            if (item.Item2 != 4)
                            {
                                var Ls_3 = (IdenLine)item.Item1;
                                var p = new BeamShape.IPoint(Ls_3.SL.MidPoint().X, Ls_3.SL.MidPoint().Y);
                                LiangNew.AddPoint(p);
                            }
                        }
                    }
                }
                else if (item.Item2 == 1)
                {
                    var Ls = (List<IdenLine>)item.Item1;
                    var pt = new Snow.SegmentLine2d(Ls[0].SP, Ls[1].SP).MidPoint();
                    var p = new BeamShape.IPoint(pt.X, pt.Y);
                    startPt = Ls[0].N;
                    var v1 = (Ls[0].SP - Ls[1].SP).Normal();
                    var v2 = startPt.Rotate90();
                    p.W = (short)Math.Abs(v2 * (Ls[0].SP - Ls[1].SP));
                    p.H = (short)Height;
                    var a1 = Math.Acos(v1 * v2);
                    if (double.IsNaN(a1))
                        a1 = 0;
                    if (a1 != 0 && (v2 % (v1) < 0))
                        a1 = -a1;
                    p.A = (float)a1;
                    LiangNew.AddPoint(p);
                    //基准线终点求
                    var pt1 = new Snow.SegmentLine2d(Ls[0].EP, Ls[1].EP).MidPoint();
                    if (i == Data.Count - 1 || (i < Data.Count - 1 && (Data[i + 1].Item2 == 3 || Data[i + 1].Item2 == 4)))
                    {
                        var end = new BeamShape.IPoint(pt1.X, pt1.Y);
                        var v12 = (Ls[1].EP - Ls[0].EP).Normal();
                        a1 = Math.Acos(v12 * v2);
                        if (double.IsNaN(a1))
                            a1 = 0;
                        if (a1 != 0 && (v2 % (v12) < 0))
                            a1 = -a1;
                        end.A = (float)a1;
                        LiangNew.AddPoint(end);
                    }
                }
            }
            // Fewer than two points make no beam.
            if (LiangNew.PointCount < 2)
                return null;
            // A leading column point (W 0) followed by a beam point is moved onto the beam's axis,
            // keeping its distance back and always placed on the side away from the next point.
            // With P1 = (0,0), P2 = (1000,0) and P0 = (-300,50): v1 = (1,0) and |v1 * (P0 - P1)| =
            // 300, so P0 becomes (-300,0).
            if (LiangNew[0].W == 0 && LiangNew[1].W != 0)
            {
                var v1 = (LiangNew[2].Point - LiangNew[1].Point).Normal();
                var v2 = LiangNew[0].Point - LiangNew[1].Point;
                LiangNew[0].Point = LiangNew[1].Point - v1 * Math.Abs(v1 * v2);
            }
            return ShiBie_2(LiangNew);
        }
        /// <summary>
        /// 梁一个识别2
        /// </summary>
        /// <param name="classBeam"></param>
        private List<BeamShape> ShiBie_2(BeamShape classBeam)
        {
            // JiaoDuLiu collects (tag, point index) pairs for section tags found at beam points,
            // in point order. LiangJieMianQu lists the points that received their own section from
            // a KBox match.
            var JiaoDuLiu = new List<Tuple<IdenJM, int>>();
            var LastV = classBeam[0].Point;
            var LiangJieMianQu = new List<int>();
            var list = new List<BeamShape>();
            // For each beam point (W not 0) except the last, a box from it to the next point,
            // sized with l1.W * 0.5, is searched for section text; a match sets that point's W and
            // H.
            for (int i = 0; i < classBeam.PointCount; i++)
            {
                if (classBeam[i].W == 0)
                    continue;
                if (i == classBeam.PointCount - 1)
                {
                    break;
                }
                var l1 = classBeam[i];
                var l2 = classBeam[i + 1];
                var lwj = new KBox(l1.Point, l2.Point, l1.W * 0.5);
                lwj.JieMianBiaoZhu(Ents.JieMianText, TxtEnts);
                if (lwj.XBJM != null)
                {
                    l1.W = (short)lwj.XBJM.W;
                    l1.H = (short)lwj.XBJM.H;
                    LiangJieMianQu.Add(i);
                }
                // Each tag found at a point marks where a new beam name begins.
                var JM = lwj.ShiBieTag(Ents.JieMianText, l1.Point);
                if (JM != null)
                {
                    JiaoDuLiu.Add(new Tuple<IdenJM, int>(JM, i));
                }
            }
            // With no tags, the shape is returned whole.
            if (JiaoDuLiu.Count == 0)
            {
                classBeam.CreatedEvent();
                return new List<BeamShape>() { classBeam };
            }
            // The first tag names the shape from point 0, even if it was found at a later point.
            // Each further tag closes the current beam at its point and starts a new one there, so
            // that point is shared. Tags at points 0 and 3 of a six-point shape give beams 0–3
            // named by the first tag and 3–5 named by the second. Beam points without their own
            // section take the size of the tag in force.
            var newLiang = new BeamShape();
            var item = JiaoDuLiu[0];
            JiaoDuLiu.RemoveAt(0);
            newLiang.BianHao = item.Item1.LName;
            for (int i = 0; i < classBeam.PointCount; i++)
            {
                newLiang.AddPoint(classBeam[i]);
                if (classBeam[i].W > 0)
                {
                    if (LiangJieMianQu.IndexOf(i) < 0)
                    {
                        classBeam[i].W = (short)item.Item1.W;
                        classBeam[i].H = (short)item.Item1.H;
                    }
                    if (JiaoDuLiu.Count > 0 && i == JiaoDuLiu[0].Item2)
                    {
                        item = JiaoDuLiu[0];
                        JiaoDuLiu.RemoveAt(0);
                        newLiang.CreatedEvent();
                        list.Add(newLiang);
                        newLiang = new BeamShape();
                        newLiang.AddPoint(classBeam[i]);
                        newLiang.BianHao = item.Item1.LName;
                        if (LiangJieMianQu.IndexOf(i) < 0)
                        {
                            classBeam[i].W = (short)item.Item1.W;
                            classBeam[i].H = (short)item.Item1.H;
                        }
                    }
                }
                // The last point closes whatever beam is open.
                if (i == classBeam.PointCount - 1)
                {
                    newLiang.CreatedEvent();
                    list.Add(newLiang);
                }
            }
            return list;
        }
        /// <summary>
        /// 识别-独立梁
        /// </summary>
        /// <param name="up"></param>
        /// <param name="down"></param>
        private bool zhukua_shibie(Tuple<object, int, double> up, Tuple<object, int, double> down, double WC)
        {
            // Version of zhukua used by ShiBie that can refuse a join. It returns false when
            // GetPtLen places a hit too far back compared with WC, and the caller then splits the
            // group there; offset is the 1-unit overlap for edge columns.
            double offset = 1;
            if (up.Item2 == 3 && down.Item2 == 1)
            {
                var line1 = (IdenLine)up.Item1;
                var Line2 = (List<IdenLine>)down.Item1;
                var S1p11 = Line2[0].IntersectPt(line1);
                var S1p12 = Line2[1].IntersectPt(line1);
                // The first edge's hit is tested against WC + 1. Only if it fails is the second
                // edge tested, against WC - 1, and only both failing refuses the join. Otherwise
                // both starts move to 1 unit before their hits.
                var l11 = Line2[0].GetPtLen(S1p11, true);
                if (l11 < -1 && Math.Abs(l11) > WC + 1)
                {
                    l11 = Line2[1].GetPtLen(S1p12, true);
                    if (l11 < -1 && Math.Abs(l11) > WC - 1)
                        return false;
                }
                Line2[0].SP = S1p11 + Line2[0].N * -offset;
                Line2[1].SP = S1p12 + Line2[0].N * -offset;
            }
            else if (up.Item2 == 4 && down.Item2 == 1)
            {
                var cir = (ZhuStu)up.Item1;
                var Line2 = (List<IdenLine>)down.Item1;
                var c1 = new Snow.Circle2d(cir.Mpt, cir.Radius);
                var l1 = new Snow.Line2d(Line2[0].SL);
                var l2 = new Snow.Line2d(Line2[1].SL);
                var pts1 = c1.IntersectPoint(l1);
                var pts2 = c1.IntersectPoint(l2);
                // Circular column: each edge needs two hits to be touched. The first edge is
                // trimmed unless its hit fails the same range test as above. A second edge out of
                // range returns false, possibly after the first edge has already been trimmed.
                if (pts1 != null && pts1.Length > 1)
                {
                    var p1 = Math.Abs((pts1[0] - Line2[0].EP) * Line2[0].N) > Math.Abs((pts1[1] - Line2[0].EP) * Line2[0].N) ? pts1[1] : pts1[0];
                    var __l1 = Line2[0].GetPtLen(p1, true);
                    if (__l1 >= -1 || Math.Abs(__l1) <= WC + 1)
                    {
                        Line2[0].SP = p1 - Line2[0].N * dataV;
                    }
                }
                if (pts2 != null && pts2.Length > 1)
                {
                    var p2 = Math.Abs((pts2[0] - Line2[1].EP) * Line2[1].N) > Math.Abs((pts2[1] - Line2[1].EP) * Line2[1].N) ? pts2[1] : pts2[0];
                    var __l1 = Line2[1].GetPtLen(p2, true);
                    if (__l1 < -1 && Math.Abs(__l1) > WC - 1)
                        return false;
                    Line2[1].SP = p2 - Line2[1].N * dataV;
                }
            }
            else if (up.Item2 == 3 && down.Item2 == 2)
            {
                // Arc beams after an edge column: as in zhukua, but a miss or tangent for either
                // arc returns false.
                var Line1 = (IdenLine)up.Item1;
                var Arcs = (List<ArcStu>)down.Item1;
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = (pts[0] - Arc.Line.SP).Length();
                    var len2 = (pts[1] - Arc.Line.SP).Length();
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc.Line.LatelyLen == -1) Arc.SetEndPoint(pt); else Arc.SetStartPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                if (!func(Line1, Arcs[0]))
                    return false;
                if (!func(Line1, Arcs[1]))
                    return false;
            }
            else if (up.Item2 == 4 && down.Item2 == 2)
            {
                var cir = (ZhuStu)up.Item1;
                var Arcs = (List<ArcStu>)down.Item1;
                Func<ArcStu, bool> func = (Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    var pts = c1.IntersectPoint(new Snow.Circle2d(cir.Mpt, cir.Radius));
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = Arc.Line.N * (pts[0] - Arc.Line.SP);
                    var len2 = Arc.Line.N * (pts[1] - Arc.Line.SP);
                    var pt = len1 > len2 ? pts[0] : pts[1];
                    if (Arc.Line.LatelyLen == -1) Arc.SetEndPoint(pt); else Arc.SetStartPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                // Either arc failing refuses the join, and the first arc keeps any change already
                // made.
                if (!func(Arcs[0]))
                    return false;
                if (!func(Arcs[1]))
                    return false;
            }
            return true;
        }
        /// <summary>
        /// 识别-独立梁
        /// </summary>
        /// <param name="up"></param>
        /// <param name="down"></param>
        private bool kuazhu_shibie(Tuple<object, int, double> up, Tuple<object, int, double> down, double WC)
        {
            // Mirror of zhukua_shibie for a beam ending at a column, used by ShiBie. GetPtLen is
            // called with false, and a hit is out of range when the value is above both 1 and WC +
            // 1 (WC - 1 for the second edge).
            int offset = 1;
            if (up.Item2 == 1 && down.Item2 == 3)
            {
                var line1 = (IdenLine)down.Item1;
                var Line2 = (List<IdenLine>)up.Item1;
                var S1p11 = Line2[0].IntersectPt(line1);
                var S1p12 = Line2[1].IntersectPt(line1);
                // The second edge is tested only when the first fails, and both failing refuses
                // the join. Otherwise each end is set 1 unit past its hit.
                var l11 = Line2[0].GetPtLen(S1p11, false);
                if (l11 > 1 && l11 > WC + 1)
                {
                    l11 = Line2[1].GetPtLen(S1p12, false);
                    if (l11 > 1 && l11 > WC - 1)
                        return false;
                }
                Line2[0].EP = S1p11 + Line2[0].N * offset;
                Line2[1].EP = S1p12 + Line2[1].N * offset;
            }
            else if (up.Item2 == 1 && down.Item2 == 4)
            {
                var Line2 = (List<IdenLine>)up.Item1;
                var cir = (ZhuStu)down.Item1;
                var c1 = new Snow.Circle2d(cir.Mpt, cir.Radius);
                var l1 = new Snow.Line2d(Line2[0].SL);
                var l2 = new Snow.Line2d(Line2[1].SL);
                var pts1 = c1.IntersectPoint(l1);
                var pts2 = c1.IntersectPoint(l2);
                if (pts1 != null && pts1.Length > 1)
                {
                    // First edge: the hit nearer its SP along N, plus dataV, becomes its end
                    // unless GetPtLen gives more than WC + 1.
                    var p1 = Math.Abs((pts1[0] - Line2[0].SP) * Line2[0].N) > Math.Abs((pts1[1] - Line2[0].SP) * Line2[0].N) ? pts1[1] : pts1[0];
                    var __l1 = Line2[1].GetPtLen(p1, false);
                    if (__l1 <= 1 || __l1 <= WC + 1)
                    {
                        Line2[0].EP = p1 + Line2[0].N * dataV;
                    }
                }
                // The second edge is trimmed even when the first one was. A single tangent hit
                // here is not used.
                if (pts2 != null && pts2.Length > 1)
                {
                    var p2 = Math.Abs((pts2[0] - Line2[1].SP) * Line2[1].N) > Math.Abs((pts2[1] - Line2[1].SP) * Line2[1].N) ? pts2[1] : pts2[0];
                    var __l1 = Line2[1].GetPtLen(p2, false);
                    // An out-of-range second edge refuses the join even if the first edge was
                    // already trimmed.
                    if (__l1 > 1 && __l1 > WC - 1)
                        return false;
                    Line2[1].EP = p2 + Line2[1].N * dataV;
                }
            }
            else if (up.Item2 == 2 && down.Item2 == 3)
            {
                // Arc beam before an edge column: as in kuazhu, but either arc failing to cut the
                // edge line twice returns false.
                var Arcs = (List<ArcStu>)up.Item1;
                var Line1 = (IdenLine)down.Item1;
                Func<IdenLine, ArcStu, bool> func = (Line, Arc) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc.Mpt, Arc.Radius);
                    Snow.Line2d l2 = new Snow.Line2d(Line.SL);
                    var pts = c1.IntersectPoint(l2);
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = (pts[0] - Arc.Line.EP).Length();
                    var len2 = (pts[1] - Arc.Line.EP).Length();
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc.Line.LatelyLen == -1) Arc.SetStartPoint(pt); else Arc.SetEndPoint(pt);
                    Arc.ResetPoint();
                    return true;
                };
                if (!func(Line1, Arcs[0]))
                    return false;
                if (!func(Line1, Arcs[1]))
                    return false;
            }
            else if (up.Item2 == 2 && down.Item2 == 4)
            {
                // Arc beam before a circular column: as in kuazhu, with the same refusal on a miss
                // or a tangent.
                var Arc = (List<ArcStu>)up.Item1;
                var cir = (ZhuStu)down.Item1;
                Func<ArcStu, bool> func = (Arc1) =>
                {
                    Snow.Circle2d c1 = new Snow.Circle2d(Arc1.Mpt, Arc1.Radius);
                    var pts = c1.IntersectPoint(new Snow.Circle2d(cir.Mpt, cir.Radius));
                    if (pts == null || pts.Length == 1)
                        return false;
                    var len1 = Arc1.Line.N * (pts[0] - Arc1.Line.SP);
                    var len2 = Arc1.Line.N * (pts[1] - Arc1.Line.SP);
                    var pt = len1 > len2 ? pts[1] : pts[0];
                    if (Arc1.Line.LatelyLen == -1) Arc1.SetStartPoint(pt); else Arc1.SetEndPoint(pt);
                    Arc1.ResetPoint();
                    return true;
                };
                if (!func(Arc[0]))
                    return false;
                if (!func(Arc[1]))
                    return false;
            }
            return true;
        }
    }
}
