using System;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// Collects garbage shortly after the last of a burst of events, once for the burst.
/// </summary>
public static class MemoryCleaner
{
    private static Timer CleanTimer;

    public static void Start()
    {
        if (CleanTimer == null)
        {
            CleanTimer = new Timer();
            CleanTimer.Interval = 1000;
            CleanTimer.Tick += OnCleanTimerTick;
        }
        CleanTimer.Stop();
        CleanTimer.Start();
    }

    private static void OnCleanTimerTick(object sender, EventArgs e)
    {
        CleanTimer.Stop();
        GC.Collect();
    }
}
