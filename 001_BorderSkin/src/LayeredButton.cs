/*
 * Draws a skinned text button into the parent border's buffer and sizes it in one of three ways:
 * to its measured text, to a fixed right-hand slice width, or to the skin's own size. Setting Text
 * measures the string once and caches the width, which Size and TextBounds read on every draw.
 * Draw either alpha-blends a slice of the skin frame itself or defers to the base drawing, and
 * then lays the text inside TextBounds. Location keeps the base Y but takes X from Left unless
 * DefaultLocation is set.
 */
using System;
using System.Windows.Forms;

namespace BorderSkin
{
    public class LayeredButton : LayeredButtonBase
    {
        private string _Text;
        /// <summary>
        /// Cached by the Text setter and zero until Text is first set, so a SizeToText button
        /// starts only as wide as its stretch margins.
        /// </summary>
        private int TextWidth;
        public int Left;
        public int RightWidth;
        public bool DefaultLocation;
        public SizingType SizeType;
        public bool TextVisible;
        public string Tag;

        public LayeredButton(SkinBorder Parent) : base(Parent)
        {
            DefaultLocation = false;
            SizeType = SizingType.SizeToText;
            TextVisible = true;
        }

        public enum SizingType : int
        {
            SizeToText,
            SizeToDefault,
            SizeToRightWidth
        }

        protected override void Draw(ButtonState State, byte Opacity)
        {
            if (SizeType == SizingType.SizeToRightWidth)
            {
                SkinElement.Blend.SourceConstantAlpha = Opacity;
                // Takes the rightmost RightWidth pixels of the frame, e.g. FrameWidth 40 and
                // RightWidth 12 give source X 28; a right-aligned element reads from X 0 instead.
                int Source = SkinElement.FrameWidth - RightWidth;
                if (SkinElement.ElementAlign == VerticalAlignment.right) Source = 0;
                // The source Y comes from SkinElement.ButtonState for the activation and button
                // state, and source and destination sizes match, so the slice is copied without
                // stretching.
                WinAPI.AlphaBlend(Parent.BufferImage.DC, Location.X, Location.Y, RightWidth, SkinElement.FrameHeight, SkinElement.Image.DC, Source, SkinElement.ButtonState(Parent.Activated, State), RightWidth, SkinElement.FrameHeight, SkinElement.Blend);
            }
            else
            {
                base.Draw(State, Opacity);
            }
            // Text is drawn after the background for every sizing mode, so it sits on top of the
            // blended frame.
            if (TextVisible)
            {
                DrawText(Opacity);
            }
        }

        public void DrawText(byte Opacity)
        {
            System.Drawing.Rectangle Bounds = TextBounds;
            SkinElement.DrawText(Text, Parent.SkinElement.Buffer.Image, Parent.SkinElement.Buffer.DCGraphics, Bounds.Location, Bounds.Size, Opacity, Parent.Maximized);

        }

        public System.Drawing.Rectangle TextBounds
        {
            get
            {
                System.Drawing.Rectangle Bounds = new System.Drawing.Rectangle();
                System.Drawing.Point P = Location;
                System.Drawing.Size S = Size;
                if (SkinElement.TextAlign == VerticalAlignment.right)
                {
                    // Right-aligned text is pushed to the right inset only when it fits, e.g.
                    // width 100, TextWidth 40 and right inset 5 give X offset 55; wider text falls
                    // back to the left inset.
                    if (TextWidth < Size.Width)
                    {
                        Bounds.X = P.X + (S.Width - (TextWidth + SkinElement.ContentRect.Right));
                    }
                    else
                    {
                        Bounds.X = P.X + SkinElement.ContentRect.Left;
                    }
                }
                else
                {
                    Bounds.X = P.X + SkinElement.ContentRect.Left;
                }
                Bounds.Y = P.Y + SkinElement.ContentRect.Top;
                // The box size is the button size minus the skin's content insets on each side,
                // whatever the alignment.
                Bounds.Width = S.Width - (SkinElement.ContentRect.Right + SkinElement.ContentRect.Left);
                Bounds.Height = S.Height - (SkinElement.ContentRect.Bottom + SkinElement.ContentRect.Top);
                return Bounds;
            }
        }

        public override WinAPI.Rect ContentRect
        {
            // The button reports no content inset of its own; TextBounds uses the skin element's
            // ContentRect instead.
            get { return WinAPI.Rect.Empty; }
        }

        public override System.Drawing.Point Location
        {
            get
            {
                System.Drawing.Point TheLocation = base.Location;
                if (!DefaultLocation)
                {
                    TheLocation.X = Left;
                }
                return TheLocation;
            }
        }

        public override System.Drawing.Size Size
        {
            get
            {
                System.Drawing.Size TheSize = base.Size;
                if (SizeType == SizingType.SizeToText)
                {
                    // Only the width changes and the height stays the base height, e.g. TextWidth
                    // 40 with stretch margins 6 and 6 gives width 52.
                    TheSize.Width = TextWidth + SkinElement.StretchRect.Left + SkinElement.StretchRect.Right;
                }
                else if (SizeType == SizingType.SizeToRightWidth)
                {
                    TheSize.Width = RightWidth;
                }
                return TheSize;
            }
        }

        public string Text 
        { 
            get
            {
                return _Text;
            }
            set
            {
                _Text = value;
                // Measured against the parent's skin element, so SkinElement and Parent must be
                // ready before Text is assigned.
                TextWidth = SkinElement.TextWidth(Parent.SkinElement, Text);
            }
        }
    }
}
