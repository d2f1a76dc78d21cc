using System.Runtime.InteropServices;

namespace BorderSkin;

public static class ExtendedFileInfo
{
    /// <summary>
    /// The shell's display name of a path.
    /// </summary>
    public static string GetDisplayName(string Path)
    {
        WinAPI.SHFILEINFO Info = new WinAPI.SHFILEINFO();
        WinAPI.SHGetFileInfo(Path, 0, ref Info, (uint)Marshal.SizeOf(Info), WinAPI.SHGFI_DISPLAYNAME);
        return Info.szDisplayName;
    }
}
