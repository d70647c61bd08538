/*
 * Wraps a native rectangulation engine. Polygon packs points into a native float buffer of x,y
 * pairs. Rectangulate builds the engine from that buffer, runs its search and turns the engine's
 * solution set into Solution objects holding triangles and rectangles. Callers construct
 * Rectangulate with a non-empty Polygon, then call StartSearch, then GetSolutions. Dispose on the
 * result classes only drops list references, while Polygon's Dispose frees native memory.
 */
using System;
using System.Collections.Generic;


namespace Rectangulator
{
	/// <summary>
	/// Side lengths, area, right-angle flag and points are set through internal fields by code in
	/// this assembly and are exposed read-only.
	/// </summary>
	public class SolutionTriangle : IDisposable
	{
		public double A
		{
			get
			{
				return this.a;
			}
		}

		public double B
		{
			get
			{
				return this.b;
			}
		}

		public double C
		{
			get
			{
				return this.c;
			}
		}

		public double Area
		{
			get
			{
				return this.area;
			}
		}
	
		public bool IsRightAngled
		{
			get
			{
				return this.isRightAngled;
			}
		}

		public List<Point> PointList
		{
			get
			{
				return this.pointList;
			}
		}

		private void __finalize()
		{
			this.pointList = null;
		}

		/// <summary>
		/// Nothing happens when disposing is false; when true, only the point list reference is
		/// dropped.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.pointList = null;
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		internal double a;

		internal double b;

		internal double c;

		internal double area;

		internal bool isRightAngled;

		internal List<Point> pointList;
	}

	/// <summary>
	/// Holds two side lengths, an area and a point list, filled through internal fields like
	/// SolutionTriangle.
	/// </summary>
	public class SolutionRectangle : IDisposable
	{
		public double A
		{
			get
			{
				return this.a;
			}
		}

		public double B
		{
			get
			{
				return this.b;
			}
		}
		public double Area
		{
			get
			{
				return this.area;
			}
		}

		public List<Point> PointList
		{
			get
			{
				return this.pointList;
			}
		}

		private void __finalize()
		{
			this.pointList = null;
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.pointList = null;
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		internal double a;

		internal double b;

		internal double area;

		internal List<Point> pointList;
	}

	public class Solution : IDisposable
	{
		public List<SolutionTriangle> Triangles
		{
			get
			{
				return this._Triangles;
			}
			set
			{
				this._Triangles = value;
			}
		}

		public List<SolutionRectangle> Rectangles
		{
			get
			{
				return this._Rectangles;
			}
			set
			{
				this._Rectangles = value;
			}
		}

		public double Area
		{
			get
			{
				return this._Area;
			}
			set
			{
				this._Area = value;
			}
		}

		/// <summary>
		/// Starts with empty lists and zero area so results can be appended without null checks.
		/// </summary>
		public Solution()
		{
			this._Triangles = new List<SolutionTriangle>();
			this._Rectangles = new List<SolutionRectangle>();
			this._Area = 0.0;
		}

		private void __finalize()
		{
			this._Triangles = null;
			this._Rectangles = null;
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this._Triangles = null;
				this._Rectangles = null;
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private List<SolutionTriangle> _Triangles;

		private List<SolutionRectangle> _Rectangles;

		private double _Area;
	}

	public class Polygon : IDisposable
	{
		/// <summary>
		/// The polygon takes the caller's buffer as is and frees it on Dispose, so it must come
		/// from the same allocator RectangulatorCore.free releases.
		/// </summary>
		public unsafe Polygon(int size, float* values)
		{
			this._size = size;
			this._points = values;
		}

		/// <summary>
		/// Any exception, such as a null list, leaves the polygon with size 0 and null points,
		/// which Rectangulate treats as a polygon error.
		/// </summary>
		public unsafe Polygon(List<Point> pointList)
		{
			try
			{
				int count = pointList.Count;
				// Each point takes two 4-byte floats, so the buffer is count << 3 bytes; for
				// example, 5 points need 40 bytes holding x0,y0,x1,y1 and so on.
				this._points = (float*)RectangulatorCore.malloc((uint)(count << 3));
				int slot = 0;
				for (int i = 0; i < count; i++)
				{
					this._points[slot++] = pointList[i]._x;
					this._points[slot++] = pointList[i]._y;
				}
				// Size counts points, not floats, and is set only after every point is copied.
				this._size = pointList.Count;
			}
			catch (Exception)
			{
				this._points = null;
				this._size = 0;
			}
		}

		internal int Size
		{
			get
			{
				return this._size;
			}
		}

		internal unsafe float* Points
		{
			get
			{
				return this._points;
			}
		}

		private unsafe void __finalize()
		{
			RectangulatorCore.free((void*)this._points);
		}

		protected virtual unsafe void Dispose(bool disposing)
		{
			// Native memory is released only on explicit Dispose; the pointer is cleared, so a
			// second Dispose frees nothing.
			if (disposing)
			{
				RectangulatorCore.free((void*)this._points);
				this._points = null;
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		private int _size;

		private unsafe float* _points;
	}

	public class Rectangulate
	{
		public unsafe Rectangulate(Polygon poly, int maxStates)
		{
			// An empty polygon creates no native object; StartSearch then does nothing and
			// GetSolutions returns null.
			if (poly.Size == 0)
			{
				this._polyError = true;
			}
			else
			{
				// Raw storage is allocated first and the engine is built in it. If Construct
				// throws, constructed stays false and the finally block deletes the storage. A
				// null allocation leaves _rect null.
				Rectangulator* ptr = (Rectangulator*)RectangulatorCore.@new(28U);
				bool constructed = false;
				Rectangulator* rect;
				try
				{
					if (ptr != null)
					{
						rect = RectangulatorCore.Construct(ptr, poly.Size, poly.Points, maxStates);
					}
					else
					{
						rect = null;
					}
					constructed = true;
				}
				finally
				{
					if (!constructed)
					{
						RectangulatorCore.delete((void*)ptr);
					}
				}
				this._rect = rect;
			}
		}

		public unsafe void StartSearch()
		{
			if (!this._polyError)
			{
				RectangulatorCore.RunSearch(this._rect);
			}
		}

		public unsafe List<Solution> GetSolutions()
		{
			List<Solution> result;
			if (this._polyError)
			{
				result = null;
			}
			else
			{
				// The solution set is read at byte offset 12 inside the native object, so this
				// offset must match the native layout.
				result = RectangulatorCore.ToSolutions((_SolutionSet*)((byte*)this._rect + 12));
			}
			return result;
		}

		private unsafe Rectangulator* _rect = null;
		private bool _polyError = false;

		private List<Solution> _solutions;
	}
}
