using System.Collections.Generic;
using System.Drawing;
using SharpGL;
using SharpGL.Enumerations;
using System.Windows.Media.Media3D;

namespace NorriRio
{
    /// <summary>
    /// A face built as one whole piece, for surfaces that must be handled as a single face. It does
    /// not suit complex imported models, where tiny overlaps of subtractions can spoil the look;
    /// there each triangle can be kept apart instead.
    /// </summary>
    public class Face : SceneElement
    {
        const int resolution = 10;

        public Face(List<Point3DCollection> triangles,
                    List<Point3DCollection> framepoints,
                    Color color,
                    Vector3D normalVector)
        {
            Triangles = new List<Point3DCollection>();

            // Transform point coordinates
            for (int k = 0; k < triangles.Count; ++k)
            {
                Point3DCollection points = new Point3DCollection();
                for (int i = 0; i < triangles[k].Count; ++i)
                {
                    Point3D orip = triangles[k][i];
                    Point3D newp = new Point3D();

                    // Every coordinate is divided by resolution, so a source point at (120, 50, 0)
                    // becomes (12, 5, 0); contours get the same scaling so they stay aligned with
                    // the filled faces.
                    newp.X = orip.X / (double)resolution;
                    newp.Y = orip.Y / (double)resolution;
                    newp.Z = orip.Z / (double)resolution;

                    points.Add(newp);
                }

                Triangles.Add(points);
            }

            // The frame of the shape
            Contours = new List<Point3DCollection>();

            // Transform point coordinates
            for (int k = 0; k < framepoints.Count; ++k)
            {
                Point3DCollection points = new Point3DCollection();
                for (int i = 0; i < framepoints[k].Count; ++i)
                {
                    Point3D orip = framepoints[k][i];
                    Point3D newp = new Point3D();

                    newp.X = orip.X / (double)resolution;
                    newp.Y = orip.Y / (double)resolution;
                    newp.Z = orip.Z / (double)resolution;

                    points.Add(newp);
                }

                Contours.Add(points);
            }

            Color = color;
            NormalVector = normalVector;
        }

        /// <summary>
        /// This overload stores only the colour and normal; the points argument is not used.
        /// </summary>
        public Face(List<Point3D> points, Vector3D normalVector, Color color)
        {
            NormalVector = normalVector;
            Color = color;
        }

        /// <summary>
        /// Internal method to draw the face
        /// </summary>
        /// <param name="GL">OpenGL Context</param>
        internal void DrawFace(OpenGL GL, Color color, bool reverse = false)
        {
            GL.Color(color.R, color.G, color.B, color.A);

            Vector3D normal = NormalVector;

            if (reverse)
            {
                // Vector3D is a struct, so negating this local copy leaves the stored NormalVector
                // unchanged for later draws.
                normal.Negate();
            }

            // One normal is set for the whole face, so every vertex below shares it.
            GL.Normal(normal.X, normal.Y, normal.Z);

            // Draw faces
            foreach (Point3DCollection points in Triangles)
            {
                // Note that the begin mode varies depending the number of points.
                // if only three edges then draw a triangle
                if (points.Count == 3)
                {
                    GL.PolygonMode(FaceMode.FrontAndBack, PolygonMode.Filled);
                    GL.Begin(BeginMode.Triangles);
                }
                else // quads
                {
                    // Any count other than three is sent as quads, so such a collection should
                    // hold a multiple of four points.
                    GL.Begin(BeginMode.Quads);
                }

                if (!reverse)
                {
                    foreach (Point3D p in points)
                    {
                        GL.Vertex(p.X, p.Y, p.Z);
                    }
                }
                else
                {
                    // Emitting the vertices backwards flips the winding order, so the front side
                    // follows the negated normal when the face is drawn mirrored.
                    for (int i = points.Count - 1; i >= 0; --i)
                    {
                        Point3D p = points[i];
                        GL.Vertex(p.X, p.Y, p.Z);
                    }
                }

                GL.End();
            }
        }

        /// <summary>
        /// Draw method (will call inner method)
        /// </summary>
        /// <param name="GL">OpenGL device</param>
        /// <param name="alpha">necessary alpha</param>
        internal override void Draw(OpenGL GL, int alpha = -1, bool reverse = false)
        {
            if (alpha < 0)
            {
                DrawFace(GL, this.Color, reverse);
            }
            else
            {
                // A non-negative alpha replaces only the alpha channel and keeps the face's RGB;
                // the default of -1 draws with the stored colour as it is.
                DrawFace(GL, Color.FromArgb(alpha, this.Color), reverse);
            }
        }

        internal override void DrawOutLines(OpenGL GL, Color col)
        {
            foreach (Point3DCollection points in Contours)
            {
                // Contours with fewer than three points are skipped, so lone points and single
                // segments never draw an outline.
                if (points.Count > 2)
                {
                    GL.Begin(BeginMode.Lines);
                    GL.Color(col.R, col.G, col.B, col.A);

                    // Seeding with the final vertex makes the first pair the closing edge, so the
                    // contour is drawn as a closed loop; each vertex then ends the previous edge
                    // and starts the next.
                    Point3D last = points[points.Count - 1];

                    foreach (Point3D p in points)
                    {
                        GL.Vertex(last.X, last.Y, last.Z);
                        GL.Vertex(p.X, p.Y, p.Z);
                        last = p;
                    }
                    GL.End();
                }
            }
        }
    }
}
