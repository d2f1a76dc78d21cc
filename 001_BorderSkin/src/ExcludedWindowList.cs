using System;
using System.Collections.Generic;

namespace BorderSkin;

/// <summary>
/// A section of settings.ini that lists window classes, one a line: ClassName=SkinName.
/// </summary>
public class ExcludedWindowList
{
    private readonly Dictionary<string, ExcludedWindow> Windows = new Dictionary<string, ExcludedWindow>(StringComparer.OrdinalIgnoreCase);

    public ExcludedWindowList(IniFile Ini, string Section, string ColorScheme)
    {
        foreach (string ClassName in Ini.GetKeys(Section))
        {
            Windows[ClassName] = new ExcludedWindow(Ini.GetValue(Section, ClassName, ""), ColorScheme);
        }
    }

    public bool HasWindows
    {
        get { return Windows.Count > 0; }
    }

    /// <summary>
    /// The entry for the window's class, or null.
    /// </summary>
    public ExcludedWindow this[TopLevelWindow Window]
    {
        get
        {
            Windows.TryGetValue(Window.ClassName, out ExcludedWindow Entry);
            return Entry;
        }
    }
}
