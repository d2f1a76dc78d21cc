/*
 * Reads one named section of a skin.ini into an image, its row layout, placement, stretch margins
 * and text style, and draws rows of that image and text onto DCImage targets. The constructor
 * loads every value once and gets FrameHeight by splitting the image height into Frames rows.
 * ButtonState turns an active state and a button state into the Y of one row. DrawImage and
 * DrawButton pass that Y to DrawStretched, which cuts the row into nine pieces and scales them.
 * GetLocation and TextWidth help callers place controls, measuring text on the element's own
 * Buffer.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;

namespace BorderSkin;

/// <summary>
/// One section of skin.ini: an image whose rows (Frames) are states, drawn stretched with
/// StretchRect as fixed margins. The rows hold the button states (States of them, Normal first),
/// for the active window and then, where the image has them, for the inactive one.
/// </summary>
public class SkinElement : IDisposable
{
    public DCImage Image;
    /// <summary>
    /// The image drawn instead while the window is maximised (MaximizedImage), or null.
    /// </summary>
    public DCImage MaximizedImage;
    public int FrameWidth;
    public int FrameHeight;
    public int Frames;
    public int States;
    public int X;
    public int Y;
    public VerticalAlignment ElementAlign;
    public VerticalAlignment TextAlign;
    public WinAPI.Rect ContentRect;
    public WinAPI.Rect StretchRect;
    public WinAPI.BLENDFUNCTION Blend;
    public SkinBuffer Buffer;
    public Font Font;
    public Color TextColor;

    public SkinElement(IniFile SkinIni, string Name, string ColorSchemeFolder)
    {
        // The file name defaults to the section name plus .png and is looked up in the colour
        // scheme folder; a missing file makes the Bitmap constructor throw, so the element fails
        // to load.
        Image = LoadImage(Path.Combine(ColorSchemeFolder, SkinIni.GetValue(Name, "Image", Name + ".png")));
        string MaximizedFile = SkinIni.GetValue(Name, "MaximizedImage", "");
        if (MaximizedFile.Length > 0)
        {
            MaximizedImage = LoadImage(Path.Combine(ColorSchemeFolder, MaximizedFile));
        }
        // Frames and States are floored at 1, so the division below and States - 1 in ButtonState
        // never see zero or a negative count.
        Frames = Math.Max(SkinIni.GetValue(Name, "Frames", 1), 1);
        States = Math.Max(SkinIni.GetValue(Name, "States", 1), 1);
        FrameWidth = Image.Image.Width;
        // Integer division: a 90 pixel tall image with 4 frames gives 22 pixel rows, and the
        // bottom 2 pixels are never drawn.
        FrameHeight = Image.Image.Height / Frames;
        X = SkinIni.GetValue(Name, "X", 0);
        Y = SkinIni.GetValue(Name, "Y", 0);
        // Case is ignored, so left and Left both work; a value naming no VerticalAlignment member
        // makes Enum.Parse throw.
        ElementAlign = (VerticalAlignment)Enum.Parse(typeof(VerticalAlignment), SkinIni.GetValue(Name, "ElementAlign", "left"), true);
        TextAlign = (VerticalAlignment)Enum.Parse(typeof(VerticalAlignment), SkinIni.GetValue(Name, "TextAlign", "left"), true);
        // DrawStretched reads StretchRect as four margin widths, not as corner coordinates.
        ContentRect = ReadRect(SkinIni.GetValue(Name, "ContentRect", "0,0,0,0"));
        StretchRect = ReadRect(SkinIni.GetValue(Name, "StretchRect", "0,0,0,0"));
        Font = new Font(SkinIni.GetValue(Name, "Font", SystemFonts.CaptionFont.Name), SkinIni.GetValue(Name, "FontSize", 9));
        TextColor = Color.FromName(SkinIni.GetValue(Name, "TextColor", "Black"));
        Blend.SourceConstantAlpha = 255;
        Blend.AlphaFormat = 1;
        Buffer = new SkinBuffer(new Size(FrameWidth, FrameHeight));
    }

    /// <summary>
    /// The file is copied into a new DCImage through its device context, and the Bitmap is disposed
    /// so the file is not held open afterwards.
    /// </summary>
    private static DCImage LoadImage(string File)
    {
        using (Bitmap Source = new Bitmap(File))
        {
            DCImage Loaded = new DCImage(Source.Size);
            using (Graphics G = Graphics.FromHdc(Loaded.DC))
            {
                G.DrawImage(Source, new Rectangle(Point.Empty, Source.Size));
            }
            return Loaded;
        }
    }

    /// <summary>
    /// Fields are read as Left, Top, Right, Bottom; fewer than four parts or a non-number throws.
    /// </summary>
    private static WinAPI.Rect ReadRect(string Value)
    {
        string[] Parts = Value.Split(',');
        WinAPI.Rect R = new WinAPI.Rect();
        R.Left = int.Parse(Parts[0]);
        R.Top = int.Parse(Parts[1]);
        R.Right = int.Parse(Parts[2]);
        R.Bottom = int.Parse(Parts[3]);
        return R;
    }

    /// <summary>
    /// The source Y of the row for that state.
    /// </summary>
    public int ButtonState(ActiveState Active, ButtonState State)
    {
        // The state is clamped to 0 through States - 1. With States 4 and Frames 8, state 2 of an
        // inactive window moves to row 6 and the result is 6 * FrameHeight; with Frames 4 there is
        // no inactive block, so row 2 is used as for an active window.
        int Row = Math.Min(Math.Max((int)State, 0), States - 1);
        if (Active == ActiveState.InActive && Frames >= 2 * States)
        {
            Row += States;
        }
        // Clamping to the last row keeps the Y inside the image when Frames is not a multiple of
        // States.
        return Math.Min(Row, Frames - 1) * FrameHeight;
    }

    /// <summary>
    /// Fills the image from its top left corner with the state's normal row.
    /// </summary>
    public void DrawImage(DCImage Dest, ActiveState Active, int Width, int Height)
    {
        using (Graphics G = Graphics.FromHdc(Dest.DC))
        {
            // SourceCopy replaces the destination pixels, alpha included, instead of blending over
            // what the target held.
            G.CompositingMode = CompositingMode.SourceCopy;
            DrawStretched(G, Image, ButtonState(Active, BorderSkin.ButtonState.Normal), new Rectangle(0, 0, Width, Height), 255);
        }
    }

    public void DrawButton(DCImage Dest, ActiveState Active, ButtonState State, Point Location, int Width, bool Maximized, byte Opacity)
    {
        using (Graphics G = Graphics.FromHdc(Dest.DC))
        {
            // The maximised image is used only when the window is maximised and one was loaded; it
            // is cut with this element's FrameHeight and StretchRect, and the drawn height is
            // always one frame.
            DrawStretched(G, Maximized && MaximizedImage != null ? MaximizedImage : Image, ButtonState(Active, State), new Rectangle(Location.X, Location.Y, Width, FrameHeight), Opacity);
        }
    }

    private void DrawStretched(Graphics G, DCImage Source, int SourceY, Rectangle Target, byte Opacity)
    {
        G.InterpolationMode = InterpolationMode.NearestNeighbor;
        ColorMatrix Matrix = new ColorMatrix();
        // Matrix33 scales each pixel's alpha, so Opacity 128 draws the image at about half of its
        // own alpha.
        Matrix.Matrix33 = Opacity / 255f;
        using (ImageAttributes Attributes = new ImageAttributes())
        {
            Attributes.SetColorMatrix(Matrix);
            Attributes.SetWrapMode(WrapMode.TileFlipXY);
            // Three columns and three rows: the margins keep their size, the middle stretches.
            int[] SourceX = { 0, StretchRect.Left, FrameWidth - StretchRect.Right, FrameWidth };
            int[] SourceRowY = { 0, StretchRect.Top, FrameHeight - StretchRect.Bottom, FrameHeight };
            // With FrameWidth 30 and margins Left 5, Right 6, SourceX is 0, 5, 24, 30; a target at
            // X 100 that is 200 wide gives TargetX 100, 105, 294, 300, so the 19 pixel middle
            // column stretches to 189 pixels.
            int[] TargetX = { Target.Left, Target.Left + StretchRect.Left, Target.Right - StretchRect.Right, Target.Right };
            int[] TargetY = { Target.Top, Target.Top + StretchRect.Top, Target.Bottom - StretchRect.Bottom, Target.Bottom };
            for (int Column = 0; Column < 3; Column++)
            {
                for (int Row = 0; Row < 3; Row++)
                {
                    Rectangle To = Rectangle.FromLTRB(TargetX[Column], TargetY[Row], TargetX[Column + 1], TargetY[Row + 1]);
                    Rectangle From = Rectangle.FromLTRB(SourceX[Column], SourceY + SourceRowY[Row], SourceX[Column + 1], SourceY + SourceRowY[Row + 1]);
                    // Pieces with no area are skipped: a margin of 0, or a target narrower than
                    // both margins together, which makes the middle width negative.
                    if (To.Width > 0 && To.Height > 0 && From.Width > 0 && From.Height > 0)
                    {
                        // Cut out first, so the stretch samples no pixel of the next row.
                        using (Bitmap Part = Source.Image.Clone(From, PixelFormat.Format32bppArgb))
                        {
                            G.DrawImage(Part, To, 0, 0, From.Width, From.Height, GraphicsUnit.Pixel, Attributes);
                        }
                    }
                }
            }
        }
    }

    public void DrawText(string Text, Image Image, Graphics G, Point Location, Size Size, byte Opacity, bool Maximized)
    {
        using (SolidBrush Brush = new SolidBrush(Color.FromArgb(Opacity, TextColor)))
        using (StringFormat Format = new StringFormat(StringFormatFlags.NoWrap))
        {
            Format.Alignment = (StringAlignment)TextAlign;
            Format.LineAlignment = StringAlignment.Center;
            Format.Trimming = StringTrimming.EllipsisCharacter;
            G.TextRenderingHint = TextRenderingHint.AntiAliasGridFit;
            G.DrawString(Text, Font, Brush, new RectangleF(Location, Size), Format);
        }
    }

    public int TextWidth(string Text)
    {
        // Null or empty text measures 0; any other width is rounded up, so 41.2 becomes 42.
        if (string.IsNullOrEmpty(Text))
        {
            return 0;
        }
        return (int)Math.Ceiling(Buffer.DCGraphics.MeasureString(Text, Font).Width);
    }

    /// <summary>
    /// The width of the text in that element's font.
    /// </summary>
    public static int TextWidth(SkinElement Element, string Text)
    {
        return Element.TextWidth(Text);
    }

    /// <summary>
    /// Where a control of this element stands on a parent of that width: X from the aligned edge.
    /// </summary>
    public Point GetLocation(int ParentWidth, int Width)
    {
        // With ParentWidth 400, Width 20 and X 10, right alignment gives X 370 and center gives
        // 200; any other alignment uses X as it is, and Y is always taken as it is.
        switch (ElementAlign)
        {
            case VerticalAlignment.right:
                return new Point(ParentWidth - X - Width, Y);
            case VerticalAlignment.center:
                return new Point((ParentWidth - Width) / 2 + X, Y);
        }
        return new Point(X, Y);
    }

    public void Dispose()
    {
        Program.DisposeObject(Image);
        Program.DisposeObject(MaximizedImage);
        Program.DisposeObject(Buffer);
        Program.DisposeObject(Font);
    }
}
