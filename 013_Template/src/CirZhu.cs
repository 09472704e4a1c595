/*
 * Defines a circular column template as a drawable, editable entity. Its center and radius live in
 * a ZhuStu, and PS is the polygon rebuilt from it after changes to radius, center, transform or
 * file load, so drawing, bounds, edges and containment tests all work on that polygon. Grips move
 * the center or resize the column through four quadrant points. CalcMian must run before
 * SuanShiHeBing, which builds the area and volume formula text that ToLiaoBiao writes as one
 * material-table row. CalcPartLine cuts the outline by lines into two MBZhu pieces.
 */
using System;
using System.Data;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

using Snow;
using System.ComponentModel;

namespace Template
{
	/// <summary>
	/// 圆柱模板
	/// </summary>
	public class CirZhu : Entity
	{
		public List<Point2d> PS = null;
		[Browsable(false)]
		public Bound2d Bound { get { return new Bound2d(PS); } }
		public Polygon Area { get { return new Polygon(PS.ToArray()); } }
		public List<EBian> listMian = null;

		private ZhuStu Cir;

		/// <summary>
		/// Setting MPt changes only Cir, so callers rebuild PS afterwards, as MoveGripPoints and
		/// Transform do.
		/// </summary>
		[Browsable(false)]
		//中心点
		public Point2d MPt
		{
			get { return Cir.Mpt; }
			set { Cir.Mpt = value; }
		}

		double gaoDu = 0;
		string bianGao = null;
		string beizhu = "";
		string tiji = "";
		string mianji = "";
		public bool IsPrint = false;

		[Category("模板信息"), DisplayName("半径(mm)")]
		public double Radius
		{
			get { return Cir.Radius; }
			// The value passes through ECommon._1 before it is stored, and PS is rebuilt at once
			// so the polygon follows the new radius.
			set { Cir.Radius = ECommon._1(value); PS = Cir.GetPoint(); }
		}

		[Category("模板信息"), DisplayName("计算式")
		, Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
		public string MianJi { get { return mianji; } set { mianji = value; } }
		[Category("模板信息"), DisplayName("砼计算式(m3)")]
		public string TiJi { get { return tiji; } set { tiji = value; } }

		[DisplayName("高度(mm)"), Category("模板信息")]
		public double GaoDu { get { return gaoDu; } set { gaoDu = value; } }

		double biaoGao = 0;
		[Category("模板信息"), DisplayName("相对高差(mm)")]
		public double BiaoGao { get { return biaoGao; } set { biaoGao = value; } }


		[DisplayName("编号"), Category("模板信息")]
		public string BianHao { get { return bianGao; } set { bianGao = value; } }
		[DisplayName("备注"), Category("模板信息")
		, Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
		public string BeiZhu { get { return beizhu; } set { beizhu = value; } }

		public CirZhu()
		{

		}

		public CirZhu(ZhuStu stu, string bianH, double zhuG)
		{
			color = Color.Magenta;
			Cir = stu;
			BianHao = bianH;
			gaoDu = zhuG;
			PS = stu.GetPoint();
		}

		public override void Draw(Geometry e)
		{
			// The fill is XOR-drawn, the outline is added only in print mode, and the number label
			// is drawn last in yellow.
			e.SetMode(Geometry.DrawMode.XOR);
			e.FillPolyline(PS);

			// Registers the number as editable text tagged "BH", which ReceiveInput matches when
			// the edited text comes back.
			e.EditText(new object[] { "BH", BianHao });

			if (IsPrint)
			{
				e.SetMode(Geometry.DrawMode.IMPLIED);
				e.DrawPolyline(PS, 2, true);
			}

			e.SetColor(Color.Yellow);
			e.DrawString(BianHao, MPt.To3d(), 180, 0, 0.7, 5);
		}

		public override bool ReceiveInput(string txt, object data)
		{
			string d = (string)((object[])data)[0];
			switch (d)
			{
				case "BH":
					{
						// Input is trimmed first, so " ? " also clears the number; other tags are
						// ignored and the method still returns true.
						txt = txt.Trim();
						if (txt == "?") txt = "";
						BianHao = txt;
						break;
					}
			}
			return true;
		}

		public override void GetGripPoints(List<Grip> grips)
		{
			// Grip data carries a tag and an index: "ZMPT" for the center, and "ZBMPT" with 1 to 4
			// for the left, right, bottom and top points one radius away.
			grips.Add(new Grip(this, MPt.To3d(), new object[] { "ZMPT", 0 }));

			grips.Add(new Grip(this, new Point3d(MPt.X - Radius, MPt.Y, 0), new object[] { "ZBMPT", 1 }));
			grips.Add(new Grip(this, new Point3d(MPt.X + Radius, MPt.Y, 0), new object[] { "ZBMPT", 2 }));
			grips.Add(new Grip(this, new Point3d(MPt.X, MPt.Y - Radius, 0), new object[] { "ZBMPT", 3 }));
			grips.Add(new Grip(this, new Point3d(MPt.X, MPt.Y + Radius, 0), new object[] { "ZBMPT", 4 }));
		}

		public override void MoveGripPoints(Grip g, Vector3d offset)
		{
			object[] objArr = (object[])g.Data;
			if ((string)objArr[0] == "ZMPT")
			{
				MPt += offset.To2d();
			}
			else if ((string)objArr[0] == "ZBMPT")
			{
				// The grabbed quadrant point is rebuilt and shifted by the offset, and its
				// distance to the center becomes the new radius; e.g. center (0,0), radius 100,
				// grip 2 at (100,0) moved by (20,30) gives (120,30) and a radius of about 123.7
				// before ECommon._1.
				int num = (int)objArr[1];
				Point3d mpt = MPt.To3d();
				if (num == 1)
				{
					mpt.X -= Radius;
				}
				if (num == 2)
				{
					mpt.X += Radius;
				}
				if (num == 3)
				{
					mpt.Y -= Radius;
				}
				if (num == 4)
				{
					mpt.Y += Radius;
				}
				mpt += offset;
				Radius = (mpt - MPt.To3d()).Length();
			}
			// Needed for center moves, because the MPt setter leaves PS unchanged.
			PS = Cir.GetPoint();
		}

		public override bool DoubleClickEdit()
		{
			ShowTxt f = new ShowTxt(this);
			var d = f.ShowDialog();
			if (d == DialogResult.OK)
			{
				// MianJi, TiJi and BeiZhu are copied as typed; the dialog is disposed whether or
				// not OK was chosen, and true is always returned.
				mianji = f.MianJi;
				TiJi = f.TiJi;
				BeiZhu = f.BeiZhu;
				// A field is assigned only when its text parses, so bad input keeps its old value.
				double result = BiaoGao;
				if (double.TryParse(f.BiaoGao, out result))
					BiaoGao = result;
				result = GaoDu;
				if (double.TryParse(f.GaoDu, out result))
					GaoDu = result;
			}
			f.Dispose();
			return true;
		}

		public override void ReadFiele(SnowFile f)
		{
			base.ReadFiele(f);
			// Version 0 stores the text fields with ReadString, later versions with ReadText;
			// WriteFiele always writes version 1, so the field order here must match it.
			int v = f.ReadInt16();

			Cir = ZhuStu.ReadFile(f);

			gaoDu = f.ReadDouble();
			biaoGao = f.ReadDouble();

			if (v == 0)
			{
				bianGao = f.ReadString();
				tiji = f.ReadString();
				mianji = f.ReadString();
				beizhu = f.ReadString();
			}
			else
			{
				bianGao = f.ReadText();
				tiji = f.ReadText();
				mianji = f.ReadText();
				beizhu = f.ReadText();
			}

			// PS is not stored in the file; it is rebuilt from the loaded circle.
			PS = Cir.GetPoint();
		}

		public override void WriteFiele(SnowFile f)
		{
			base.WriteFiele(f);
			f.WriteInt16(1);
			Cir.WriteFile(f);

			f.WriteDouble(gaoDu);
			f.WriteDouble(biaoGao);

			f.WriteText(bianGao);
			f.WriteText(tiji);
			f.WriteText(mianji);
			f.WriteText(beizhu);
		}

		public override void Transform(Matrax3d m)
		{
			// Only the center passes through the matrix; the radius is left unchanged.
			MPt = MPt.Transform(m);
			PS = Cir.GetPoint();
		}

		public List<SegmentLine2d> LineS()
		{
			List<SegmentLine2d> L = new List<SegmentLine2d>();
			// Each point joins the next and the last wraps to the first, so n points give n
			// closed-ring segments; an empty PS gives an empty list.
			for (int i = 0; i < PS.Count; i++)
			{
				var p1 = i == PS.Count - 1 ? PS[0] : PS[i + 1];
				L.Add(new SegmentLine2d(PS[i], p1));
			}
			return L;
		}

		public List<PLine> PLineS()
		{
			List<PLine> L = new List<PLine>();
			for (int i = 0; i < PS.Count; i++)
			{
				var p1 = i == PS.Count - 1 ? PS[0] : PS[i + 1];
				L.Add(new PLine(PS[i], p1));
			}
			return L;
		}

		public bool isInZhu(Point2d Sp, object Ep = null)
		{
			DbPolyline db = new DbPolyline(PS, 1, true);
			// Classify codes 1 and 2 count as a hit; the optional end point, cast to Point2d, is
			// tried only when the start point misses.
			int index = db.Classify(Sp);
			if (index == 2 || index == 1) return true;
			else
			{
				if (Ep != null)
				{
					index = db.Classify((Point2d)Ep);
					if (index == 2 || index == 1) return true;
				}
				return false;
			}
		}

		//计算面积，不需要清空
		public void CalcMian()
		{
			// The list is replaced on every call, so repeated calls do not accumulate; each edge
			// becomes one EBian with BiaoGao and the negated height.
			listMian = new List<EBian>();
			//边框数据
			List<SegmentLine2d> L = LineS();
			L.ForEach((F) =>
			{
				listMian.Add(new EBian(F, BiaoGao, -GaoDu, 0, true));
			});
		}

		/// <summary>
		/// 按线切分模板
		/// </summary>
		/// <param name="Lines"></param>
		/// <param name="box"></param>
		/// <returns></returns>
		public List<Entity> CalcPartLine(List<PLine> Lines, Bound2d box)
		{
			// Returns null when the bounds don't overlap, when no line reaches the outline, or
			// when PartLine finds nothing.
			if (!ECommon.IntersectBound(Bound, box)) return null;
			// The Column collects the working edges: the outline of the MBZhu copy first, then
			// cutting lines that lie wholly inside it or whose bounds touch an outline edge.
			Column col = new Column();
			//模板
			MBZhu mbZhu = ToMbZhu();
			//模板区域
			List<PLine> cirLine = ECommon.PtsToSL(mbZhu.Area).Select(F =>
			{
				col.AddLine(F.StartPoint, F.EndPoint);
				return new PLine(F.StartPoint, F.EndPoint);
			}).ToList();

			List<PLine> zLine = new List<PLine>(); ;

			bool isFind = true;
			foreach (PLine P in Lines)
			{
				if (zLine.IndexOf(P) > -1) continue;
				//整条都在板内
				if (mbZhu.Area.PointInPolygon(P.Sp) != 0 &&
					mbZhu.Area.PointInPolygon(P.Ep) != 0)
				{
					col.AddLine(P.Sp, P.Ep);
					continue;
				}
				foreach (PLine L in cirLine)
				{
                    // A crossing line is added once for each outline edge whose bound it meets,
                    // and only such lines clear isFind; lines wholly inside do not.
                    if (!P.Bound.Intersect(L.Bound)) continue;
                    col.AddLine(P.Sp, P.Ep);
					isFind = false;
				}
			}

			if (isFind)
			{
				return null;
			}

			col.RemoveLower();
			col.RemoveSame(null);
			// After pruning, the Column is rebuilt from copies of the remaining lines, so its
			// points and lines are regenerated from scratch before PartLine.
			List<NLine> linsClon = col.Lines.ToList();
			col.Lines = new List<NLine>();
			col.Points = new List<NPoint>();

			foreach (NLine Lc in linsClon) col.AddLine(Lc.SP.Point, Lc.EP.Point);

			var cl = col.PartLine(mbZhu.Area);
			if (cl == null) return null;
			//新的模板
			PolygonList picksNew = new PolygonList() { new Polygon(cl.MergePoint(cl.Lines, null).ToArray()) };

			// The piece found by PartLine becomes a new MBZhu, and the original keeps the first
			// polygon of its area minus that piece; both are returned, the new piece first.
			MBZhu mbZhuNew = (MBZhu)mbZhu.Copy();

			PolygonList picks = new PolygonList() { mbZhu.Area };
			picks -= picksNew;
			mbZhu.Area = picks[0];
			mbZhuNew.Area = picksNew[0];

			return new List<Entity> { mbZhuNew, mbZhu };
		}

		public MBZhu ToMbZhu()
		{
			// Copies layer, number, level offset, remark, height and color; the formula strings
			// are not carried over.
			return new MBZhu(new Polygon(PS.ToArray()), GaoDu)
			{
				Layer = Layer,
				BianHao = BianHao,

				BiaoGao = BiaoGao,
				BeiZhu = BeiZhu,
				GaoDu = GaoDu,
				color = color
			};
		}

		//处理数据用于合并边线
		public void SuanShiHeBing()
		{
			// Depends on CalcMian having filled listMian; otherwise nothing changes.
			if (listMian == null) return;
			double rMian = YunSuan.YsMian(Cir.Radius);
			double zhiGao = YunSuan.YsMian(GaoDu + BiaoGao);
			// Formulas are kept as text: with rMian 0.4 and zhiGao 3, mianji becomes "0.8*3.14*3"
			// and tiji becomes "3.14*0.4*0.4*3".
			mianji = rMian * 2 + "*" + 3.14 + "*" + zhiGao;
			tiji = 3.14 + "*" + rMian + "*" + rMian + "*" + zhiGao;

			List<EBian> allBs = new List<EBian>();
			listMian.ForEach((F) =>
			{
				allBs.AddRange(F.GetBs());
			});
			//只保留圆形边线
			allBs.RemoveAll(F => !F.isCir);
			var ys = EBian.GetYunSuns(allBs);
			// Each entry is taken off the front before merging, so HeBing sees only the entries
			// after it, and every result is appended to mianji.
			while (ys.Count > 0)
			{
				YunSuan t = ys[0];
				ys.RemoveAt(0);
				mianji += t.HeBing(ys);
			}

		}
		//写入料表
		public void ToLiaoBiao(DataTable dt)
		{
			// Columns 0 to 4 take the type label, number, area formula, concrete formula and
			// remark; no row is written when the area formula is blank.
			if (string.IsNullOrWhiteSpace(mianji)) return;
			DataRow dr = dt.NewRow();
			dr[0] = "圆柱";
			dr[1] = BianHao;
			dr[2] = MianJi;//面积计算式
			dr[3] = TiJi;
			dr[4] = BeiZhu + "圆柱";
			dt.Rows.Add(dr);
		}
	}
}
