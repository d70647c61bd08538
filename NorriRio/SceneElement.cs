/*
 * Base type for drawable scene items, holding colours, an enabled flag, triangles for fills,
 * contour point lists and a normal; Scene calls Draw and DrawOutLines, which draw nothing unless a
 * subtype overrides them.
 */
namespace NorriRio
{
  using SharpGL;
  using System.Collections.Generic;
  using System.Drawing;
  using System.Windows.Media.Media3D;

  public class SceneElement
  {
    public Color FrameColor { get; set; }

    public Color Color { get; set; }

    public bool IsEnabled { get; set; }

    public string Name { get; set; }

    public List<Point3DCollection> Triangles { get; set; }

    public List<Point3DCollection> Contours { get; set; }

    public Vector3D NormalVector { get; set; }

    internal virtual void Draw(OpenGL GL, int alpha = -1, bool reverse = false)
    {
    }

    internal virtual void DrawOutLines(OpenGL GL, Color col)
    {
    }
  }
}
