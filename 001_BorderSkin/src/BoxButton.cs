using System;
using System.Drawing;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// A row of a SkinBox: a place, with its recent-places icon and its display name.
/// </summary>
public class BoxButton : IDisposable
{
    public SkinElement SkinElement;
    public string Text;
    public string Path;
    public ButtonState RecentState = ButtonState.None;
    public bool Bold;
    public bool Checked;
    public int Top;
    public ButtonState State = ButtonState.Normal;
    public event MouseEventHandler MouseClick;
    private SkinBox Owner;

    public BoxButton(SkinBox Owner)
    {
        this.Owner = Owner;
        Owner.MouseClick += OnOwnerMouseClick;
    }

    private void OnOwnerMouseClick(object sender, MouseEventArgs e)
    {
        if (Owner.Controls.Contains(this) && e.Y >= Top && e.Y < Top + SkinElement.FrameHeight)
        {
            MouseClick?.Invoke(this, e);
        }
    }

    public void Draw(DCImage Image, Graphics G)
    {
        WinAPI.Rect Content = Owner.SkinElement.ContentRect;
        int Left = Content.Left;
        int Width = Owner.Width - Content.Left - Content.Right;
        SkinElement.DrawButton(Image, ActiveState.Active, Checked ? ButtonState.Pressed : State, new Point(Left, Top), Width, false, 255);
        if (Owner.UseRecentIcon)
        {
            if (RecentState != ButtonState.None)
            {
                Owner.RecentIconElement.DrawButton(Image, ActiveState.Active, RecentState, new Point(Left, Top), Owner.RecentIconElement.FrameWidth, false, 255);
            }
            Left += Owner.RecentIconElement.FrameWidth;
        }
        using (Font TextFont = new Font(SkinElement.Font, Bold ? FontStyle.Bold : FontStyle.Regular))
        using (SolidBrush Brush = new SolidBrush(SkinElement.TextColor))
        using (StringFormat Format = new StringFormat(StringFormatFlags.NoWrap))
        {
            Format.LineAlignment = StringAlignment.Center;
            Format.Trimming = StringTrimming.EllipsisCharacter;
            Rectangle Bounds = Rectangle.FromLTRB(Left + SkinElement.ContentRect.Left, Top, Content.Left + Width - SkinElement.ContentRect.Right, Top + SkinElement.FrameHeight);
            G.DrawString(Text, TextFont, Brush, Bounds, Format);
        }
    }

    public void Dispose()
    {
        if (Owner != null)
        {
            Owner.MouseClick -= OnOwnerMouseClick;
            Owner = null;
        }
    }
}
