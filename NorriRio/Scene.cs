/*
 * Holds the scene's elements, computes their bounding box on first use, and draws them in passes
 * filtered by alpha. Each extent property runs CalcExtents while its backing field still holds its
 * starting sentinel. The box covers enabled elements only, using contour points when an element
 * has any and triangle points otherwise. Render selects, per mode, solid elements, translucent
 * ones, both fill variants of every element, or outlines.
 */
namespace NorriRio
{
  using SharpGL;
  using System;
  using System.Collections.Generic;
  using System.Drawing;
  using System.Windows.Media.Media3D;

  public class Scene
  {
    /// <summary>
    /// Sentinels meaning "not yet computed". Once set, the results are never recomputed, so later
    /// changes to Elements or to IsEnabled do not move the box.
    /// </summary>
    private double minX = double.MaxValue;
    private double minY = double.MaxValue;
    private double minZ = double.MaxValue;
    private double maxX = double.MinValue;
    private double maxY = double.MinValue;
    private double maxZ = double.MinValue;
    private double lenX = -1.0;
    private double lenY = -1.0;
    private double lenZ = -1.0;
    /// <summary>
    /// Elements whose colour alpha is at or above this count as solid: alpha 255 is drawn in the
    /// solid pass and alpha 200 in the translucent pass.
    /// </summary>
    public int AlphaSolidLimit = 250;
    public List<SceneElement> Elements;
    private Point3D centerPoint;

    public Scene(List<SceneElement> elements)
    {
      // The list is copied, so later changes to the caller's list don't reach the scene.
      this.Elements = new List<SceneElement>();
      this.Elements.AddRange(elements);
    }

    private void CalcExtents()
    {
      foreach (SceneElement element in this.Elements)
      {
        if (element.IsEnabled)
        {
          if (element.Contours.Count > 0)
          {
            foreach (Point3DCollection contour in element.Contours)
            {
              foreach (Point3D point3D in contour)
              {
                this.minX = Math.Min(this.minX, point3D.X);
                this.minY = Math.Min(this.minY, point3D.Y);
                this.minZ = Math.Min(this.minZ, point3D.Z);
                this.maxX = Math.Max(this.maxX, point3D.X);
                this.maxY = Math.Max(this.maxY, point3D.Y);
                this.maxZ = Math.Max(this.maxZ, point3D.Z);
              }
            }
          }
          else
          {
            foreach (Point3DCollection triangle in element.Triangles)
            {
              foreach (Point3D point3D in triangle)
              {
                this.minX = Math.Min(this.minX, point3D.X);
                this.minY = Math.Min(this.minY, point3D.Y);
                this.minZ = Math.Min(this.minZ, point3D.Z);
                this.maxX = Math.Max(this.maxX, point3D.X);
                this.maxY = Math.Max(this.maxY, point3D.Y);
                this.maxZ = Math.Max(this.maxZ, point3D.Z);
              }
            }
          }
        }
      }
      // With no enabled points, the mins and maxes keep their sentinels: the lengths overflow to
      // infinity, the centre comes out as 0, and MinX or MaxX reruns this scan on every read.
      this.lenX = Math.Abs(this.maxX - this.minX);
      this.lenY = Math.Abs(this.maxY - this.minY);
      this.lenZ = Math.Abs(this.maxZ - this.minZ);
      // Centre of the box, e.g. X from 0 to 10 gives 5.
      this.centerPoint = new Point3D((this.minX + this.maxX) / 2.0, (this.minY + this.maxY) / 2.0, (this.minZ + this.maxZ) / 2.0);
    }

    /// <summary>
    /// When alphaFactor is above 0, alpha is replaced per element. The forward rule is A × factor,
    /// e.g. 200 × 0.5 = 100. The reverse rule is (a - f·a) / (1 - f·a) × 255 with a = A / 255, so A
    /// 255 stays 255 and A 128 with f 0.5 gives about 85. The pass filter still tests the element's
    /// own Color.A, not the adjusted alpha.
    /// </summary>
    public void Render(OpenGL GL, RenderMode mode, int alpha = -1, double alphaFactor = 0.0, bool alphaReverse = false)
    {
      foreach (SceneElement element in this.Elements)
      {
        if (element.IsEnabled)
        {
          if (alphaFactor > 0.0)
          {
            if (alphaReverse)
            {
              double elementAlpha = element.Color.A / (double)byte.MaxValue;
              alpha = (int)Math.Round((elementAlpha - alphaFactor * elementAlpha) / (1.0 - alphaFactor * elementAlpha) * byte.MaxValue, 0);
            }
            else
              alpha = (int)Math.Round(element.Color.A * alphaFactor, 0);
          }
          switch (mode)
          {
            case RenderMode.SolidOnly:
              if (element.Color.A >= this.AlphaSolidLimit)
                element.Draw(GL, alpha, false);
              break;
            case RenderMode.TranslucentOnly:
              if (element.Color.A < this.AlphaSolidLimit)
                element.Draw(GL, alpha, false);
              break;
            // Draws every enabled element twice, first with reverse false, then true.
            case RenderMode.RenderAll:
              element.Draw(GL, alpha, false);
              element.Draw(GL, alpha, true);
              break;
            case RenderMode.Outlines:
              // Outlines are always dark grey and ignore alpha.
              element.DrawOutLines(GL, Color.DarkGray);
              break;
          }
        }
      }
    }

    public double MinX
    {
      get
      {
        if (this.minX == double.MaxValue)
          this.CalcExtents();
        return this.minX;
      }
    }

    public double MinY
    {
      get
      {
        if (this.minY == double.MaxValue)
          this.CalcExtents();
        return this.minY;
      }
    }

    public double MinZ
    {
      get
      {
        if (this.minZ == double.MaxValue)
          this.CalcExtents();
        return this.minZ;
      }
    }

    public double MaxX
    {
      get
      {
        if (this.maxX == double.MinValue)
          this.CalcExtents();
        return this.maxX;
      }
    }

    public double MaxY
    {
      get
      {
        if (this.maxY == double.MinValue)
          this.CalcExtents();
        return this.maxY;
      }
    }

    public double MaxZ
    {
      get
      {
        if (this.maxZ == double.MinValue)
          this.CalcExtents();
        return this.maxZ;
      }
    }

    public double LengthX
    {
      get
      {
        if (this.lenX == -1.0)
          this.CalcExtents();
        return this.lenX;
      }
    }

    public double LengthY
    {
      get
      {
        if (this.lenY == -1.0)
          this.CalcExtents();
        return this.lenY;
      }
    }

    public double LengthZ
    {
      get
      {
        if (this.lenZ == -1.0)
          this.CalcExtents();
        return this.lenZ;
      }
    }

    public double Radius
    {
      get
      {
        if (this.lenZ == -1.0)
          this.CalcExtents();
        // Half the longest side of the box, e.g. lengths 10, 4 and 2 give 5; only lenZ is checked
        // for the sentinel, since one scan fills all three.
        return Math.Max(Math.Max(this.lenZ / 2.0, this.lenY / 2.0), this.lenX / 2.0);
      }
    }

    public Point3D CenterPoint
    {
      get
      {
        if (this.lenZ == -1.0)
          this.CalcExtents();
        return this.centerPoint;
      }
    }

    public enum RenderMode
    {
      SolidOnly,
      TranslucentOnly,
      RenderAll,
      Outlines,
    }
  }
}
