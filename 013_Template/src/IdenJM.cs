/*
 * Turns drawing text labels for openings into objects carrying a width×height size, an optional
 * count in parentheses and an "L"-style name, then ties each label to nearby wall edge lines and
 * cut boxes. Labels come from CEJieMian or Create. BangDingTagLine or IsJiao then set SL and IsS,
 * and JieMianTag_1 or JieMianTag_1_1 read those two fields to find where a cut line meets the
 * bound edge, storing the offset in PxJL. PerfectJM and LiangLiangShiQu fill in missing sizes from
 * labels sharing a name or a row. InPt, V, TH, TW, A and PxJL are inherited from IdenTxt.
 */
using System;
using System.Collections.Generic;										//相当于include
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Snow;
namespace Template
{
	///<summary>
	///识别洞口
	///</summary>
	public class IdenJM : IdenTxt
	{
		///<summary>
		///添加门、窗、漏窗等标签
		///</summary>
		public int H, W, Num;
		public string LName = "";
		/// <summary>
		/// Stays null until BangDingTagLine, IsJiao or tagNoSL assigns it, and JieMianTag_1 takes
		/// null to mean no bound edge.
		/// </summary>
		public SegmentLine2d[] SL = null;
		/// <summary>
		/// True when the bound group matched through its first line; JieMianTag_1 and
		/// JieMianTag_1_1 then use the group's last segment.
		/// </summary>
		public bool IsS = false;
		/// <summary>
		/// For example "1000X2100(2)" gives W=1000, H=2100 and Num=2. The result is null unless a
		/// name was found or both sizes are positive, so a lone count is rejected.
		/// </summary>
		public static IdenJM CEJieMian(DbText txt)
		{
			string str = txt.Text;
			IdenJM jm = new IdenJM();
			if (Regex.IsMatch(str, @"\d+[*Xx×]\d+"))
			{
				var mtc = Regex.Match(str, @"(?<A>\d+)[*Xx×](?<B>\d+)");
				jm.W = Math.Abs(int.Parse(mtc.Groups["A"].Value));
				jm.H = Math.Abs(int.Parse(mtc.Groups["B"].Value));
				// Removing the size keeps its digits and X out of LName. LName is the trimmed
				// remainder, so it still holds any "(n)" count, and only an uppercase L marks a
				// name.
				str = str.Replace(mtc.Value, "");
			}
			if (Regex.IsMatch(str, @"\(\d+\)"))
			{
				var mtc = Regex.Match(str, @"\((?<A>\d+)\)");
				jm.Num = Math.Abs(int.Parse(mtc.Groups["A"].Value));
			}
			if (str.Contains("L"))
			{
				jm.LName = str.Trim();
			}
			if (!string.IsNullOrWhiteSpace(jm.LName) || (jm.W > 0 && jm.H > 0))
			{
				jm.getTxtPt(txt); return jm;
			}
			return null;
		}
		///<summary>
		///获得门洞边线
		///</summary>
		public bool GetJm(IdenJM ej)
		{
			if (!string.IsNullOrEmpty(ej.LName)) return false;
			// Requires nearly parallel directions: a dot product of at least 0.996 is within about
			// 5 degrees.
			if ((V * ej.V) < 0.996) return false;
			//获得插入点处的门洞边线
			Point2d pt = InPt; Point2d ej_in = ej.InPt;
			Vector2d v = pt - ej_in; Vector2d n = v.Normal();
			// If the offset between the two insert points is not nearly perpendicular to V, the
			// text end points InPt+V*TW are compared instead.
			if (Math.Abs(V * n) > 0.1)
			{
				pt = InPt + V * TW; ej_in = ej.InPt + ej.V * ej.TW;
				v = pt - ej_in; n = v.Normal();
				if (Math.Abs(V * n) > 0.1) return false;
			}
			double L3 = V * v;
			// The along-text offset must lie between -50 and TW-100. PxJL is reset to 0 whenever
			// the final distance test fails.
			if (L3 < -50 || L3 > TW - 100) return false;
			PxJL = Math.Abs(v * n);
			if (PxJL < TH + 220) return true;
			PxJL = 0; return false;
		}
		public bool GetJm_1(IdenJM ej)
		{
			if (!string.IsNullOrEmpty(ej.LName)) return false;
			if ((V * ej.V) < 0.996) return false;
			Point2d thisPt = InPt, ejPt = ej.InPt;
			Vector2d v = V, n = v.Rotate90(), nv = ejPt - thisPt;
			// With TH=300 and TW=1500, the other label must be within 90 sideways and between 450
			// and 1860 ahead. PxJL stays set even when the range test below fails.
			if (Math.Abs(n * nv) > TH * 0.3) return false;
			PxJL = v * nv;
			if (PxJL < TW * 0.3 || PxJL > TW + 360) return false;
			return true;
		}
		public void BangDingTagLine(List<IdenLine[]> ListJz)
		{
			List<Tuple<IdenLine[], double, bool>> S = new List<Tuple<IdenLine[], double, bool>>(),
				E = new List<Tuple<IdenLine[], double, bool>>();
			Line2d line = new Line2d(InPt, V), line1 = new Line2d(InPt, V.R());
			double th = TH * 0.5, th1 = TH * 1.3; double a0; SegmentLine2d yanSL; Point2d[] pts; double L0;
			foreach (IdenLine[] vc in ListJz)
			{
				if (vc.Length < 1) continue;
				// Only first or last lines whose N is within 0.05 of perpendicular to V are
				// tested. They are extended by half TH, with a fallback to the line along V.R().
				a0 = line.Vector * vc[0].N;
				if (Math.Abs(a0) <= 0.05)
				{
					yanSL = ECommon.YanPt(vc[0].SL, th); pts = yanSL.IntersectPoint(line);
					// A first line whose extension misses both lines skips the whole group, so its
					// last line is never tested.
					if (pts == null) pts = yanSL.IntersectPoint(line1); if (pts == null) continue;
					L0 = (pts[0] - InPt).Length();
					// A hit within 1.3*TH of the text start goes to S and one near the text end
					// goes to E. Continue stops a group from being added twice.
					if (L0 < th1) { S.Add(new Tuple<IdenLine[], double, bool>(vc, L0, true)); continue; }
					Point2d P = InPt + V * TW;
					L0 = (pts[0] - P).Length(); if (L0 < th1) { E.Add(new Tuple<IdenLine[], double, bool>(vc, L0, true)); continue; }
				}
				a0 = Math.Abs(line.Vector * vc.Last().N);
				if (a0 <= 0.05)
				{
					yanSL = ECommon.YanPt(vc.Last().SL, th); pts = yanSL.IntersectPoint(line);
					if (pts == null) pts = yanSL.IntersectPoint(line1); if (pts == null) continue;
					L0 = (pts[0] - InPt).Length();
					if (L0 < th1) { S.Add(new Tuple<IdenLine[], double, bool>(vc, L0, false)); continue; }
					Point2d P = InPt + V * TW;
					L0 = (pts[0] - P).Length(); if (L0 < th1) { E.Add(new Tuple<IdenLine[], double, bool>(vc, L0, false)); continue; }
				}
			}
			if (S.Count == 0 && E.Count == 0) return;
			Tuple<IdenLine[], double, bool> fit = null;
			// Any start match beats every end match, whatever the distance. Within a list the
			// nearest wins.
			if (S.Count > 0)
			{
				S = S.OrderBy(F => F.Item2).ToList(); fit = S[0];
			}
			if (fit == null && E.Count > 0)
			{
				E = E.OrderBy(F => F.Item2).ToList(); fit = E[0];
			}
			// Removing the group lets no later label claim it, so the order of calls across labels
			// decides ownership.
			ListJz.Remove(fit.Item1);
			IsS = fit.Item3;
			SL = fit.Item1.Select(F => F.SL).ToArray();
		}
		public bool IsJiao(IdenLine[] sl)
		{
			Line2d line = new Line2d(InPt, V), line1 = new Line2d(InPt, V.R());
			if (sl.Length < 1) return false;
			var a0 = line.Vector * sl[0].N;
			if (Math.Abs(a0) <= 0.05)
			{
				var yanSL = ECommon.YanPt(sl[0].SL, TH * 0.5); var pts = yanSL.IntersectPoint(line);
				if (pts == null) pts = yanSL.IntersectPoint(line1); if (pts == null) return false;
				var L0 = (pts[0] - InPt).Length();
				// When a0 is negative, the allowed reach grows by the full text width TW.
				if (L0 < TH + (a0 < 0 ? TW : 0))
				{
					IsS = true; SL = sl.Select(F => F.SL).ToArray(); return true;
				}
			}
			a0 = Math.Abs(line.Vector * sl.Last().N);
			if (a0 <= 0.05)
			{
				var yanSL = ECommon.YanPt(sl.Last().SL, 15);
				var pts = yanSL.IntersectPoint(line);
				if (pts == null) pts = yanSL.IntersectPoint(line1);
				if (pts == null) return false;
				var L0 = (pts[0] - InPt).Length();
				// A last-line match sets SL but leaves IsS as it was.
				if (L0 < TH * 0.7)
				{
					SL = sl.Select(F => F.SL).ToArray(); return true;
				}
				var P = InPt + V * TW;
				L0 = (pts[0] - P).Length();
				if (L0 < TH * 0.7)
				{
					SL = sl.Select(F => F.SL).ToArray(); return true;
				}
			}
			return false;
		}
		public void PerfectJM(List<IdenJM> JM, List<IdenJM> LLData)
		{
			// Only labels missing a size are completed. Same-named labels are sorted tallest first
			// and the tallest one serves as the source.
			if (H > 0 && W > 0) return;
			var fy = JM.Where(F => ECommon.LSame(F.LName, LName)).OrderByDescending(F => F.H).ToList();
			if (fy[0].W < 51 && fy[0].W < 51) { fy[0].perfectLL(fy, LLData); }
			// If the tallest still lacks a size above 50, nothing is copied. Otherwise every
			// member with W or H of 50 or less takes its size.
			if (fy[0].H < 51 || fy[0].W < 51) return;
			foreach (var s in fy)
			{
				if (s.W > 50 && s.H > 50) continue;
				s.W = fy[0].W; s.H = fy[0].H;
			}
		}
		void perfectLL(List<IdenJM> JM, List<IdenJM> LLData)
		{
			if (LLData == null || LLData.Count == 0) return;
			foreach (var s in LLData)
			{
				// The first LLData entry with both sizes and an exactly equal name fills this
				// label and the whole group, then the search stops.
				if (s.H == 0 || s.W == 0 || s.LName != LName) continue;
				this.W = s.W; this.H = s.H;
				foreach (var w in JM) { w.W = s.W; w.H = s.H; }
				return;
			}
		}
		///<summary>
		///识别两两式门窗
		///</summary>
		public static List<IdenJM> LiangLiangShiQu(object obj)
		{
			Editor draw = (Editor)obj; draw.ClearSeleEntityS();
			var pmtr = draw.SelectEntityS("请选择对象", e => { if (e is DbText) return true; if (e is DbMText) return true; return false; });
			if (pmtr.Status != PromptStatus.OK) return null; var dd = new List<IdenJM>();
			foreach (var d0 in pmtr.Value)
			{
				IdenJM d1 = null;
				if (d0 is DbText) d1 = IdenJM.CEJieMian((DbText)d0);
				else
				{
					// Multi-line text becomes a temporary DbText so that one parser handles both
					// kinds.
					var m = (DbMText)d0; d1 = IdenJM.CEJieMian(new DbText { Point = m.Pt, Text = m.GetText(), Alignment = m.alignment, Angle = m.oblique });
				}
				if (d1 != null) dd.Add(d1);
			}
			draw.ClearSeleEntityS();
			if (dd.Count < 2) return null;
			// ss holds name-only labels and dd0 holds size-only labels. Each name claims the first
			// unclaimed size on its row, and a size is removed once used, so it serves one name
			// only.
			var ss = dd.Where(F => F.H == 0 && F.W == 0).ToList();
			if (ss.Count < 1) return null;
			var dd0 = dd.Where(F => F.LName == "").ToList();
			if (dd0.Count < 1) return null;
			List<IdenJM> nn = new List<IdenJM>();
			foreach (var s in ss)
			{
				for (int i = 0; i < dd0.Count; i++)
				{
					if (s.Match(dd0[i]))
					{
						nn.Add(s);
						dd0.RemoveAt(i);
						break;
					}
				}
			}
			return nn;
		}
		public static IdenJM Create(string text)
		{
			IdenJM jm = null;
			// Requires 3–4 digit sizes. Names here match l or L, and no position is taken, unlike
			// in CEJieMian.
			if (Regex.IsMatch(text, @"\d{3,4}[*Xx×]\d{3,4}"))
			{
				jm = new IdenJM();
				var mtc = Regex.Match(text, @"(?<A>\d+)[*Xx×](?<B>\d+)");
				jm.W = Math.Abs(int.Parse(mtc.Groups["A"].Value));
				jm.H = Math.Abs(int.Parse(mtc.Groups["B"].Value));
				text = text.Replace(mtc.Value, "");
			}
			if (Regex.IsMatch(text, "[lL]"))
			{
				if (jm == null) jm = new IdenJM();
				jm.LName = text.Trim();
			}
			return jm;
		}
		bool Match(IdenJM txt)
		{
			if (Math.Abs(V * txt.V) < 0.996) return false;
			// Rows are compared by raw Y, so only labels laid out horizontally pair up. On a match
			// the other label's size is copied into this one.
			if (Math.Abs(InPt.Y - txt.InPt.Y) > TH) return false;
			W = txt.W; H = txt.H;
			return true;
		}
		public string ToLLStr()
		{
			// For example, this gives "LL1 900X1200".
			return LName + " " + W + "X" + H;
		}

		object tagNoSL(KBox k)
		{
			if (!LName.ToLower().StartsWith("ll")) return null;
			var a0 = V * k.N;
			// V must be nearly parallel or antiparallel to k.N. When it is antiparallel, measuring
			// starts at k.Ep in the reversed direction.
			if (Math.Abs(a0) < 0.996) return null;
			var yanSp = k.Sp; var yv = k.N;
			if (a0 < 0) { yanSp = k.Ep; yv = yv.R(); }
			var v = InPt - yanSp;
			var yanL = (k.Ep - k.Sp) * k.N;
			var L0 = yv * v; if (L0 < 0 || L0 > yanL) return null;
			var ln = new Line2d(yanSp, yv);
			yv = yv.Rotate90();
			L0 = yv * v;
			// Rejects labels more than 2*TH sideways beyond the box width k.W.
			if (Math.Abs(L0) - k.W > TH * 2) return null;
			var ln1 = new Line2d(InPt, yv);
			// A zero-length segment at InPt marks the no-edge case, and JieMianTag_1_1 recognises
			// it. The return value is InPt projected onto the box's axis line.
			SL = new SegmentLine2d[] { new SegmentLine2d(InPt, InPt) };
			return ln.IntersectPoint(ln1);
		}
		///<summary>
		///为有界面线的房间标注门窗信息
		///<para>当切割边线与墙体垂直时，标注能够找到门窗信息</para>
		///</summary>
		public bool JieMianTag_1(KBox k, Point2d kpt, Vector2d vn)
		{
			if (string.IsNullOrWhiteSpace(LName)) return false;
			object sPt = null;
			if (SL == null)//没有边线垂直于墙体
			{
				sPt = tagNoSL(k);
				if (sPt == null) return false;
			}
			else
			{
				// The chosen segment is extended by 20 and intersected with both cut sides from
				// k.ToSL(0).
				var yvline = IsS ? SL[SL.Length - 1] : SL[0];
				var yanSL = ECommon.YanPt(yvline, 20d);
				var dtSL = k.ToSL(0);
				var pts = ECommon.IntersectPt(yanSL, dtSL[0], 0.999);
				var pts1 = ECommon.IntersectPt(yanSL, dtSL[1], 0.999);
				if (pts == null && pts1 == null) return false;
				// When both sides are hit, at least one hit must lie within 5 of an end of the
				// edge segment.
				if (pts != null && pts1 != null && !ECommon.PtSame(yvline.StartPoint, (Point2d)pts, 5) &&
						!ECommon.PtSame(yvline.StartPoint, (Point2d)pts1, 5) && !ECommon.PtSame(yvline.EndPoint, (Point2d)pts, 5) &&
						!ECommon.PtSame(yvline.EndPoint, (Point2d)pts1, 5)) return false;
				double L0 = yanSL.Length(), L1 = -1, L2 = -1;
				Func<object, double> vw = P =>
				{
					if (P == null) return -1;
					var P0 = Math.Min(((Point2d)P - yanSL.StartPoint).Length(), ((Point2d)P - yanSL.EndPoint).Length());
					if (P0 < L0 * 0.4) return P0; return -1;
				};
				L1 = vw(pts); L2 = vw(pts1);
				if (L1 > -1) sPt = pts;
				// Both sides are checked: a cut within 40% of the extended line's length of either
				// end counts, and when both qualify the nearer cut wins.
				if (L2 > -1) { if (sPt == null || L2 < L1) sPt = pts1; }
				if (sPt == null) return false;
			}
			// The signed offset of the cut point from kpt along vn.
			PxJL = ((Point2d)sPt - kpt) * vn;
			return true;
		}
		/// <summary>
		/// 检查边线是否与切割线相交
		/// </summary>
		/// <param name="k"></param>
		/// <returns></returns>
		public bool JieMianTag_1_1(KBox k)
		{
			// The zero-length marker from tagNoSL counts as a crossing. Otherwise the infinite
			// line through the chosen segment is tested, so SL must already be set.
			if (SL.Length == 1 && ECommon.PtSame(SL[0].StartPoint, SL[0].EndPoint, 1)) return true;
			var yvLn = new Line2d(IsS ? SL[SL.Length - 1] : SL[0]);
			var ydtSLs = k.ToSL(0);
			var pts = ydtSLs[0].IntersectPoint(yvLn);
			var pts1 = ydtSLs[1].IntersectPoint(yvLn);
			return pts != null || pts1 != null;
		}
		/// <summary>
		/// 复制自身
		/// </summary>
		/// <returns></returns>
		public IdenJM Copy()
		{
			// SL and IsS are not carried over, so a copy has no bound edge until it is bound
			// again.
			return new IdenJM()
			{
				A = this.A, TH = this.TH, TW = this.TW, PxJL = this.PxJL, InPt = this.InPt,
				H = this.H, W = this.W, Num = this.Num, LName = this.LName,
			};
		}
		///<summary>
		///绘制出洞口
		///</summary>
		public void Draw(Editor draw)
		{
			if (SL != null)
			{
				// Only the first segment of SL is drawn, as a magenta polyline of width 50.
				DbPolyline pl = new DbPolyline(new Point2d[] { SL[0].StartPoint, SL[0].EndPoint }, 50, false);
				pl.color = System.Drawing.Color.Magenta; draw.AddEntity(pl);
			}
			draw.AddEntity(new DbText(InPt.To3d(),
				(!String.IsNullOrEmpty(LName) ? LName + "  " : "") + W + "X" + H, TH, 0, A, 0.7));
		}
		public void Draw(SnowDraw draw)
		{
			// Unnamed labels draw nothing here.
			if (LName != "") draw.AddEntity(new DbText(InPt.To3d(),
				LName + "  " + W + "X" + H, TH, 0, A, 0.7));
		}
	}
}
