using System.IO;

namespace BorderSkin;

/// <summary>
/// The skins and the settings file lie beside the program.
/// </summary>
public static class SkinPaths
{
    public static string ProgramFolder
    {
        get { return new My.MyApplication().Info.DirectoryPath; }
    }

    public static string SkinsFolder
    {
        get { return Path.Combine(ProgramFolder, "Skins"); }
    }

    public static string SettingsFile
    {
        get { return Path.Combine(ProgramFolder, "settings.ini"); }
    }
}
