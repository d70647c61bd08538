// Stand-in for the 3D value types of WPF's PresentationCore (Point3D, Vector3D, Point3DCollection),
// which do not exist under Mono. Members keep WPF's shapes so that code compiled against the
// .NET Framework reference assemblies binds to them at run time.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace System.Windows.Media.Media3D
{
    public struct Point3D
    {
        public Point3D(double x, double y, double z) : this() { X = x; Y = y; Z = z; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public void Offset(double offsetX, double offsetY, double offsetZ) { X += offsetX; Y += offsetY; Z += offsetZ; }

        /// <summary>
        /// Reads the invariant form "x,y,z" (commas or spaces between the numbers).
        /// </summary>
        public static Point3D Parse(string source)
        {
            double[] v = Vector3D.ParseThree(source);
            return new Point3D(v[0], v[1], v[2]);
        }

        public static Point3D operator +(Point3D point, Vector3D vector) { return new Point3D(point.X + vector.X, point.Y + vector.Y, point.Z + vector.Z); }
        public static Point3D operator -(Point3D point, Vector3D vector) { return new Point3D(point.X - vector.X, point.Y - vector.Y, point.Z - vector.Z); }
        public static Vector3D operator -(Point3D point1, Point3D point2) { return new Vector3D(point1.X - point2.X, point1.Y - point2.Y, point1.Z - point2.Z); }
        public static bool operator ==(Point3D point1, Point3D point2) { return point1.X == point2.X && point1.Y == point2.Y && point1.Z == point2.Z; }
        public static bool operator !=(Point3D point1, Point3D point2) { return !(point1 == point2); }

        public override bool Equals(object o) { return o is Point3D && this == (Point3D)o; }
        public override int GetHashCode() { return X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode(); }
        /// <summary>
        /// Always formats with the invariant culture and commas, unlike WPF, whose ToString() uses
        /// the current culture and its list separator.
        /// </summary>
        public override string ToString() { return Vector3D.Format(X, Y, Z); }
    }

    public struct Vector3D
    {
        public Vector3D(double x, double y, double z) : this() { X = x; Y = y; Z = z; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public double LengthSquared { get { return X * X + Y * Y + Z * Z; } }
        public double Length { get { return Math.Sqrt(LengthSquared); } }

        /// <summary>
        /// Divides straight by Length, unlike WPF, which first scales by the largest component so
        /// that very large components do not overflow LengthSquared to infinity.
        /// </summary>
        public void Normalize()
        {
            double length = Length;
            X /= length;
            Y /= length;
            Z /= length;
        }

        public void Negate() { X = -X; Y = -Y; Z = -Z; }

        public static double DotProduct(Vector3D vector1, Vector3D vector2) { return vector1.X * vector2.X + vector1.Y * vector2.Y + vector1.Z * vector2.Z; }

        public static Vector3D CrossProduct(Vector3D vector1, Vector3D vector2)
        {
            return new Vector3D(vector1.Y * vector2.Z - vector1.Z * vector2.Y, vector1.Z * vector2.X - vector1.X * vector2.Z, vector1.X * vector2.Y - vector1.Y * vector2.X);
        }

        /// <summary>
        /// Reads the invariant form "x,y,z" (commas or spaces between the numbers).
        /// </summary>
        public static Vector3D Parse(string source)
        {
            double[] v = ParseThree(source);
            return new Vector3D(v[0], v[1], v[2]);
        }

        internal static double[] ParseThree(string source)
        {
            string[] parts = source.Split(new[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length != 3) throw new FormatException("Expected three numbers: " + source);
            return Array.ConvertAll(parts, p => double.Parse(p, CultureInfo.InvariantCulture));
        }

        internal static string Format(double x, double y, double z)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", x, y, z);
        }

        public static Vector3D operator +(Vector3D vector1, Vector3D vector2) { return new Vector3D(vector1.X + vector2.X, vector1.Y + vector2.Y, vector1.Z + vector2.Z); }
        public static Vector3D operator -(Vector3D vector1, Vector3D vector2) { return new Vector3D(vector1.X - vector2.X, vector1.Y - vector2.Y, vector1.Z - vector2.Z); }
        public static Vector3D operator -(Vector3D vector) { return new Vector3D(-vector.X, -vector.Y, -vector.Z); }
        public static Vector3D operator *(Vector3D vector, double scalar) { return new Vector3D(vector.X * scalar, vector.Y * scalar, vector.Z * scalar); }
        public static Vector3D operator *(double scalar, Vector3D vector) { return vector * scalar; }
        public static Vector3D operator /(Vector3D vector, double scalar) { return vector * (1.0 / scalar); }
        public static bool operator ==(Vector3D vector1, Vector3D vector2) { return vector1.X == vector2.X && vector1.Y == vector2.Y && vector1.Z == vector2.Z; }
        public static bool operator !=(Vector3D vector1, Vector3D vector2) { return !(vector1 == vector2); }

        public override bool Equals(object o) { return o is Vector3D && this == (Vector3D)o; }
        public override int GetHashCode() { return X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode(); }
        public override string ToString() { return Format(X, Y, Z); }
    }

    public sealed class Point3DCollection : IList<Point3D>
    {
        private readonly List<Point3D> _points;

        public Point3DCollection() { _points = new List<Point3D>(); }
        public Point3DCollection(int capacity) { _points = new List<Point3D>(capacity); }
        public Point3DCollection(IEnumerable<Point3D> collection) { _points = new List<Point3D>(collection); }

        public int Count { get { return _points.Count; } }
        /// <summary>
        /// Fixed at false here; in WPF the collection is a Freezable and reports true once it is
        /// frozen.
        /// </summary>
        public bool IsReadOnly { get { return false; } }
        public Point3D this[int index] { get { return _points[index]; } set { _points[index] = value; } }

        public void Add(Point3D value) { _points.Add(value); }
        public void Clear() { _points.Clear(); }
        public bool Contains(Point3D value) { return _points.Contains(value); }
        public int IndexOf(Point3D value) { return _points.IndexOf(value); }
        public void Insert(int index, Point3D value) { _points.Insert(index, value); }
        public bool Remove(Point3D value) { return _points.Remove(value); }
        public void RemoveAt(int index) { _points.RemoveAt(index); }
        public void CopyTo(Point3D[] array, int index) { _points.CopyTo(array, index); }

        public Enumerator GetEnumerator() { return new Enumerator(this); }
        IEnumerator<Point3D> IEnumerable<Point3D>.GetEnumerator() { return GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        public struct Enumerator : IEnumerator<Point3D>
        {
            private readonly Point3DCollection _list;
            private int _index;

            internal Enumerator(Point3DCollection list) { _list = list; _index = -1; }

            public Point3D Current { get { return _list[_index]; } }
            object IEnumerator.Current { get { return Current; } }

            /// <summary>
            /// Does not notice changes made to the collection during enumeration, unlike WPF's
            /// enumerator, which throws InvalidOperationException.
            /// </summary>
            public bool MoveNext() { return ++_index < _list.Count; }
            public void Reset() { _index = -1; }
            public void Dispose() { }
        }
    }
}
