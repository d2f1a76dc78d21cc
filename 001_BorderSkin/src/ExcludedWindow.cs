namespace BorderSkin;

/// <summary>
/// One line of [Include] or [Exclude]: a window class, with the skin it has of its own, if any.
/// </summary>
public class ExcludedWindow
{
    public BorderTheme Skin;

    public ExcludedWindow(string SkinName, string ColorScheme)
    {
        if (SkinName.Length > 0)
        {
            Skin = new BorderTheme(BorderTheme.GetSkinFolder(SkinName), ColorScheme);
        }
    }

    public bool HasSkin
    {
        get { return Skin != null; }
    }
}
