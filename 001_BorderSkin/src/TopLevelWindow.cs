/*
 * Wraps a window handle and reads or changes that window through user32 calls made on every
 * property access, so no value is cached and each read reflects the window at that moment.
 * Equality and hashing use only the handle.
 */
using System;
using System.Drawing;
using System.Text;

namespace BorderSkin;

/// <summary>
/// A window of another program, read and moved through user32. Two instances for the same handle
/// are equal.
/// </summary>
public class TopLevelWindow
{
    public readonly IntPtr Handle;

    public TopLevelWindow(IntPtr Handle)
    {
        this.Handle = Handle;
    }

    public string Title
    {
        get
        {
            // Titles longer than 511 characters come back cut off, because GetWindowText keeps
            // room for the terminating null.
            StringBuilder Text = new StringBuilder(512);
            WinAPI.GetWindowText(Handle, Text, Text.Capacity);
            return Text.ToString();
        }
    }

    public string ClassName
    {
        get
        {
            StringBuilder Name = new StringBuilder(256);
            WinAPI.GetClassName(Handle, Name, Name.Capacity);
            return Name.ToString();
        }
    }

    public Rectangle Bounds
    {
        get
        {
            // Converts the native edges to a Rectangle: edges 10, 20, 310, 220 give width 300 and
            // height 200.
            WinAPI.GetWindowRect(Handle, out WinAPI.Rect R);
            return Rectangle.FromLTRB(R.Left, R.Top, R.Right, R.Bottom);
        }
        set
        {
            // No z-order change and no activation, so moving the window does not bring it to the
            // front.
            WinAPI.SetWindowPos(Handle, IntPtr.Zero, value.X, value.Y, value.Width, value.Height, WinAPI.SWP_NOZORDER | WinAPI.SWP_NOACTIVATE);
        }
    }

    public int Left
    {
        get { return Bounds.Left; }
        // SWP_NOSIZE makes the zero width and height ignored, and Top is read again so only the
        // left edge moves.
        set { WinAPI.SetWindowPos(Handle, IntPtr.Zero, value, Bounds.Top, 0, 0, WinAPI.SWP_NOSIZE | WinAPI.SWP_NOZORDER | WinAPI.SWP_NOACTIVATE); }
    }

    public int Width
    {
        get { return Bounds.Width; }
    }

    public Size Size
    {
        set { WinAPI.SetWindowPos(Handle, IntPtr.Zero, 0, 0, value.Width, value.Height, WinAPI.SWP_NOMOVE | WinAPI.SWP_NOZORDER | WinAPI.SWP_NOACTIVATE); }
    }

    public bool Visible
    {
        get { return WinAPI.IsWindowVisible(Handle); }
    }

    public bool Minimized
    {
        get { return WinAPI.IsIconic(Handle); }
    }

    public bool Maximized
    {
        get { return WinAPI.IsZoomed(Handle); }
    }

    public bool Enabled
    {
        get { return WinAPI.IsWindowEnabled(Handle); }
    }

    public static bool operator ==(TopLevelWindow A, TopLevelWindow B)
    {
        // Two nulls are equal; one null never equals a window.
        if (A is null || B is null)
        {
            return A is null && B is null;
        }
        return A.Handle == B.Handle;
    }

    public static bool operator !=(TopLevelWindow A, TopLevelWindow B)
    {
        return !(A == B);
    }

    public override bool Equals(object obj)
    {
        return obj is TopLevelWindow Window && Window == this;
    }

    public override int GetHashCode()
    {
        return Handle.GetHashCode();
    }
}
