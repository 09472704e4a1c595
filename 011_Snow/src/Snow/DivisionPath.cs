/*
 * Builds a planar graph from the added segments and walks its faces. Points closer than 1e-4 share
 * one node index, and each cut piece becomes an undirected edge. The face walk uses each directed
 * edge once, so each side of an edge joins at most one face.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;

namespace Arith
{
    /// <summary>
    /// 由线段划分出的封闭区域: the segments are split where they cross, loose ends are pruned, and
    /// each bounded face of the planar graph is returned as a counter-clockwise ring.
    /// </summary>
    public class DivisionPath : IDisposable
    {
        List<SegmentLine2d> lines = new List<SegmentLine2d>();

        public void AddLine(double x1, double y1, double x2, double y2)
        {
            Point2d a = new Point2d(x1, y1), b = new Point2d(x2, y2);
            if ((b - a).Length() > Linear2d.Tolerance)
                lines.Add(new SegmentLine2d(a, b));
        }

        /// <summary>The faces as arrays of T (Point2d), or null when the segments close none.</summary>
        public List<T[]> GetPolygon<T>()
        {
            List<Point2d> nodes = new List<Point2d>();
            // Linear search over all nodes: the first point seen near a place stands for it, and
            // later points within 1e-4 reuse its index.
            Func<Point2d, int> node = p =>
            {
                int k = nodes.FindIndex(q => (q - p).Length() < 1e-4);
                if (k < 0) { nodes.Add(p); k = nodes.Count - 1; }
                return k;
            };
            // An undirected edge is stored as smaller index * 1000000 + larger index, so nodes 3
            // and 7 give 3000007 whichever end comes first; keys stay unique while there are fewer
            // than 1000000 nodes.
            HashSet<long> edges = new HashSet<long>();
            foreach (SegmentLine2d l in lines)
            {
                List<Point2d> cuts = new List<Point2d> { l.StartPoint, l.EndPoint };
                foreach (SegmentLine2d o in lines)
                    if (o != l && !l.isParallel(o, 1e-9))
                        cuts.AddRange(l.IntersectPoint(o) ?? new Point2d[0]);
                Vector2d v = l.Vector();
                // Cuts are sorted by their projection onto the segment's direction, which puts
                // them in start-to-end order; neighbouring cuts that fall on the same node are
                // skipped below, so no edge joins a node to itself.
                List<int> ids = cuts.OrderBy(p => (p - l.StartPoint) * v).Select(node).ToList();
                for (int i = 1; i < ids.Count; i++)
                    if (ids[i] != ids[i - 1])
                        edges.Add(Math.Min(ids[i], ids[i - 1]) * 1000000L + Math.Max(ids[i], ids[i - 1]));
            }
            List<int>[] adj = nodes.Select(p => new List<int>()).ToArray();
            foreach (long e in edges)
            {
                adj[e / 1000000L].Add((int)(e % 1000000L));
                adj[e % 1000000L].Add((int)(e / 1000000L));
            }
            // 去掉悬挂的线段
            for (bool cut = true; cut;)
            {
                cut = false;
                // Each pass removes every node of degree one; a neighbour left with degree one
                // goes on the next pass, so whole dangling chains disappear.
                for (int i = 0; i < adj.Length; i++)
                    if (adj[i].Count == 1)
                    {
                        adj[adj[i][0]].Remove(i);
                        adj[i].Clear();
                        cut = true;
                    }
            }
            for (int i = 0; i < adj.Length; i++)
                adj[i].Sort((a, b) => (nodes[a] - nodes[i]).Angle().CompareTo((nodes[b] - nodes[i]).Angle()));
            List<T[]> r = new List<T[]>();
            HashSet<long> used = new HashSet<long>();
            for (int s = 0; s < adj.Length; s++)
                foreach (int t0 in adj[s])
                {
                    // Directed edges use the key u * 1000000 + v, so each side of an edge is
                    // walked in at most one face.
                    if (used.Contains(s * 1000000L + t0))
                        continue;
                    Polygon face = new Polygon();
                    int u = s, v = t0;
                    while (used.Add(u * 1000000L + v))
                    {
                        face.Add(nodes[u]);
                        // the next edge turns as far left as it can: the smallest face on the left
                        int k = adj[v].IndexOf(u);
                        // When u comes first in v's angle order, k - 1 wraps to the last
                        // neighbour: with three neighbours and k = 0, the next index is 2.
                        int w = adj[v][(k - 1 + adj[v].Count) % adj[v].Count];
                        u = v;
                        v = w;
                    }
                    double a = 0;
                    for (int i = 0; i < face.Count; i++)
                        a += (face[i] - face[0]) % (face.At(i + 1) - face[0]);
                    // The cast through object only succeeds when T is Point2d; any other T throws
                    // InvalidCastException.
                    if (a > 1e-6)
                        r.Add(face.Select(p => (T)(object)p).ToArray());
                }
            return r.Count == 0 ? null : r;
        }

        public void Dispose()
        {
            // Only empties the segment list; AddLine and GetPolygon still work afterwards.
            lines.Clear();
        }
    }
}
