using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Rectangulator
{
    /// <summary>
    /// The solutions a search kept: a handle to their pieces, or zero while there are none.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    internal struct _SolutionSet
    {
        internal IntPtr solutions;
    }

    /// <summary>
    /// The 28-byte search object: the polygon (nPoints x/y float pairs), the bound on the states a
    /// search visits, the states the last search visited, and the solution set at byte 12.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    internal unsafe struct Rectangulator
    {
        internal int nPoints;
        internal int maxStates;
        internal int states;
        internal _SolutionSet solutions;
        internal float* points;
    }

    /// <summary>
    /// The core the wrapper in Rectangulate.cs calls: memory, and the constructor, search and
    /// result conversion of a Rectangulator.
    /// </summary>
    internal static unsafe class RectangulatorCore
    {
        internal static void* malloc(uint size) { return (void*)Marshal.AllocHGlobal((int)size); }

        internal static void free(void* block) { Marshal.FreeHGlobal((IntPtr)block); }

        internal static void* @new(uint size) { return malloc(size); }

        internal static void delete(void* block) { free(block); }

        internal static Rectangulator* Construct(Rectangulator* self, int nPoints, float* points, int maxStates)
        {
            self->nPoints = nPoints;
            self->points = points;
            self->maxStates = maxStates;
            self->states = 0;
            self->solutions.solutions = IntPtr.Zero;
            return self;
        }

        /// <summary>
        /// Searches the decompositions of the polygon and keeps them in the solution set.
        /// </summary>
        internal static void RunSearch(Rectangulator* self)
        {
            List<double[]> corners = new List<double[]>();
            for (int i = 0; i < self->nPoints; i++)
                corners.Add(new double[] { self->points[2 * i], self->points[2 * i + 1] });
            Search search = new Search(self->maxStates);
            List<Piece> start = Piece.Decompose(corners);
            if (start != null)
                search.Visit(start);
            self->states = search.States;
            if (self->solutions.solutions != IntPtr.Zero)
                GCHandle.FromIntPtr(self->solutions.solutions).Free();
            self->solutions.solutions = GCHandle.ToIntPtr(GCHandle.Alloc(search.Solutions));
        }

        internal static List<Solution> ToSolutions(_SolutionSet* set)
        {
            List<Solution> result = new List<Solution>();
            if (set->solutions == IntPtr.Zero)
                return result;
            foreach (List<Piece> pieces in (List<List<Piece>>)GCHandle.FromIntPtr(set->solutions).Target)
            {
                Solution solution = new Solution();
                foreach (Piece piece in pieces)
                {
                    if (piece.IsTriangle)
                    {
                        SolutionTriangle t = new SolutionTriangle();
                        t.a = Math.Abs(piece.X1 - piece.X0);
                        t.b = Math.Abs(piece.Y1 - piece.Y0);
                        t.c = Math.Sqrt(t.a * t.a + t.b * t.b);
                        t.area = t.a * t.b / 2;
                        t.isRightAngled = true;
                        t.pointList = Points(piece.X0, piece.Y0, piece.X1, piece.Y0, piece.X0, piece.Y1);
                        solution.Triangles.Add(t);
                        solution.Area += t.area;
                    }
                    else
                    {
                        SolutionRectangle r = new SolutionRectangle();
                        r.a = piece.X1 - piece.X0;
                        r.b = piece.Y1 - piece.Y0;
                        r.area = r.a * r.b;
                        r.pointList = Points(piece.X0, piece.Y0, piece.X1, piece.Y0, piece.X1, piece.Y1, piece.X0, piece.Y1);
                        solution.Rectangles.Add(r);
                        solution.Area += r.area;
                    }
                }
                result.Add(solution);
            }
            return result;
        }

        private static List<Point> Points(params double[] xy)
        {
            List<Point> points = new List<Point>();
            for (int i = 0; i < xy.Length; i += 2)
                points.Add(new Point((float)xy[i], (float)xy[i + 1]));
            return points;
        }
    }

    /// <summary>
    /// A piece of a decomposition. A rectangle spans X0..X1 by Y0..Y1. A right-angled triangle
    /// has its right angle at (X0, Y0) and its legs end at (X1, Y0) and (X0, Y1).
    /// </summary>
    internal class Piece
    {
        private const double Eps = 1e-6;

        internal bool IsTriangle;
        internal double X0, Y0, X1, Y1;

        internal Piece(bool triangle, double x0, double y0, double x1, double y1)
        {
            IsTriangle = triangle;
            X0 = x0;
            Y0 = y0;
            X1 = x1;
            Y1 = y1;
        }

        internal string Key { get { return (IsTriangle ? "T" : "R") + X0.ToString("R") + "," + Y0.ToString("R") + "," + X1.ToString("R") + "," + Y1.ToString("R"); } }

        private static bool Eq(double a, double b) { return Math.Abs(a - b) < Eps; }

        /// <summary>
        /// Two rectangles that share a whole side make one; anything else gives null.
        /// </summary>
        internal static Piece Merge(Piece a, Piece b)
        {
            if (a.IsTriangle || b.IsTriangle)
                return null;
            if (Eq(a.X0, b.X0) && Eq(a.X1, b.X1) && (Eq(a.Y1, b.Y0) || Eq(b.Y1, a.Y0)))
                return new Piece(false, a.X0, Math.Min(a.Y0, b.Y0), a.X1, Math.Max(a.Y1, b.Y1));
            if (Eq(a.Y0, b.Y0) && Eq(a.Y1, b.Y1) && (Eq(a.X1, b.X0) || Eq(b.X1, a.X0)))
                return new Piece(false, Math.Min(a.X0, b.X0), a.Y0, Math.Max(a.X1, b.X1), a.Y1);
            return null;
        }

        /// <summary>
        /// The finest decomposition: the polygon is cut into vertical slabs at every corner's x;
        /// in a slab, each part between a lower and an upper edge is a rectangle, cut again at
        /// every corner's y, with a right-angled triangle under a slanted lower edge and over a
        /// slanted upper one. Null when the polygon can't be cut so.
        /// </summary>
        internal static List<Piece> Decompose(List<double[]> corners)
        {
            List<double> xs = corners.Select(c => c[0]).Distinct().OrderBy(x => x).ToList();
            List<double> ys = corners.Select(c => c[1]).Distinct().OrderBy(y => y).ToList();
            List<Piece> pieces = new List<Piece>();
            for (int i = 0; i + 1 < xs.Count; i++)
            {
                if (!Slab(corners, ys, xs[i], xs[i + 1], 0, pieces))
                    return null;
            }
            return pieces.Count > 0 ? pieces : null;
        }

        private static bool Slab(List<double[]> corners, List<double> ys, double x0, double x1, int depth, List<Piece> pieces)
        {
            double xm = (x0 + x1) / 2;
            // The edges crossing the slab, as (y at x0, y at x1), from bottom to top.
            List<double[]> edges = new List<double[]>();
            for (int i = 0; i < corners.Count; i++)
            {
                double[] p = corners[i], q = corners[(i + 1) % corners.Count];
                if (Math.Min(p[0], q[0]) <= x0 + Eps && Math.Max(p[0], q[0]) >= x1 - Eps && !Eq(p[0], q[0]))
                {
                    Func<double, double> y = x => p[1] + (q[1] - p[1]) * (x - p[0]) / (q[0] - p[0]);
                    edges.Add(new[] { y(x0), y(x1) });
                }
            }
            edges.Sort((e, f) => (e[0] + e[1]).CompareTo(f[0] + f[1]));
            if (edges.Count % 2 != 0)
                return false;
            for (int i = 0; i < edges.Count; i += 2)
            {
                double b0 = edges[i][0], b1 = edges[i][1], t0 = edges[i + 1][0], t1 = edges[i + 1][1];
                double maxb = Math.Max(b0, b1), mint = Math.Min(t0, t1);
                if (maxb > mint + Eps)
                {
                    // The triangles would overlap: cut the slab where the lower edge reaches the
                    // upper one's low end, or the upper edge its high end, and try both halves.
                    double cut = new[] { Cross(x0, x1, b0, b1, mint), Cross(x0, x1, t0, t1, maxb) }.Where(x => x > x0 + Eps && x < x1 - Eps).DefaultIfEmpty(double.NaN).First();
                    if (double.IsNaN(cut) || depth > 32)
                        return false;
                    return Slab(corners, ys, x0, cut, depth + 1, pieces) && Slab(corners, ys, cut, x1, depth + 1, pieces);
                }
            }
            for (int i = 0; i < edges.Count; i += 2)
            {
                double b0 = edges[i][0], b1 = edges[i][1], t0 = edges[i + 1][0], t1 = edges[i + 1][1];
                double lo = Math.Max(b0, b1), hi = Math.Min(t0, t1);
                if (!Eq(b0, b1))
                    pieces.Add(b0 < b1 ? new Piece(true, x0, b1, x1, b0) : new Piece(true, x1, b0, x0, b1));
                if (!Eq(t0, t1))
                    pieces.Add(t0 < t1 ? new Piece(true, x1, t0, x0, t1) : new Piece(true, x0, t1, x1, t0));
                List<double> cuts = new[] { lo }.Concat(ys.Where(y => y > lo + Eps && y < hi - Eps)).Concat(new[] { hi }).ToList();
                for (int k = 0; k + 1 < cuts.Count; k++)
                {
                    if (cuts[k + 1] > cuts[k] + Eps)
                        pieces.Add(new Piece(false, x0, cuts[k], x1, cuts[k + 1]));
                }
            }
            return true;
        }

        /// <summary>
        /// Where the edge from (x0, y0) to (x1, y1) is at height y; NaN when it is level.
        /// </summary>
        private static double Cross(double x0, double x1, double y0, double y1, double y)
        {
            return Eq(y0, y1) ? double.NaN : x0 + (x1 - x0) * (y - y0) / (y1 - y0);
        }
    }

    /// <summary>
    /// A depth-first search over decompositions: from the finest one, each step merges two
    /// rectangles that share a side. Every decomposition visited is kept; at most maxStates
    /// are visited.
    /// </summary>
    internal class Search
    {
        private readonly int _maxStates;
        private readonly HashSet<string> _seen = new HashSet<string>();
        internal int States;
        internal List<List<Piece>> Solutions = new List<List<Piece>>();

        internal Search(int maxStates) { _maxStates = maxStates; }

        internal void Visit(List<Piece> state)
        {
            if (States >= _maxStates || !_seen.Add(string.Join("|", state.Select(p => p.Key).OrderBy(k => k, StringComparer.Ordinal))))
                return;
            States++;
            Solutions.Add(state);
            for (int i = 0; i < state.Count; i++)
            {
                for (int j = i + 1; j < state.Count; j++)
                {
                    Piece merged = Piece.Merge(state[i], state[j]);
                    if (merged == null)
                        continue;
                    List<Piece> next = state.Where((p, k) => k != i && k != j).ToList();
                    next.Add(merged);
                    Visit(next);
                }
            }
        }
    }
}
