/*
 * Groups arcs and merges them into closed outlines. ArcClass first splits arcs by shared center.
 * MergeZhu then splits each center group by radius, merges each arc against the other radius
 * bands, removes overlaps and lets ArcGroup assemble ArcHelp outlines; a center with a single
 * radius band yields open outlines from each arc's own lines. MergeLiang pairs arcs into beams by
 * width limits and returns its result through the same list it was given.
 */
using System;
using System.Data;
using System.Linq;
using System.Collections.Generic;

using Snow;

namespace Template
{
	//空间
	public class HuLiangBox
	{
		Line2d sLine;
		Line2d eLine;
	}

	//合并边线辅助类
	public class HuLiang
	{
		public List<ArcStu> MaxArc;
		public List<ArcStu> MinArc;
		public HuLiang()
		{
			MaxArc = new List<ArcStu>();
			MinArc = new List<ArcStu>();
		}

		//获得管线占用空间
		public List<HuLiangBox> GetGongXian(List<MBZhu> listZhus,List<CirZhu> cZhus, double Mw)
		{
			List<HuLiangBox> box = new List<HuLiangBox>();

			return box;
		}

		//局面表标注
		public void JieMianBiaoZhu(List<IdenJM> JMS, List<IdenTxt> Text)
		{

		}
	}

	//圆弧处理类
	public class ArcClass
	{
		//圆弧分组，
		public List<List<ArcStu>> group = new List<List<ArcStu>>();
		public SnowDraw draw = null;
		public ArcClass()
		{
		}
		//初始化
		public ArcClass(List<ArcStu> list)
		{
			// Consumes the list: each pass takes the first arc as seed and moves every arc whose
			// center lies within tolerance 2 of the seed's center into its group; arcs are matched
			// against the seed only.
			while (list.Count > 0)
			{
				List<ArcStu> arcTemp = new List<ArcStu>();
				arcTemp.Add(list[0]);
				ArcStu Arc = list[0];
				list.RemoveAt(0);

				for (int i = 0; i < list.Count; i++)
				{
					if (ECommon.PtSame(Arc.Mpt, list[i].Mpt,2))
					{
						arcTemp.Add(list[i]);
						list.RemoveAt(i--);
					}
				}

				group.Add(arcTemp);
			}
		}

		void removeSame(List<ArcStu> list)
		{
			if (list == null || list.Count < 2) return;
			for (int i = 0; i < list.Count; i++)
			{
				for (int j = i + 1; j < list.Count; j++)
				{
					// Later arcs for which the & operator holds against an earlier one are
					// dropped, and each kept arc then has its points reset.
					if (list[i] & list[j] || list[i] & list[j])
					{
						list.RemoveAt(j--);
					}
				}
				list[i].ResetPoint();
			}
		}

		//将圆弧组变成点，长度必需等于2
		public List<Point2d> ArcToPts(IList<ArcStu> arr)
		{
			// Needs exactly two arcs; the second is reversed so its points continue from the end
			// of the first and the loop closes, as in ArcHelp.Create.
			if (arr == null || arr.Count != 2) return null;
			var Arc1 = arr[0].GetPoint(0);
			var Arc2 = arr[1].GetPoint(0);
			Arc2.Reverse();
			Arc1.AddRange(Arc2);
			return Arc1;
		}

		//圆弧半径分组
		List<List<ArcStu>> groupArc(List<ArcStu> list)
		{
			List<List<ArcStu>> lists = new List<List<ArcStu>>();
			while (list.Count > 0)
			{
				List<ArcStu> arcTemp = new List<ArcStu>();
				arcTemp.Add(list[0]);
				ArcStu Arc = list[0];
				list.RemoveAt(0);
				// Radii are ints and the bounds are strict, so a seed of radius 100 accepts 96 to
				// 104; groups come back ordered by seed radius, largest first, and the input list
				// is emptied.
				int max = Arc.Radius + 5;
				int min = Arc.Radius - 5;
				for (int i = 0; i < list.Count; i++)
				{
					if (list[i].Radius < max&&list[i].Radius>min)
					{
						arcTemp.Add(list[i]);
						list.RemoveAt(i--);
					}
				}
				lists.Add(arcTemp);
			}
			lists = lists.OrderByDescending(F => F[0].Radius).ToList();
			return lists;
		}

		//合并竖条
		public List<ArcHelp> MergeZhu()
		{
			List<ArcHelp> list = new List<ArcHelp>();
			//分组
			List<ArcGroup> LZhus = new List<ArcGroup>();
			for (int i = 0; i < group.Count; i++)
			{
				var lists = groupArc(group[i]);
				// With one radius band there is nothing to pair, so each arc becomes an open
				// ArcHelp from its own lines and the center group is removed from group.
				if (lists.Count < 2) //半径分组至少需要两组
				{
					for (int j = 0; j < lists.Count; j++)
					{
						var CList = lists[j];
						for (int k = 0; k < CList.Count; k++)
						{
							list.Add(new ArcHelp(false, CList[k].GetLines()));
						}
					}
					group.RemoveAt(i--);
					continue; 
				}

				//把直线交点设为顶点
				for (int j = 0; j < lists.Count; j++)
				{
					var CList = lists[j];
					//处理交点
					for (int l = 0; l < lists.Count; l++)
					{
						if (j == l) continue;
						for (int k = 0; k < CList.Count; k++)
						{
							// Each arc is merged against every other radius band before duplicates
							// in its own band are removed.
							CList[k].HeBing(lists[l]);
						}
					}
					removeSame(CList);
				}
				LZhus.Add(new ArcGroup(lists));
			}

			// Open single-band outlines come first in the result, followed by the outlines
			// ArcGroup assembles.
			LZhus.ForEach(F => list.AddRange(F.GroupZhu()));

			return list;
		}

		//合并具有同心圆的竖条
		List<ArcStu> MergeLiangSameRadius(List<ArcStu> listArcLiang)
		{
			int d = 10;
			List<ArcStu> back = new List<ArcStu>();
			while (listArcLiang.Count > 0)
			{
				ArcStu astu = listArcLiang[0];
				List<ArcStu> arcLiang = new List<ArcStu>() { listArcLiang[0] };
				listArcLiang.RemoveAt(0);
				// Members must share the seed's center within 5 and have a radius inside the
				// strict ±10 window, e.g. 91 to 109 for a seed of 100.
				int max = arcLiang[0].Radius + d;
				int min = arcLiang[0].Radius - d;
				//暂时要求j圆心要在圆弧正中，目地：为了半径值超级进
				listArcLiang.ForEach((F) =>
				{
					if (ECommon.PtSame(F.Mpt,astu.Mpt, 5)&& F.Radius < max && F.Radius > min)
						arcLiang.Add(F);
				});

				//只要每组删除相同的圆弧
				for (int t = 0; t < arcLiang.Count; t++)
				{
					for (int k = 0; k < arcLiang.Count; k++)
					{
						if (t == k) continue;
						if (arcLiang[t] & arcLiang[k])
						{
							listArcLiang.Remove(arcLiang[k]);
							arcLiang.RemoveAt(k);
							if (k < t) t--;
							// After a removal the inner scan restarts from the beginning, and t
							// steps back when the removed arc lay before it, so the indices stay
							// aligned.
							k = -1;
						}
					}
				}

				// Kept arcs have IsRemove cleared and leave the input list; the result is sorted
				// by radius, largest first.
				arcLiang.ForEach(F => { F.IsRemove = false; listArcLiang.Remove(F); });
				back.AddRange(arcLiang);
			}
			return back.OrderByDescending(F => F.Radius).ToList();
		}

		//合并梁
		public void MergeLiang(List<ArcStu> listArcLiang, double MaxW, double MinW, Editor edit = null)
		{
			int d = 10;

			//复制圆弧
			List<ArcStu> ListArcLiang = listArcLiang.ToList();
			// The caller's list is emptied here and refilled with the kept arcs, so it serves as
			// both input and output.
			listArcLiang.Clear();

			//一次处理一个圆弧
			while (ListArcLiang.Count > 0)
			{
				ArcStu startArc = ListArcLiang[0];
				ListArcLiang.RemoveAt(0);
				List<ArcStu> findArc = new List<ArcStu>();
				for (int i = 0; i < ListArcLiang.Count; i++)
				{
					if (startArc.GetLiang(ListArcLiang[i], MaxW, MinW))
					{
						findArc.Add(ListArcLiang[i]);
					}
				}

				// A seed with no GetLiang partner is dropped and never reaches the output.
				if (findArc.Count == 0) continue;

				//处理超过2个圆弧的情况
				if (findArc.Count > 1) findArc = findArc.OrderByDescending(F => F.Radius).ToList();


				//保证只有两个圆弧
				while (findArc.Count > 1)
				{
					// Partners are sorted largest first, and all but the smallest are removed from
					// both lists; e.g. partners of radius 300, 250 and 200 leave only 200 as fs.
					ListArcLiang.Remove(findArc[0]);
					findArc.RemoveAt(0);
				}
				ArcStu fs = findArc[0];
				findArc.Add(startArc);
				// Further arcs join when their center is within 5 of the seed's and their radius
				// lies strictly within ±d of either the partner or the seed.
				int max = fs.Radius + d;
				int min = fs.Radius - d;
				int max1 = startArc.Radius + d;
				int min1 = startArc.Radius - d;
				//暂时要求j圆心要在圆弧正中，目地：为了半径值超级进
				ListArcLiang.ForEach((F) =>
				{
					if (ECommon.PtSame(F.Mpt,startArc.Mpt, 5)
					&& (F.Radius < max1 && F.Radius > min1 || F.Radius < max && F.Radius > min))
						findArc.Add(F);
				});

				//只要每组删除相同的圆弧
				for (int i = 0; i < findArc.Count; i++)
				{
					ArcStu a = findArc[i];
					for (int j = 0; j < findArc.Count; j++)
					{
						if (i == j) continue;
						if (a & findArc[j])
						{
							// An arc that overlaps another is flagged; the other arc is dropped
							// when the two radii are within d, and otherwise is flagged too and
							// has its points reset.
							a.IsRemove = true;
							if (a.Radius > findArc[j].Radius - d &&
								a.Radius < findArc[j].Radius + d)
							{
								ListArcLiang.Remove(findArc[j]);
								findArc.RemoveAt(j);
								if (j < i) i--;
								j = -1;
							}
							else
							{
								findArc[j].IsRemove = true;
								findArc[j].ResetPoint();
							}
						}
					}
				}

				findArc.ForEach(F =>
				{
					if (F.IsRemove) ListArcLiang.Remove(F);
				});
				// IsRemove here marks arcs taken into the beam: flagged arcs leave the working
				// list and are the only ones kept in findArc.
				findArc.RemoveAll(F => !F.IsRemove);

				// An arc whose start and end points both match an earlier kept arc within 8 is
				// removed as a repeat.
				for (int i = 0; i < findArc.Count; i++)
				{
					var aStu = findArc[i];
					for (int a = i + 1; a < findArc.Count; a++)
					{
						//后半段与初始圆弧相同需要删除
						if (ECommon.PtSame(aStu.StartPoint, findArc[a].StartPoint,8) &&
							ECommon.PtSame(aStu.EndPoint, findArc[a].EndPoint,8))
						{
							ListArcLiang.Remove(findArc[a]);
							findArc.RemoveAt(a--);
						}
					}
				}

				listArcLiang.AddRange(findArc);
			}
		}
	}

}
