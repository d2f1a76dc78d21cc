using System;
using System.Collections.Generic;

namespace BorderSkin;

/// <summary>
/// Skins Explorer windows with the Explorer theme while ExplorerSkinning is on.
/// </summary>
public static class ExplorerSkinningManager
{
    public static List<SkinWindow> SkinnedWindows = new List<SkinWindow>();

    public static void Load()
    {
        Settings.ExplorerSkinningChanged += OnSkinningChangedHandler;
        OnSkinningChangedHandler();
    }

    public static void UnLoad()
    {
        Settings.ExplorerSkinningChanged -= OnSkinningChangedHandler;
        Stop();
    }

    public static void Start()
    {
        WindowsHook.WindowsEvent += Handler;
    }

    public static void Stop()
    {
        WindowsHook.WindowsEvent -= Handler;
        foreach (SkinWindow Window in SkinnedWindows.ToArray())
        {
            SharedSkinningManager.RemoveSkinWindow(Window, true, true);
        }
    }

    private static void OnSkinningChangedHandler()
    {
        if (Settings.ExplorerSkinning)
        {
            Start();
        }
        else
        {
            Stop();
        }
    }

    public static SkinWindow FindSkinWindow(TopLevelWindow Window)
    {
        return SkinnedWindows.Find(Skin => Skin.Parent == Window);
    }

    public static void Handler(WindowsEvents WindowEvent, TopLevelWindow Window, IntPtr ExtendedData, ref int Result)
    {
        SkinWindow Skin = FindSkinWindow(Window);
        if (Skin == null && ExplorerSkinWindow.IsExplorerWindow(Window) && SharedSkinningManager.CheckNew(Window, WindowEvent, ExtendedData))
        {
            Skin = new ExplorerSkinWindow(Window, Settings.ExplorerSkin);
            SkinnedWindows.Add(Skin);
            SharedSkinningManager.PrepareSkinWindow(Skin);
        }
        if (Skin != null)
        {
            SharedSkinningManager.Handler(Skin, WindowEvent, Window, ExtendedData, ref Result);
        }
    }
}
