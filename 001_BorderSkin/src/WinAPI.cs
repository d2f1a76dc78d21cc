/*
 * Declares the Windows messages, flags, structures and native functions the program calls through
 * P/Invoke, plus two helpers that split a packed value into signed 16 bit halves. The structs use
 * sequential layout so that their fields line up with the native structures they are passed as.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;

namespace BorderSkin;

/// <summary>
/// The Windows declarations that BorderSkin calls, under their Windows DLL names. Off Windows the
/// build places the stand-in from stubs/ under those names.
/// </summary>
public static class WinAPI
{
    public const int WM_COPYDATA = 0x004A;
    /// <summary>
    /// WM_SYSCOMMAND carries one of the SC_ values below as its command.
    /// </summary>
    public const int WM_SYSCOMMAND = 0x0112;
    public const int SC_MINIMIZE = 0xF020;
    public const int SC_MAXIMIZE = 0xF030;
    public const int SC_CLOSE = 0xF060;
    public const int SC_RESTORE = 0xF120;
    public const int SC_DRAGMOVE = 0xF012;
    /// <summary>
    /// The SWP_ values are bit flags and are combined with |, as TopLevelWindow does.
    /// </summary>
    public const uint SWP_NOSIZE = 0x0001;
    public const uint SWP_NOMOVE = 0x0002;
    public const uint SWP_NOZORDER = 0x0004;
    public const uint SWP_NOACTIVATE = 0x0010;

    /// <summary>
    /// The field order matches the native RECT: four edges, not a position with a width and height.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct Rect
    {
        public int Left;
        public int Top;
        public int Right;
        public int Bottom;
        public static readonly Rect Empty = new Rect();
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct BLENDFUNCTION
    {
        public byte BlendOp;
        public byte BlendFlags;
        public byte SourceConstantAlpha;
        public byte AlphaFormat;
    }

    /// <summary>
    /// Passed by reference with WM_COPYDATA through the second SendMessage overload; cbData is the
    /// byte count at lpData.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct COPYDATASTRUCT
    {
        public IntPtr dwData;
        public int cbData;
        public IntPtr lpData;
    }

    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    public struct SHFILEINFO
    {
        public IntPtr hIcon;
        public int iIcon;
        public uint dwAttributes;
        /// <summary>
        /// Fixed-length inline buffers of 260 and 80 characters, marshalled in the character width
        /// that CharSet.Auto picks.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string szDisplayName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
        public string szTypeName;
    }
    public const uint SHGFI_DISPLAYNAME = 0x000000200;

    /// <summary>
    /// The hook library calls back through this delegate; WindowsHook keeps its instance alive
    /// while the hook is installed.
    /// </summary>
    public delegate int HookProc(int Message, IntPtr Window, IntPtr ExtendedData);

    [DllImport("BorderSkinHook.dll")]
    public static extern bool InstallHook(HookProc Callback);
    [DllImport("BorderSkinHook.dll")]
    public static extern bool RemoveHook();

    /// <summary>
    /// AlphaBlend takes the BLENDFUNCTION by value, filled as SkinElement fills it.
    /// </summary>
    [DllImport("msimg32")]
    public static extern bool AlphaBlend(IntPtr hdcDest, int xDest, int yDest, int wDest, int hDest, IntPtr hdcSrc, int xSrc, int ySrc, int wSrc, int hSrc, BLENDFUNCTION Blend);
    [DllImport("gdi32")]
    public static extern bool BitBlt(IntPtr hdcDest, int xDest, int yDest, int Width, int Height, IntPtr hdcSrc, int xSrc, int ySrc, CopyPixelOperation Rop);

    [DllImport("user32", CharSet = CharSet.Auto)]
    public static extern int GetWindowText(IntPtr hWnd, StringBuilder Text, int MaxCount);
    [DllImport("user32", CharSet = CharSet.Auto)]
    public static extern int GetClassName(IntPtr hWnd, StringBuilder ClassName, int MaxCount);
    [DllImport("user32")]
    public static extern bool GetWindowRect(IntPtr hWnd, out Rect Bounds);
    [DllImport("user32")]
    public static extern bool SetWindowPos(IntPtr hWnd, IntPtr InsertAfter, int X, int Y, int cx, int cy, uint Flags);
    [DllImport("user32")]
    public static extern bool IsWindowVisible(IntPtr hWnd);
    [DllImport("user32")]
    public static extern bool IsIconic(IntPtr hWnd);
    [DllImport("user32")]
    public static extern bool IsZoomed(IntPtr hWnd);
    [DllImport("user32")]
    public static extern bool IsWindowEnabled(IntPtr hWnd);
    [DllImport("user32", CharSet = CharSet.Auto)]
    public static extern IntPtr SendMessage(IntPtr hWnd, int Msg, IntPtr wParam, IntPtr lParam);
    [DllImport("user32", CharSet = CharSet.Auto)]
    public static extern IntPtr SendMessage(IntPtr hWnd, int Msg, IntPtr wParam, ref COPYDATASTRUCT lParam);

    [DllImport("shell32", CharSet = CharSet.Auto)]
    public static extern IntPtr SHGetFileInfo(string Path, uint FileAttributes, ref SHFILEINFO Info, uint InfoSize, uint Flags);

    /// <summary>
    /// The cast to short sign-extends: for 0x0064FFF6, LoWord gives -10 and HiWord gives 100, so
    /// negative coordinates keep their sign.
    /// </summary>
    public static int LoWord(nint Value)
    {
        return (short)((long)Value & 0xFFFF);
    }

    public static int HiWord(nint Value)
    {
        return (short)(((long)Value >> 16) & 0xFFFF);
    }
}
