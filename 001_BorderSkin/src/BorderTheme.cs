using System;
using System.IO;

namespace BorderSkin;

/// <summary>
/// A skin folder: skin.ini, and a folder of images for each colour scheme.
/// </summary>
public class BorderTheme : IDisposable
{
    public IniFile SkinIni;
    public string SkinPath;
    public string ColorScheme;
    public SkinElement TopBorder;
    public SkinElement LeftBorder;
    public SkinElement RightBorder;
    public SkinElement BottomBorder;
    public SkinElement Caption;
    public SkinElement CloseButton;
    public SkinElement MaximizeButton;
    public SkinElement MinimizeButton;

    public BorderTheme(string SkinPath, string ColorScheme)
    {
        this.SkinPath = SkinPath;
        this.ColorScheme = ColorScheme;
        SkinIni = new IniFile(Path.Combine(SkinPath, "skin.ini"));
        TopBorder = GetSkinElement("Top");
        LeftBorder = GetSkinElement("Left");
        RightBorder = GetSkinElement("Right");
        BottomBorder = GetSkinElement("Bottom");
        Caption = GetSkinElement("Caption");
        CloseButton = GetSkinElement("Close-Button");
        MaximizeButton = GetSkinElement("Maximize-Button");
        MinimizeButton = GetSkinElement("Minimize-Button");
    }

    public SkinElement GetSkinElement(string Name)
    {
        return new SkinElement(SkinIni, Name, Path.Combine(SkinPath, ColorScheme));
    }

    public static string GetSkinFolder(string SkinName)
    {
        return Path.Combine(SkinPaths.SkinsFolder, SkinName);
    }

    public void Dispose()
    {
        Dispose(true);
    }

    protected virtual void Dispose(bool disposing)
    {
        Program.DisposeObject(TopBorder);
        Program.DisposeObject(LeftBorder);
        Program.DisposeObject(RightBorder);
        Program.DisposeObject(BottomBorder);
        Program.DisposeObject(Caption);
        Program.DisposeObject(CloseButton);
        Program.DisposeObject(MaximizeButton);
        Program.DisposeObject(MinimizeButton);
    }
}
