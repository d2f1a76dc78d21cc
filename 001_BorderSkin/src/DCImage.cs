using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace BorderSkin;

/// <summary>
/// A 32-bit ARGB bitmap with the device context of a Graphics on it, for BitBlt, AlphaBlend and
/// Graphics.FromHdc.
/// </summary>
public class DCImage : IDisposable
{
    public Bitmap Image;
    public IntPtr DC;
    private Graphics ImageGraphics;

    public DCImage(Size Size)
    {
        Image = new Bitmap(Math.Max(Size.Width, 1), Math.Max(Size.Height, 1), PixelFormat.Format32bppArgb);
        ImageGraphics = Graphics.FromImage(Image);
        DC = ImageGraphics.GetHdc();
        // A Graphics whose device context is still out cannot be finalized; Dispose releases both.
        GC.SuppressFinalize(ImageGraphics);
    }

    public void Dispose()
    {
        Dispose(true);
    }

    protected virtual void Dispose(bool disposing)
    {
        if (ImageGraphics != null)
        {
            ImageGraphics.ReleaseHdc(DC);
            ImageGraphics.Dispose();
            Image.Dispose();
            ImageGraphics = null;
            DC = IntPtr.Zero;
        }
    }
}
