/*
 * Shows a GeometryDataSet as a 3D scene in a SharpGL control hosted inside a WinForms user
 * control, with mouse orbit, pan and zoom. Setting GeoData builds a Scene through GeoSceneBuilder.
 * Paint, resize and draw events then run DrawScene, which rebuilds the projection and modelview
 * matrices from shared camera state (eyeOffset, targetOffset, angleX, angleY) and renders solid,
 * outline and translucent passes. The mouse handlers, ZoomIn, ZoomOut, ZoomExtents and RotateTo
 * only change that camera state and then refresh the inner control. RecycleGL disposes and
 * recreates the inner control and its GL object; it runs in the constructor and on each resize of
 * the inner control.
 */
using SharpGL.Enumerations;
using System.Windows;

namespace NorriRio
{
  using GeometryDB;
  using SharpGL;
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Windows.Forms;
  using System.Windows.Media.Media3D;
  using Point3D = System.Windows.Media.Media3D.Point3D;
  using Size = System.Drawing.Size;
  using Vector3D = System.Windows.Media.Media3D.Vector3D;

  public class GLGeoControl : UserControl
  {
    /// <summary>
    /// Kept apart from GL so DrawScene can apply it again at the start of every frame, whether or
    /// not the setter's own GL call succeeded.
    /// </summary>
    private Color clearColor = Color.White;
    /// <summary>
    /// Width over height of the inner control, recomputed on each draw; ZoomExtents uses it to
    /// narrow the fit angle when the view is taller than wide.
    /// </summary>
    private double viewAspect;
    private OpenGLControl glCGeo;
    internal OpenGL GL;
    private GeometryDataSet geoData;
    public bool DrawOutLines = true;
    public bool DrawAxis = true;
    /// <summary>
    /// Raised by RecycleGL; the next DrawScene skips the solid and outline passes, draws only the
    /// translucent pass, then clears this flag and calls itself once more.
    /// </summary>
    private bool _FirstSceneDraw = true;
    /// <summary>
    /// True only while RecycleGL rebuilds the inner control, so resize events raised by that
    /// rebuild are ignored.
    /// </summary>
    private bool initActive;
    /// <summary>
    /// Degrees; DrawScene turns the scene by angleX about Z and by angleY about X, and a left drag
    /// adds one degree per pixel moved.
    /// </summary>
    private float angleX;
    private float angleY;
    /// <summary>
    /// Camera position handed to LookAt, which always aims at the origin; zooming changes only its
    /// Z.
    /// </summary>
    private Vector3D eyeOffset;
    /// <summary>
    /// Pan offset, applied in DrawScene with its axes swapped (Z to x, Y to y, negated X to z).
    /// </summary>
    private Vector3D targetOffset;
    private Vector3D cameraUp;
    private int prevMouseX;
    private int prevMouseY;
    private bool mouseDown;
    /// <summary>
    /// Vertical field of view in radians (45 degrees), shared by the projection and the ZoomExtents
    /// fit.
    /// </summary>
    private const float PiOver4 = 0.785398f;

    private IContainer components;

    public GLGeoControl()
    {
      // RecycleGL must come first because it creates glCGeo, which the aspect calculation below
      // reads.
      this.RecycleGL();
      this.targetOffset = new Vector3D(0.0, 0.0, 0.0);
      this.eyeOffset = new Vector3D(-10.0, 0.0, 20.0);
      this.cameraUp = new Vector3D(0.0, 1.0, 0.0);
      this.viewAspect = (double) this.glCGeo.Width / (double) this.glCGeo.Height;
    }

    public string GetGLInfo()
    {
      return "Renderer: " + this.GL.Renderer + Environment.NewLine + "Vendor: " + this.GL.Vendor + Environment.NewLine + ("Version: " + this.GL.Version);
    }

    /// <summary>
    /// Components are scaled from 0–255 to 0–1 for GL, e.g. R = 128 gives about 0.502; a failing GL
    /// call is discarded and the colour is still stored.
    /// </summary>
    public Color BackgroundColor
    {
      get
      {
        return this.clearColor;
      }
      set
      {
        this.clearColor = value;
        try
        {
          this.GL.ClearColor((float) this.clearColor.R / (float) byte.MaxValue, (float) this.clearColor.G / (float) byte.MaxValue, (float) this.clearColor.B / (float) byte.MaxValue, (float) this.clearColor.A / (float) byte.MaxValue);
        }
        catch
        {
        }
      }
    }

    public Scene glScene { get; set; }

    public GeometryDataSet GeoData
    {
      get
      {
        return this.geoData;
      }
      set
      {
        // A null value leaves the current data and scene in place; any other value rebuilds
        // glScene at once but does not repaint.
        if (value == null)
          return;
        this.geoData = value;
        GeoSceneBuilder geoSceneBuilder = new GeoSceneBuilder(this.geoData);
        this.glScene = geoSceneBuilder.BuildScene();
      }
    }

    public void Update()
    {
      // Only marks the inner control for repaint, which reaches DrawScene through its Paint
      // handler.
      this.glCGeo.Invalidate();
    }

    private void ResetViewParams()
    {
      // Straight down +Z at 50 units; ZoomExtents keeps this direction but replaces the length.
      this.eyeOffset = new Vector3D(0.0, 0.0, 50.0);
      this.angleX = 35f;
      this.angleY = -60f;
    }

    /// <summary>
    /// Moves the eye along its current direction to a distance of Radius / sin(halfAngle), so a
    /// sphere of the scene's radius fits the view, then backs off by four ZoomOut steps and clears
    /// the pan. Does nothing without a scene.
    /// </summary>
    public void ZoomExtents(bool resetView = true)
    {
      if (this.glScene == null)
        return;
      if (resetView)
        this.ResetViewParams();
      // Half of the 45-degree field is 22.5 degrees (sin ≈ 0.383), so Radius 10 gives about 26.1.
      // A view taller than wide uses the narrower horizontal half angle instead: aspect 0.5 gives
      // atan(0.5 × tan 22.5°) ≈ 11.7°, sin ≈ 0.203, distance about 49.3.
      double halfAngle = PiOver4 / 2;
      if (this.viewAspect < 1.0)
        halfAngle = Math.Atan(this.viewAspect * Math.Tan(halfAngle));
      Vector3D direction = new Vector3D(this.eyeOffset.X, this.eyeOffset.Y, this.eyeOffset.Z);
      direction.Normalize();
      Vector3D vector = direction * (this.glScene.Radius / Math.Sin(halfAngle));
      this.eyeOffset.X = (float) vector.X;
      this.eyeOffset.Y = (float) vector.Y;
      this.eyeOffset.Z = (float) vector.Z;
      // Four steps of Radius / 4 add exactly one Radius to Z.
      this.ZoomOut();
      this.ZoomOut();
      this.ZoomOut();
      this.ZoomOut();
      this.targetOffset = new Vector3D(0.0, 0.0, 0.0);
      this.glCGeo.Invalidate();
    }

    public void ZoomOut()
    {
      // One step is a quarter of the scene radius, e.g. 2.5 units for Radius 10.
      this.eyeOffset.Z += (float) (this.glScene.Radius / 4.0);
      this.glCGeo.Invalidate();
    }

    public void ZoomIn()
    {
      this.eyeOffset.Z -= (float) (this.glScene.Radius / 4.0);
      this.glCGeo.Invalidate();
    }

    /// <summary>
    /// Turns a view direction into target angles, rotates the shorter way round (optionally
    /// animated), then fits the view without resetting the angles. The vector's Z must lie in [-1,
    /// 1], as for a unit vector, or the square root yields NaN. For (0, -1, 0), toX = 180 + 180 → 0
    /// and toY = -(+90) → 270.
    /// </summary>
    public void RotateTo(Vector3D viewVector, int animFPS = 0)
    {
      float fromX = this.FixAngle360(this.angleX);
      float fromY = this.FixAngle360(this.angleY);
      float toX = this.FixAngle360((float) Vector.AngleBetween(new Vector(viewVector.X, viewVector.Y), new Vector(0.0, 1.0)) + 180f);
      float toY = this.FixAngle360(-1f * (float) Vector.AngleBetween(new Vector(viewVector.Z, -Math.Sqrt(1.0 - Math.Pow(viewVector.Z, 2.0))), new Vector(1.0, 0.0)));
      // Wrapping the difference into [-180, 180) picks the shorter way, e.g. from 350 to 10 gives
      // +20 rather than -340.
      float deltaX = this.FixAngle180(toX - fromX);
      float deltaY = this.FixAngle180(toY - fromY);
      // One frame per whole degree of the larger turn; a turn under one degree gives zero steps,
      // so the loop body never runs.
      int steps = Math.Max((int) Math.Abs(deltaX), (int) Math.Abs(deltaY));
      if (animFPS > 0)
      {
        // Busy-waits so that each frame lasts at least 1/animFPS seconds, e.g. 333,333 ticks at 30
        // FPS; the calling thread is blocked for the whole animation.
        long ticks = DateTime.Now.Ticks;
        for (int index = 0; index < steps; ++index)
        {
          this.angleX += deltaX / steps;
          this.angleY += deltaY / steps;
          // Refresh paints the GL control at once; an Invalidate would wait for the loop to end.
          this.glCGeo.Refresh();
          DateTime now;
          do
          {
            now = DateTime.Now;
          }
          while (now.Ticks - ticks < TimeSpan.TicksPerSecond / animFPS);
          ticks = DateTime.Now.Ticks;
        }
      }
      // Snaps to the exact targets so the summed float steps leave no residue; with animFPS 0 this
      // is the only change.
      this.angleX = this.FixAngle360(toX);
      this.angleY = this.FixAngle360(toY);
      this.ZoomExtents(false);
    }

    /// <summary>
    /// Wraps into [-180, 180): 190 gives -170, and 180 gives -180.
    /// </summary>
    private float FixAngle180(float angle)
    {
      while (angle >= 180f)
        angle -= 360f;
      while (angle < -180f)
        angle += 360f;
      return angle;
    }

    /// <summary>
    /// Wraps into [0, 360): -30 gives 330, and 360 gives 0.
    /// </summary>
    private float FixAngle360(float angle)
    {
      while (angle >= 360f)
        angle -= 360f;
      while (angle < 0f)
        angle += 360f;
      return angle;
    }

    /// <summary>
    /// Draws first so the framebuffer holds the current view, copies the client area into a 24-bit
    /// bitmap, then flips it because GL rows start at the bottom and bitmap rows at the top.
    /// </summary>
    public Bitmap GrabScreenShot()
    {
      this.DrawScene();
      Bitmap Image = new Bitmap(this.ClientSize.Width, this.ClientSize.Height);
      System.Drawing.Imaging.BitmapData bitmapData = Image.LockBits(this.ClientRectangle, System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
      this.GL.ReadPixels(0, 0, this.ClientSize.Width, this.ClientSize.Height, 32992U, 5121U, bitmapData.Scan0);
      Image.UnlockBits(bitmapData);
      Image.RotateFlip(RotateFlipType.Rotate180FlipX);
      return Image;
    }

    private void glCGeo_Load(object sender, EventArgs e)
    {
    }

    private void glCGeo_Resize(object sender, EventArgs e)
    {
      // Resizes caused by the rebuild itself (setting Size and Dock on the new control) return
      // here instead of starting another rebuild.
      if (this.initActive)
        return;
      try
      {
        // Each resize of the inner control replaces it and its GL object before redrawing; any
        // exception is discarded.
        this.RecycleGL();
        this.GL.MakeCurrent();
        this.DrawScene();
      }
      catch
      {
      }
    }

    private void glCGeo_Paint(object sender, PaintEventArgs e)
    {
      try
      {
        // The GL object must be current on this thread before any GL call in DrawScene.
        this.GL.MakeCurrent();
        this.DrawScene();
      }
      catch
      {
      }
    }

    /// <summary>
    /// Disposes the previous inner control, builds a new one through InitializeComponent, fits it
    /// to this control and adds the mouse-wheel hook, which InitializeComponent does not add. GL is
    /// taken from the new control and _FirstSceneDraw is raised, so the next draw runs the
    /// two-stage start.
    /// </summary>
    private void RecycleGL()
    {
      this.initActive = true;
      if (this.glCGeo != null)
        this.glCGeo.Dispose();
      // InitializeComponent subscribes the control's own handlers again.
      this.Load -= new EventHandler(this.GLGeoControl_Load);
      this.Paint -= new PaintEventHandler(this.GLGeoControl_Paint);
      this.Resize -= new EventHandler(this.GLGeoControl_Resize);
      this.InitializeComponent();
      this.glCGeo.Size = this.Size;
      this.glCGeo.Parent = this;
      this.glCGeo.Dock = DockStyle.Fill;
      this.glCGeo.RenderContextType = RenderContextType.NativeWindow;
      this.glCGeo.MouseWheel += new MouseEventHandler(this.glCGeo_MouseWheel);
      this.glCGeo.DrawFPS = false;
      this.GL = this.glCGeo.OpenGL;
      this._FirstSceneDraw = true;
      this.initActive = false;
    }

    /// <summary>
    /// Does nothing until GeoData is set. Because GL multiplies each new transform on the right,
    /// vertices are first panned, then moved so the scene centre is at the origin, then rotated by
    /// angleX about Z and angleY about X, then viewed from eyeOffset.
    /// </summary>
    private void DrawScene()
    {
      if (this.GeoData == null)
        return;
      this.GL.ClearColor((float) this.clearColor.R / (float) byte.MaxValue, (float) this.clearColor.G / (float) byte.MaxValue, (float) this.clearColor.B / (float) byte.MaxValue, (float) this.clearColor.A / (float) byte.MaxValue);
      this.viewAspect = (double) this.glCGeo.Width / (double) this.glCGeo.Height;
      // The far plane is twenty radii, e.g. 200 for Radius 10. When 20 × Radius is not above the
      // 0.1 near plane, as when all points coincide, the matrix builder throws, and the callers'
      // catch blocks discard it.
      float[] matrix1 = GLGeoControl.CreatePerspectiveFieldOfView(PiOver4, (float) this.viewAspect, 0.1f, (float) (this.glScene.Radius * 20.0));
      this.GL.MatrixMode(MatrixMode.Projection);
      this.GL.LoadMatrixf(matrix1);
      this.GL.MatrixMode(MatrixMode.Modelview);
      // The up vector is fixed here; the camera always looks at the origin, and the orientation
      // comes from the two rotations that follow.
      float[] matrix2 = GLGeoControl.LookAt(this.eyeOffset, new Vector3D(0.0, 0.0, 0.0), new Vector3D(0.0, 1.0, 0.0));
      this.GL.LoadMatrixf(matrix2);
      this.GL.Rotate(this.angleY, 1f, 0.0f, 0.0f);
      this.GL.Rotate(this.angleX, 0.0f, 0.0f, 1f);
      this.GL.Translate(-this.glScene.CenterPoint.X, -this.glScene.CenterPoint.Y, -this.glScene.CenterPoint.Z);
      this.GL.Translate(this.targetOffset.Z, this.targetOffset.Y, -this.targetOffset.X);
      this.GL.Enable(2848U);
      this.GL.Hint(HintTarget.PerspectiveCorrection, HintMode.Nicest);
      this.GL.Clear(17664U);
      // Three lines through the scene centre, each two radii long: red along X, green along Y,
      // blue along Z.
      if (this.DrawAxis)
      {
        this.GL.Begin(BeginMode.Lines);
        this.GL.Color(Color.Red.R, Color.Red.G, Color.Red.B, Color.Red.A);
        this.GL.Vertex(-this.glScene.Radius + this.glScene.CenterPoint.X, this.glScene.CenterPoint.Y, this.glScene.CenterPoint.Z);
        this.GL.Vertex(this.glScene.Radius + this.glScene.CenterPoint.X, this.glScene.CenterPoint.Y, this.glScene.CenterPoint.Z);
        this.GL.Color(Color.Green.R, Color.Green.G, Color.Green.B, Color.Green.A);
        this.GL.Vertex(this.glScene.CenterPoint.X, -this.glScene.Radius + this.glScene.CenterPoint.Y, this.glScene.CenterPoint.Z);
        this.GL.Vertex(this.glScene.CenterPoint.X, this.glScene.Radius + this.glScene.CenterPoint.Y, this.glScene.CenterPoint.Z);
        this.GL.Color(Color.Blue.R, Color.Blue.G, Color.Blue.B, Color.Blue.A);
        this.GL.Vertex(this.glScene.CenterPoint.X, this.glScene.CenterPoint.Y, -this.glScene.Radius + this.glScene.CenterPoint.Z);
        this.GL.Vertex(this.glScene.CenterPoint.X, this.glScene.CenterPoint.Y, this.glScene.Radius + this.glScene.CenterPoint.Z);
        this.GL.End();
      }
      this.GL.ShadeModel(ShadeModel.Smooth);
      this.GL.Enable(3042U);
      this.GL.BlendFunc(BlendingSourceFactor.SrcAlpha, BlendingDestinationFactor.OneMinusSrcAlpha);
      // Solid and outline passes run only after the first stage; the translucent pass runs in
      // both.
      if (!this._FirstSceneDraw)
        this.glScene.Render(this.GL, Scene.RenderMode.SolidOnly, -1, 0.0, false);
      if (!this._FirstSceneDraw && this.DrawOutLines)
        this.glScene.Render(this.GL, Scene.RenderMode.Outlines, -1, 0.0, false);
      // Depth writes are off during the translucent pass, so translucent faces don't hide one
      // another; they are turned back on afterwards for the next frame.
      this.GL.DepthMask((byte) 0);
      this.glScene.Render(this.GL, Scene.RenderMode.TranslucentOnly, -1, 0.0, false);
      this.GL.DepthMask((byte) 1);
      try
      {
        this.GL.Flush();
        // After a normal draw this returns; after the first-stage draw the flag is cleared and the
        // whole scene is drawn again with all passes.
        if (!this._FirstSceneDraw)
          return;
        this._FirstSceneDraw = false;
        this.DrawScene();
      }
      catch
      {
      }
    }

    private void glCGeo_MouseDown(object sender, MouseEventArgs e)
    {
      this.mouseDown = true;
      this.prevMouseX = e.X;
      this.prevMouseY = e.Y;
    }

    private void glCGeo_MouseMove(object sender, MouseEventArgs e)
    {
      // Drags count only after a button-down on the inner control and while a scene exists.
      if (!this.mouseDown || this.glScene == null)
        return;
      if (e.Button == MouseButtons.Left)
      {
        // Left drag: one degree of rotation per pixel on each axis.
        this.angleX += e.X - this.prevMouseX;
        this.angleY += e.Y - this.prevMouseY;
        this.glCGeo.Invalidate();
      }
      else if (e.Button == MouseButtons.Right)
      {
        // Right drag zooms: every 10 pixels of vertical movement equal one ZoomOut step, e.g. 20
        // pixels down at Radius 10 adds 5 to Z.
        this.eyeOffset.Z += (e.Y - this.prevMouseY) / 10f * (float) (this.glScene.Radius / 4.0);
        this.glCGeo.Invalidate();
      }
      else if (e.Button == MouseButtons.Middle)
      {
        // Middle drag pans by one hundredth of the radius per pixel.
        this.targetOffset.Y -= (float) (this.glScene.Radius / 100.0 * (e.X - this.prevMouseX));
        this.targetOffset.X += (float) (this.glScene.Radius / 100.0 * (e.Y - this.prevMouseY));
        this.glCGeo.Invalidate();
      }
      // The stored position is updated for any button, so switching buttons mid-drag doesn't cause
      // a jump.
      this.prevMouseX = e.X;
      this.prevMouseY = e.Y;
    }

    private void glCGeo_MouseUp(object sender, MouseEventArgs e)
    {
      this.mouseDown = false;
    }

    private void glCGeo_MouseWheel(object sender, MouseEventArgs e)
    {
      if (this.glScene == null)
        return;
      // A delta of 120 moves Z by 1.2 quarter-radii, e.g. 3 units at Radius 10; a positive delta
      // moves the eye closer.
      this.eyeOffset.Z -= e.Delta / 100f * (float) (this.glScene.Radius / 4.0);
      this.glCGeo.Invalidate();
    }

    private void GLGeoControl_Load(object sender, EventArgs e)
    {
    }

    private void GLGeoControl_Paint(object sender, PaintEventArgs e)
    {
      // Repaints of the outer control are passed on to the inner GL control.
      this.glCGeo.Invalidate();
    }

    private double DirectionOfVector(Vector3D v)
    {
      double x = v.X;
      double y = v.Y;
      return Math.Atan2(y, x) * 180.0 / Math.PI;
    }

    /// <summary>
    /// Builds a symmetric frustum at the near plane: top = zNear · tan(fovy / 2) and right = top ·
    /// aspect. With fovy π/4, zNear 0.1 and aspect 1.5, top ≈ 0.0414 and right ≈ 0.0621. fovy must
    /// lie in (0, π].
    /// </summary>
    private static float[] CreatePerspectiveFieldOfView(float fovy, float aspect, float zNear, float zFar)
    {
      if (fovy <= 0.0 || fovy > Math.PI)
        throw new ArgumentOutOfRangeException(nameof (fovy));
      if (aspect <= 0.0)
        throw new ArgumentOutOfRangeException(nameof (aspect));
      if (zNear <= 0.0)
        throw new ArgumentOutOfRangeException(nameof (zNear));
      if (zFar <= 0.0)
        throw new ArgumentOutOfRangeException(nameof (zFar));
      float top = zNear * (float) Math.Tan(0.5 * fovy);
      float bottom = -top;
      float left = bottom * aspect;
      float right = top * aspect;
      return GLGeoControl.CreatePerspectiveOffCenter(left, right, bottom, top, zNear, zFar);
    }

    /// <summary>
    /// Returns a column-major 16-value matrix ready for LoadMatrixf. After division by w = -z, its
    /// depth row maps z = -zNear to 0 and z = -zFar to 1.
    /// </summary>
    public static float[] CreatePerspectiveOffCenter(float left, float right, float bottom, float top, float zNear, float zFar)
    {
      if (zNear <= 0.0)
        throw new ArgumentOutOfRangeException(nameof (zNear));
      if (zFar <= 0.0)
        throw new ArgumentOutOfRangeException(nameof (zFar));
      if (zNear >= zFar)
        throw new ArgumentOutOfRangeException(nameof (zNear));
      return new float[16]
      {
        2f * zNear / (right - left),
        0.0f,
        0.0f,
        0.0f,
        0.0f,
        2f * zNear / (top - bottom),
        0.0f,
        0.0f,
        (right + left) / (right - left),
        (top + bottom) / (top - bottom),
        zFar / (zNear - zFar),
        -1f,
        0.0f,
        0.0f,
        zNear * zFar / (zNear - zFar),
        0.0f
      };
    }

    /// <summary>
    /// Builds a column-major view matrix whose rows are the camera's side, up and backward axes,
    /// with translation -dot(axis, eye). For eye (0,0,50), target at the origin and up +Y, the axes
    /// are X, Y and Z and the translation is (0,0,-50). up must not be parallel to eye - target, or
    /// side becomes zero and normalizing gives NaN.
    /// </summary>
    public static float[] LookAt(Vector3D eye, Vector3D target, Vector3D up)
    {
      Vector3D forward = eye - target;
      forward.Normalize();
      Vector3D side = Vector3D.CrossProduct(up, forward);
      side.Normalize();
      Vector3D cameraUpAxis = Vector3D.CrossProduct(forward, side);
      cameraUpAxis.Normalize();
      return new float[16]
      {
        (float) side.X,
        (float) cameraUpAxis.X,
        (float) forward.X,
        0.0f,
        (float) side.Y,
        (float) cameraUpAxis.Y,
        (float) forward.Y,
        0.0f,
        (float) side.Z,
        (float) cameraUpAxis.Z,
        (float) forward.Z,
        0.0f,
        (float) -(side.X * eye.X + side.Y * eye.Y + side.Z * eye.Z),
        (float) -(cameraUpAxis.X * eye.X + cameraUpAxis.Y * eye.Y + cameraUpAxis.Z * eye.Z),
        (float) -(forward.X * eye.X + forward.Y * eye.Y + forward.Z * eye.Z),
        1f
      };
    }

    private void glCGeo_OpenGLDraw(object sender, RenderEventArgs args)
    {
      this.DrawScene();
    }

    /// <summary>
    /// Resizing the outer control only redraws; recreating the GL object happens through the inner
    /// control's Resize handler.
    /// </summary>
    private void GLGeoControl_Resize(object sender, EventArgs e)
    {
      try
      {
        this.GL.MakeCurrent();
        this.DrawScene();
      }
      catch
      {
      }
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
        this.components.Dispose();
      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds the inner control with rendering set to manual, so it draws only when the handlers
    /// below ask it to, and wires its paint, draw, resize and mouse-button events.
    /// </summary>
    private void InitializeComponent()
    {
      this.glCGeo = new OpenGLControl();
      ((ISupportInitialize) this.glCGeo).BeginInit();
      this.SuspendLayout();
      this.glCGeo.Dock = DockStyle.Fill;
      this.glCGeo.DrawFPS = false;
      this.glCGeo.Location = new Point(0, 0);
      this.glCGeo.Name = "glCGeo";
      this.glCGeo.RenderContextType = RenderContextType.NativeWindow;
      this.glCGeo.RenderTrigger = RenderTrigger.Manual;
      this.glCGeo.Size = new Size(150, 150);
      this.glCGeo.TabIndex = 0;
      this.glCGeo.OpenGLDraw += new RenderEventHandler(this.glCGeo_OpenGLDraw);
      this.glCGeo.Load += new EventHandler(this.glCGeo_Load);
      this.glCGeo.Paint += new PaintEventHandler(this.glCGeo_Paint);
      this.glCGeo.MouseDown += new MouseEventHandler(this.glCGeo_MouseDown);
      this.glCGeo.MouseMove += new MouseEventHandler(this.glCGeo_MouseMove);
      this.glCGeo.MouseUp += new MouseEventHandler(this.glCGeo_MouseUp);
      this.glCGeo.Resize += new EventHandler(this.glCGeo_Resize);
      this.Controls.Add(this.glCGeo);
      this.ForeColor = Color.White;
      this.Name = "GLGeoControl";
      this.Load += new EventHandler(this.GLGeoControl_Load);
      this.Paint += new PaintEventHandler(this.GLGeoControl_Paint);
      this.Resize += new EventHandler(this.GLGeoControl_Resize);
      ((ISupportInitialize) this.glCGeo).EndInit();
      this.ResumeLayout(false);
    }
  }
}
