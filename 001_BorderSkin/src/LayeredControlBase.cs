using System;
using System.Drawing;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// A control drawn onto its border's buffer. The border routes the mouse to it.
/// </summary>
public class LayeredControlBase : IDisposable
{
    public delegate void MouseEnterEventHandler(object sender, MouseEventArgs e);
    public delegate void MouseLeaveEventHandler(object sender);
    public delegate void MouseDownEventHandler(object sender, MouseEventArgs e);
    public delegate void MouseUpEventHandler(object sender, MouseEventArgs e);

    public event MouseEnterEventHandler MouseEnter;
    public event MouseLeaveEventHandler MouseLeave;
    public event MouseDownEventHandler MouseDown;
    public event MouseUpEventHandler MouseUp;

    public SkinBorder Parent;
    public SkinElement SkinElement;
    public bool Enabled = true;
    public bool Hovered;
    public bool Pressed;

    public LayeredControlBase(SkinBorder Parent)
    {
        this.Parent = Parent;
    }

    public virtual Point Location
    {
        get { return SkinElement.GetLocation(Parent.Width, Size.Width); }
    }

    public virtual Size Size
    {
        get { return new Size(SkinElement.FrameWidth, SkinElement.FrameHeight); }
    }

    public virtual WinAPI.Rect ContentRect
    {
        get { return SkinElement.ContentRect; }
    }

    public void Redraw()
    {
        DrawControl();
    }

    public void PerformMouseEnter(MouseEventArgs e)
    {
        Hovered = true;
        MouseEnter?.Invoke(this, e);
    }

    public void PerformMouseLeave()
    {
        Hovered = false;
        MouseLeave?.Invoke(this);
    }

    public void PerformMouseDown(MouseEventArgs e)
    {
        Pressed = true;
        MouseDown?.Invoke(this, e);
    }

    public void PerformMouseUp(MouseEventArgs e)
    {
        Pressed = false;
        MouseUp?.Invoke(this, e);
    }

    protected virtual void DrawControl()
    {
    }

    public void Dispose()
    {
        Dispose(true);
    }

    protected virtual void Dispose(bool disposing)
    {
        Parent = null;
    }
}
