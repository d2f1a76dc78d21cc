using System.Collections.Generic;

namespace BorderSkin;

/// <summary>
/// The settings in settings.ini. A setter raises its Changed event only when the value changes.
/// </summary>
public static class Settings
{
    public delegate void SettingChangedEventHandler();

    public static event SettingChangedEventHandler BorderSkinningChanged;
    public static event SettingChangedEventHandler AeroSnapChanged;
    public static event SettingChangedEventHandler ExplorerSkinningChanged;
    public static event SettingChangedEventHandler HideMenuBarChanged;
    public static event SettingChangedEventHandler HideAddressbarChanged;

    private const string General = "General";
    private static bool _BorderSkinning;
    private static bool _AeroSnap;
    private static bool _ExplorerSkinning;
    private static bool _HideMenuBar;
    private static bool _HideAddressbar;
    private static string LoadedSkin;
    private static string LoadedExplorerSkin;

    public static bool DisableBlurOnMove;
    public static bool DisableFullBlurOnMove;
    public static BorderTheme Skin;
    public static ExplorerSkin ExplorerSkin;
    public static ExcludedWindowList IncludeList;
    public static ExcludedWindowList ExcludeList;

    public static bool BorderSkinning
    {
        get { return _BorderSkinning; }
        set { SetValue(ref _BorderSkinning, value, BorderSkinningChanged); }
    }

    public static bool AeroSnap
    {
        get { return _AeroSnap; }
        set { SetValue(ref _AeroSnap, value, AeroSnapChanged); }
    }

    public static bool ExplorerSkinning
    {
        get { return _ExplorerSkinning; }
        set { SetValue(ref _ExplorerSkinning, value, ExplorerSkinningChanged); }
    }

    public static bool HideMenuBar
    {
        get { return _HideMenuBar; }
        set { SetValue(ref _HideMenuBar, value, HideMenuBarChanged); }
    }

    public static bool HideAddressbar
    {
        get { return _HideAddressbar; }
        set { SetValue(ref _HideAddressbar, value, HideAddressbarChanged); }
    }

    private static void SetValue(ref bool Field, bool Value, SettingChangedEventHandler Changed)
    {
        if (Field != Value)
        {
            Field = Value;
            Changed?.Invoke();
        }
    }

    public static void Load()
    {
        IniFile Ini = new IniFile(SkinPaths.SettingsFile);
        string ColorScheme = Ini.GetValue(General, "ColorScheme", "Blue");

        // The themes are loaded again only when their names change.
        string SkinName = Ini.GetValue(General, "Skin", "Plain");
        string SkinKey = SkinName + "\\" + ColorScheme;
        if (LoadedSkin != SkinKey)
        {
            Skin = new BorderTheme(BorderTheme.GetSkinFolder(SkinName), ColorScheme);
            LoadedSkin = SkinKey;
        }
        string ExplorerSkinName = Ini.GetValue(General, "ExplorerSkin", "");
        if (!ExplorerSkin.IsExplorerSkin(ExplorerSkinName))
        {
            List<string> ExplorerSkins = ExplorerSkin.AllExplorerSkins;
            ExplorerSkinName = ExplorerSkins.Count > 0 ? ExplorerSkins[0] : null;
        }
        string ExplorerSkinKey = ExplorerSkinName + "\\" + ColorScheme;
        if (ExplorerSkinName != null && LoadedExplorerSkin != ExplorerSkinKey)
        {
            ExplorerSkin = ExplorerSkin.LoadTheme(ExplorerSkinName, ColorScheme);
            LoadedExplorerSkin = ExplorerSkinKey;
        }
        IncludeList = new ExcludedWindowList(Ini, "Include", ColorScheme);
        ExcludeList = new ExcludedWindowList(Ini, "Exclude", ColorScheme);

        DisableBlurOnMove = Ini.GetValue(General, "DisableBlurOnMove", false);
        DisableFullBlurOnMove = Ini.GetValue(General, "DisableFullBlurOnMove", false);
        BorderSkinning = Ini.GetValue(General, "BorderSkinning", true);
        AeroSnap = Ini.GetValue(General, "AeroSnap", true);
        ExplorerSkinning = Ini.GetValue(General, "ExplorerSkinning", true);
        HideMenuBar = Ini.GetValue(General, "HideMenuBar", false);
        HideAddressbar = Ini.GetValue(General, "HideAddressbar", false);
    }
}
