using System;
using System.IO;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// Starts the managers over the window hook, and restores every border when the message loop ends
/// (Ctrl+C ends it).
/// </summary>
public static class Program
{
    private static Control UIThread;
    private static FileSystemWatcher SettingsWatcher;

    [STAThread]
    public static void Main()
    {
        UIThread = new Control();
        UIThread.CreateControl();
        // Mono sets up the terminal here, reading its reply before the hook reads commands there.
        Console.CancelKeyPress += OnCancelKeyPress;

        Settings.Load();
        WindowsHook.Start();
        BorderSkiningManager.Load();
        ExplorerSkinningManager.Load();
        AeroSnap.Load();
        HideBarsManager.Load();

        // Settings change only through the file, so the program reads it again when it changes.
        SettingsWatcher = new FileSystemWatcher(Path.GetDirectoryName(SkinPaths.SettingsFile), Path.GetFileName(SkinPaths.SettingsFile));
        SettingsWatcher.SynchronizingObject = UIThread;
        SettingsWatcher.Changed += OnSettingsFileChanged;
        SettingsWatcher.Created += OnSettingsFileChanged;
        SettingsWatcher.Renamed += OnSettingsFileChanged;
        SettingsWatcher.EnableRaisingEvents = true;

        Application.ApplicationExit += OnApplicationExit;
        Application.Run();
    }

    public static void DisposeObject(object Item)
    {
        if (Item is IDisposable Disposable)
        {
            Disposable.Dispose();
        }
    }

    private static void OnSettingsFileChanged(object sender, FileSystemEventArgs e)
    {
        Settings.Load();
    }

    private static void OnCancelKeyPress(object sender, ConsoleCancelEventArgs e)
    {
        // The message loop's own thread ends it; ApplicationExit then restores the borders.
        e.Cancel = true;
        UIThread.BeginInvoke(new MethodInvoker(Application.Exit));
    }

    private static void OnApplicationExit(object sender, EventArgs e)
    {
        DisposeObject(SettingsWatcher);
        HideBarsManager.UnLoad();
        AeroSnap.UnLoad();
        ExplorerSkinningManager.UnLoad();
        BorderSkiningManager.UnLoad();
        WindowsHook.Stop();
    }
}
