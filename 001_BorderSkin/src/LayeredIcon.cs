/*
 * Draws the window icon as a fixed 16x16 image into the parent's skin buffer. Setting Icon
 * converts it to a bitmap and disposes the previous one. A null value is ignored and the old
 * bitmap is kept. Each draw renders the bitmap into a small scratch buffer, then copies that
 * buffer to the control's location. Any exception during drawing is swallowed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace BorderSkin
{
    public class LayeredIcon : LayeredControlBase
    {
        public Bitmap _IconBitmap;
        public GraphicsImage IconBuffer;

        public static readonly Size DefaultIconSize = new Size(16, 16);

        public LayeredIcon(SkinBorder Parent) : base(Parent) 
        { 
            IconBuffer = new GraphicsImage(DefaultIconSize);
        }

        public Icon Icon
        {
            set
            {
                if (value != null)
                {
                    if (_IconBitmap != null) Program.DisposeObject(_IconBitmap);
                    _IconBitmap = value.ToBitmap();
                }
            }
        }

        public override Size Size
        {
            get
            {
                // The size is always 16x16, whatever the size of the assigned icon.
                return DefaultIconSize;
            }
        }

        protected override void DrawControl()
        {
            try
            {
                if (_IconBitmap != null)
                {
                    SkinBuffer ToBuffer = Parent.SkinElement.Buffer;
                    Rectangle RD = new Rectangle();

                    // The bitmap is scaled into a 16x16 rectangle at the scratch buffer's origin.
                    RD.Size = DefaultIconSize;
                    // Clearing stops pixels from the previous draw showing through the transparent
                    // parts of the icon.
                    IconBuffer.Graphics.Clear(Color.Transparent);
                    IconBuffer.Graphics.DrawImage(_IconBitmap, RD);

                    // The same rectangle is moved to the control's location for the copy into the
                    // parent buffer.
                    RD.Location = Location;
                    ToBuffer.DCGraphics.DrawImage(IconBuffer.Image, RD);
                }
            }
            catch (Exception)
            {
            }
        }

        protected override void Dispose(bool disposing)
        {
            Program.DisposeObject(_IconBitmap);
            Program.DisposeObject(IconBuffer);
            
            base.Dispose(disposing);
        }
    }
}
