using System;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// Receives the window hook's messages and raises them as WindowsEvent on the UI thread.
/// </summary>
public static class WindowsHook
{
    public delegate void WindowsEventHandler(WindowsEvents WindowEvent, TopLevelWindow Window, IntPtr ExtendedData, ref int Result);
    public static event WindowsEventHandler WindowsEvent;

    // Held so the callback handed to the hook is not collected.
    private static WinAPI.HookProc Callback;
    private static Control UIThread;

    public static void Start()
    {
        UIThread = new Control();
        UIThread.CreateControl();
        Callback = new WinAPI.HookProc(OnHookMessage);
        WinAPI.InstallHook(Callback);
    }

    public static void Stop()
    {
        WinAPI.RemoveHook();
        Program.DisposeObject(UIThread);
    }

    private static int OnHookMessage(int Message, IntPtr Window, IntPtr ExtendedData)
    {
        // The hook may call from its own thread; the handlers run on the UI thread and the result
        // goes back to the hook.
        if (UIThread.InvokeRequired)
        {
            return (int)UIThread.Invoke(Callback, Message, Window, ExtendedData);
        }
        int Result = 0;
        WindowsEvent?.Invoke((WindowsEvents)Message, new TopLevelWindow(Window), ExtendedData, ref Result);
        return Result;
    }
}
