using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace BorderSkin;

/// <summary>
/// A 32-bit ARGB bitmap with a Graphics on it.
/// </summary>
public class GraphicsImage : IDisposable
{
    public Bitmap Image;
    public Graphics Graphics;

    public GraphicsImage(Size Size)
    {
        Image = new Bitmap(Size.Width, Size.Height, PixelFormat.Format32bppArgb);
        Graphics = Graphics.FromImage(Image);
    }

    public void Dispose()
    {
        Program.DisposeObject(Graphics);
        Program.DisposeObject(Image);
    }
}
