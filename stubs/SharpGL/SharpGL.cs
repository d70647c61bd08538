// Stand-in for SharpGL (SharpGL.WinForms), the OpenGL renderer NorriRio's 3D viewer draws with.
// The real library is Windows-only and not served here. This plain stand-in has only the members
// the viewer calls: the control paints its background and raises OpenGLDraw, and the OpenGL
// calls draw nothing.
using System;
using System.ComponentModel;
using System.Windows.Forms;
using SharpGL.Enumerations;

namespace SharpGL
{
    public delegate void RenderEventHandler(object sender, RenderEventArgs args);

    public class RenderEventArgs : EventArgs
    {
        public RenderEventArgs(OpenGL gl) { OpenGL = gl; }

        public OpenGL OpenGL { get; private set; }
    }

    /// <summary>
    /// A control that raises OpenGLDraw each time it paints.
    /// </summary>
    public class OpenGLControl : UserControl, ISupportInitialize
    {
        public OpenGLControl() { OpenGL = new OpenGL(); }

        public OpenGL OpenGL { get; private set; }
        public bool DrawFPS { get; set; }
        public RenderContextType RenderContextType { get; set; }
        public RenderTrigger RenderTrigger { get; set; }

        public event RenderEventHandler OpenGLDraw;

        public void BeginInit() { }

        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (OpenGLDraw != null) OpenGLDraw(this, new RenderEventArgs(OpenGL));
        }
    }

    /// <summary>
    /// The OpenGL calls of the viewer. None of them draws anything.
    /// </summary>
    public class OpenGL
    {
        public string Renderer { get { return "SharpGL stand-in (draws nothing)"; } }
        public string Vendor { get { return "NorriRio stubs"; } }
        public string Version { get { return "stand-in"; } }

        public void MakeCurrent() { }
        public void ClearColor(float red, float green, float blue, float alpha) { }
        public void Clear(uint mask) { }
        public void Enable(uint cap) { }
        public void Hint(HintTarget target, HintMode mode) { }
        public void MatrixMode(MatrixMode mode) { }
        public void LoadMatrixf(float[] matrix) { }
        public void Rotate(float angle, float x, float y, float z) { }
        public void Translate(double x, double y, double z) { }
        public void ShadeModel(ShadeModel model) { }
        public void BlendFunc(BlendingSourceFactor source, BlendingDestinationFactor destination) { }
        public void DepthMask(byte flag) { }
        public void PolygonMode(FaceMode face, PolygonMode mode) { }
        public void Begin(BeginMode mode) { }
        public void End() { }
        public void Color(byte red, byte green, byte blue, byte alpha) { }
        public void Normal(double x, double y, double z) { }
        public void Vertex(double x, double y, double z) { }
        public void Flush() { }
        public void ReadPixels(int x, int y, int width, int height, uint format, uint type, IntPtr pixels) { }
    }
}

namespace SharpGL.Enumerations
{
    public enum RenderContextType { DIBSection, NativeWindow, HiddenWindow, FBO }
    public enum RenderTrigger { TimerBased, Manual }
    public enum BeginMode : uint { Lines = 0x0001, Triangles = 0x0004, Quads = 0x0007 }
    public enum MatrixMode : uint { Modelview = 0x1700, Projection = 0x1701 }
    public enum HintTarget : uint { PerspectiveCorrection = 0x0C50 }
    public enum HintMode : uint { Nicest = 0x1102 }
    public enum ShadeModel : uint { Smooth = 0x1D01 }
    public enum BlendingSourceFactor : uint { SrcAlpha = 0x0302 }
    public enum BlendingDestinationFactor : uint { OneMinusSrcAlpha = 0x0303 }
    public enum FaceMode : uint { FrontAndBack = 0x0408 }
    public enum PolygonMode : uint { Filled = 0x1B02 }
}
