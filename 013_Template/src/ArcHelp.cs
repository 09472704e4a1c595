/*
 * Builds a closed outline from two arcs: the first arc's points, then the second arc's points in
 * reverse, with the edge segments of that loop stored in SL.
 */
using System;
using System.Collections.Generic;
using Snow;

namespace Template
{
	public class ArcHelp
	{
		public bool IsClose = false;
		public List<Point2d> Pts = new List<Point2d>();
		public List<SegmentLine2d> SL = null;
		public ArcHelp(bool isc)
		{
			IsClose = isc;
		}

		public ArcHelp(bool isc, List<SegmentLine2d> sl)
		{
			IsClose = isc;
			SL = sl;
		}

		public static ArcHelp Create(List<ArcStu> data)
		{
			ArcHelp a = new ArcHelp(true);
			a.Pts = data[0].GetPoint(0);
			var B = data[1].GetPoint(0); B.Reverse();
			a.Pts.AddRange(B);
			a.SL = ECommon.PtsToSL(a.Pts);
			return a;
		}
	}
}
