using System.Drawing;

namespace BorderSkin;

/// <summary>
/// The canvas a border is drawn on before it is shown.
/// </summary>
public class SkinBuffer : DCImage
{
    public Graphics DCGraphics;

    public SkinBuffer(Size Size) : base(Size)
    {
        DCGraphics = Graphics.FromHdc(DC);
    }

    protected override void Dispose(bool disposing)
    {
        Program.DisposeObject(DCGraphics);
        DCGraphics = null;
        base.Dispose(disposing);
    }
}
