/*
 * Lets the user pick drawing entities or points through the base class's selection and prompt
 * helpers, and turns the picks into plain values. These values are sorted layer names, text
 * strings, rebar specifications and measured distances or angles. Both text pickers store the
 * picked entity in the shared currentEntity field, so it holds the last text picked. The rebar
 * pickers build on the single-text picker and fall back to a typed prompt when nothing usable is
 * picked. The point and distance methods prompt after each pick through PlayFile.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		#region 选择实体上的图层名
		/// <summary>
		/// 选择实体上的图层名
		/// </summary>
		/// <param name="entity">图元类型</param>
		/// <param name="original">原有的图层名，用逗号分隔，一并加入结果</param>
		/// <returns></returns>
		public string[] GetLayerName(string entity, string original)
		{
			// The entity type is passed as the selection filter.
			SelectionSet m = (SelectionSet)InvokeSelectionMethod(entity, "");
			int count = GetSelectionCount(m);
			string[] layername = null;
			// When nothing is selected the result stays null, even if original names were given.
			if (count > 0)
			{
				// A HashSet merges duplicates, so a layer that is both listed in original and
				// picked appears once.
				HashSet<string> set = new HashSet<string>();
				bool screen = !(original is null) && IsStringDifferent(original, "");
				if (screen)
				{
					string[] original2 = (string[])SplitText(original, new char[] { ',' });
					int len = original2.Length;
					for (int i = 0; i < len; i++)
					{
						set.Add(original2[i]);
					}
				}
				for (int i = 0; i < count; i++)
				{
					set.Add(GetEntityLayer(GetSelectionItem(m, i)).ToString());
				}
				int count2 = GetSetCount(set);
				string[] setArr = new string[count2];
				CopySetTo(set, setArr);
				// Sorting keeps the order stable, because the HashSet order is not defined.
				Array.Sort(setArr);
				layername = setArr;
			}
			return layername;
		}

		public string[] GetLayerName()
		{
			// Unlike the overload above, this applies no entity filter and merges in no existing
			// names.
			SelectionSet m = CreateSelectionSet();  //选择实体
			int count = GetSelectionCount(m);  //获取选中实体的个数
			bool screen = count > 0;
			string[] layername = null;  //在定义的数组中存放得到的图层名
			if (screen) //如果选中数>0则对选中对象进行处理
			{
				HashSet<string> set = new HashSet<string>();
				for (int i = 0; i < count; i++)
				{
					set.Add(GetEntityLayer(GetSelectionItem(m, i)).ToString());
				}
				int count2 = GetSetCount(set);
				string[] setArr = new string[count2];
				CopySetTo(set, setArr);
				Array.Sort(setArr);
				layername = setArr;
			}
			return layername;
		}
		#endregion

		#region 选择文字
		/// <summary>
		/// 选择文字
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		public string PickText(string info, int sqhwzys = -1)
		{
			string str;
			try
			{
				// Any failure here, including no pick, falls through to the catch, so the method
				// returns an empty string rather than throwing.
				currentEntity = (Entity)GetEntityByName(info);
				// The default of -1 leaves the entity colour unchanged.
				if (sqhwzys >= 0)
				{
					SetEntityColor(currentEntity, sqhwzys);
				}
				PlayFile("");
				str = (string)GetTextString(currentEntity);
			}
			catch
			{
				PlayFile("\n错误：没有选择文字。");
				str = "";
			}
			return str;
		}
		#endregion

		#region 选择文字并修改颜色,可多选
		/// <summary>
		/// 选择文字
		/// </summary>
		/// <param name="color"></param>
		/// <returns></returns>
		public string[] PickText(int color)
		{
			// Empty filter arguments leave the selection unfiltered, so every picked entity is
			// read as text.
			SelectionSet m = (SelectionSet)InvokeSelectionMethod("", "");
			PlayFile("");
			int nCount = GetSelectionCount(m);
			// The array is sized to the selection, so an empty pick returns an empty array, not
			// null.
			string[] str = new string[nCount];
			int i = 0;
			bool b1 = i < nCount;
			while (b1)
			{
				currentEntity = (Entity)GetSelectionItem(m, i);
				str[i] = (string)TrimText(GetTextString(currentEntity));
				// Each entity is recoloured right after its text is read, and currentEntity ends
				// as the last item.
				SetEntityColor(GetSelectionItem(m, i), color); i++;
				b1 = i < nCount;
			}
			return str;
		}
		#endregion

		#region 选择钢筋，钢筋中需要保留的信息
		/// <summary>
		/// 选择钢筋
		/// </summary>
		/// <param name="info"></param>
		/// <param name="wzmpj"></param>
		/// <returns></returns>
		public string PickReinforcingBars(string info, string wzmpj)
		{
			Match num;
			string str = "", s1, s3;
			s1 = PickText(info, GlobalSetup.sqhwzys);
			// An empty string means PickText failed or the text was blank, so the user is asked to
			// type the value instead.
			bool b1 = !IsStringEmpty(s1);
			if (b1)
			{
				// Placeholders are replaced before matching, so the pattern sees the expanded
				// text.
				s1 = ReplacePlaceholders(s1, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
				// With backtracking, "2A10 @ 200" matches as groups "2", "A1", "0" and "200".
				s3 = @"^(\d+)?([A-Za-z1-9]+)(\d+)\s*@\s*(\d+)$";
				bool b2 = RegexIsMatch(s1, s3);
				if (b2)
				{
					num = (Match)RegexMatch(s1, s3);
					// Groups 1 to 3 rebuild the part before '@' without spaces, giving "2A10", and
					// the spacing after group 4 is dropped. Text that does not match returns an
					// empty string without prompting.
					str = (string)ConcatThreeStrings(GetCaptureValue(GetGroupByName(GetMatchGroups(num), "1")), GetCaptureValue(GetGroupByName(GetMatchGroups(num), "2")), GetCaptureValue(GetGroupByName(GetMatchGroups(num), "3")));
				}
			}
			else
			{
				str = PromptInputString((string)ConcatTwoStrings("输入", wzmpj), wzmpj);
			}
			return str;
		}
		#endregion

		#region 选择墙体钢筋，钢筋中需要保留的信息
		/// <summary>
		/// 选择墙体钢筋
		/// </summary>
		/// <param name="info"></param>
		/// <param name="wzmpj"></param>
		/// <returns></returns>
		public string PickWallReinforcingBars(string info, string wzmpj)
		{
			Match num;
			string str = "", s1, s3;
			s1 = PickText(info, GlobalSetup.sqhwzys);
			bool b1 = !IsStringEmpty(s1);
			if (b1)
			{
				s1 = ReplacePlaceholders(s1, GlobalSetup.FirstLevelRef, GlobalSetup.SecondLevelRef, GlobalSetup.ThirdLevelRef, GlobalSetup.FourthLevelRef);
				s3 = @"^(\d+)?([A-Za-z1-9]+)(\d+)\s*@\s*(\d+)$";
				bool b2 = RegexIsMatch(s1, s3);
				if (b2)
				{
					num = (Match)RegexMatch(s1, s3);
					// The empty third argument gives the same result as the three-part join, for
					// example "A10".
					str = (string)ConcatFourStrings(GetCaptureValue(GetGroupByName(GetMatchGroups(num), "1")), GetCaptureValue(GetGroupByName(GetMatchGroups(num), "2")), "", GetCaptureValue(GetGroupByName(GetMatchGroups(num), "3")));
				}
				// Unlike PickReinforcingBars, text that does not match also falls back to a typed
				// prompt.
				if (IsStringEmpty(str))
				{
					str = PromptInputString((string)ConcatTwoStrings("输入", wzmpj), wzmpj);
				}
			}
			else
			{
				str = PromptInputString((string)ConcatTwoStrings("输入", wzmpj), wzmpj);
			}
			return str;
		}
		#endregion

		#region 选择点
		/// <summary>
		/// 选择在图上点击的点
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public double[] ClickSelectPoint(string info)
		{
			double[] point;
			point = (double[])ParsePoint(info);
			PlayFile("\n在图上点击所需要的点");
			return point;
		}

		/// <summary>
		/// 选择在图上点击的点
		/// </summary>
		/// <param name="info"></param>
		/// <returns></returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public double[] ClickSelectPoint(double[] pt, string info)
		{
			double[] point;
			point = (double[])PromptForPoint(pt, info);
			PlayFile("\n在图上点击所需要的点");
			// A null point means no point was given, and the null is passed back to the caller.
			if (!(point is null))
			{
				PlayFile("");
			}
			return point;
		}
		#endregion

		#region 测两点间的距离
		/// <summary>
		/// 测两点间的距离
		/// </summary>
		/// <param name="info"></param>
		/// <param name="fzjb">1正负(X轴和Y轴)方向</param>
		/// <returns></returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public int MeasuringLength1(string info, bool fzjb)
		{
			int dist;
			double[] pt1, pt2;
			double x, y;
			pt1 = (double[])ParsePoint(info);
			PlayFile("\n请点击第二点");
			pt2 = (double[])PromptForPoint(pt1, "");
			PlayFile("");
			// Only the absolute X and Y spans are used, so the pick order does not matter.
			x = AbsoluteValue(pt1[0] - pt2[0]);
			y = AbsoluteValue(pt1[1] - pt2[1]);
			if (fzjb)
			{
				// When fzjb is true this is the straight-line length, and the cast truncates it.
				// For example, spans of 3 and 4 give sqrt(25.05) ≈ 5.005, so the result is 5.
				dist = (int)SquareRoot(x * x + y * y + 0.05);
			}
			else
			{
				// When fzjb is false the larger axis span is used, so spans of 3 and 4 give 4.05,
				// truncated to 4.
				dist = (int)MaxValue(x + 0.05, y + 0.05);
			}
			return dist;
		}

		/// <summary>
		/// 测两点间的距离
		/// </summary>
		/// <param name="info"></param>
		/// <param name="fzjb">1正负(X轴和Y轴)方向</param>
		/// <returns></returns>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public double[] MeasuringLength(string info, bool fzjb)
		{
			double[] dist;
			double[] pt1, pt2;
			double x, y;
			// The layout is [length, angle, first X, first Y].
			dist = new double[4];
			pt1 = (double[])ParsePoint(info);
			PlayFile("\n请点击第二点");
			pt2 = (double[])PromptForPoint(pt1, "");
			PlayFile("");
			x = AbsoluteValue(pt1[0] - pt2[0]);
			y = AbsoluteValue(pt1[1] - pt2[1]);
			if (fzjb)
			{
				dist[0] = SquareRoot(x * x + y * y);
				dist[1] = GetAngleFromXAxis(pt1, pt2);
			}
			else
			{
				dist[0] = MaxValue(x, y);
				// A wider X span gives 0, otherwise 1.571. A tie gives 1.571.
				dist[1] = x > y ? 0.0 : 1.571;
			}
			// The first picked point is returned so that callers can place results from it.
			dist[2] = pt1[0];
			dist[3] = pt1[1];
			return dist;
		}
		#endregion
	}
}
