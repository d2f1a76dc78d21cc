/*
 * Keeps a skin window in step with the native window it covers. CheckNew decides from an incoming
 * event whether a window should be skinned. PrepareSkinWindow asks the parent to drop its border
 * and then shows the skin. Handler maps each later event of the parent onto the skin's state.
 * RemoveSkinWindow undoes this, optionally restoring the border and taking the skin off its
 * manager's list. The border request and its restore send the same message with BorderRemove as
 * wParam: lParam 1 removes the border and zero restores it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;

namespace BorderSkin;
public partial class SharedSkinningManager
{
  private const int BorderRemove = 1;
  public SharedSkinningManager()
  {
  }

  /// <summary>
  /// With RestoreBorder false, IsClosing is set true before Dispose; with it true, the parent gets
  /// its border back first and IsClosing is false. An ExplorerSkinWindow is removed from the
  /// explorer list, any other skin from the border list.
  /// </summary>
  public static void RemoveSkinWindow(SkinWindow Window, bool RemoveList = false, bool RestoreBorder = false)
  {
    if (RestoreBorder)
    {
      SharedSkinningManager.RestoreBorder(Window);
    }

    if (RemoveList)
    {
      if (Window is ExplorerSkinWindow)
      {
        ExplorerSkinningManager.SkinnedWindows.Remove(Window);
      }
      else
      {
        BorderSkiningManager.SkinnedWindows.Remove(Window);
      }
    }
    Window.IsClosing = !RestoreBorder;
    Window.Dispose();
  }

  /// <summary>
  /// Removes the window's own border, hides its bars as the settings say, then shows the skin.
  /// </summary>
  public static void PrepareSkinWindow(SkinWindow Window)
  {
    // lParam 1 asks the parent to remove its border; RestoreBorder sends the same message with
    // zero.
    WinAPI.SendMessage(Window.Parent.Handle, (int)WindowsEvents.Message, (IntPtr)BorderRemove, (IntPtr)1);
    // Wraps the one window in a list so the list-based bar update can be reused.
    HideBarsManager.UpdateFromList(new List<SkinWindow> { Window });
    Window.Visible = true;
    Window.Update();
  }

  public static void RestoreBorder(SkinWindow Window)
  {
    WinAPI.SendMessage(Window.Parent.Handle, (int)WindowsEvents.Message, (IntPtr)BorderRemove, IntPtr.Zero);
  }

  public static bool CheckNew(TopLevelWindow Window, WindowsEvents WindowEvent, nint ExtendedData)
  {
    // A window qualifies when it is turning visible (nonzero data), or when it is activating,
    // moving or resizing while already visible.
    bool becomingVisible = WindowEvent == WindowsEvents.VisibleChanging && ExtendedData != 0;
    bool changingWhileVisible = WindowEvent is WindowsEvents.Activating or WindowsEvents.LocationChanging or WindowsEvents.SizeChanging && Window.Visible;

    if (!becomingVisible && !changingWhileVisible)
    {
      return false;
    }

    // A window titled "Shut Down Windows" is never skinned.
    return Window.Title != "Shut Down Windows";
  }

  public static void Handler(SkinWindow FoundWindow, WindowsEvents WindowEvent, TopLevelWindow Window, nint ExtendedData, ref int Result)
  {
    switch (WindowEvent)
    {
      case WindowsEvents.Activating:
        {
          FoundWindow.Activated = ActiveState.Active;
          break;
        }

      case WindowsEvents.DeActivating:
        {
          // Losing focus to one of this skin's own border controls keeps the skin marked active.
          if (System.Windows.Forms.Control.FromHandle(ExtendedData) is not SkinBorder Border || Border.Window != FoundWindow)
          {
            FoundWindow.Activated = ActiveState.InActive;
          }
          break;
        }

      case WindowsEvents.Closed:
        {
          SharedSkinningManager.RemoveSkinWindow(FoundWindow, true, false);
          break;
        }

      case WindowsEvents.SizeMoveBegins:
        {
          FoundWindow.IsMoving = true;
          break;
        }

      case WindowsEvents.SizeMoveEnds:
        {
          FoundWindow.IsMoving = false;
          // Redrawn after a move only if either blur-on-move setting is set.
          if (Settings.DisableBlurOnMove || Settings.DisableFullBlurOnMove)
          {
            FoundWindow.Update();
          }
          break;
        }

      case WindowsEvents.ManualUpdate:
        {
          FoundWindow.Update();
          break;
        }

      case WindowsEvents.LocationChanging:
        {
          if (!Window.Minimized)
          {
            // ExtendedData packs the position as low word X and high word Y; for example,
            // 0x00C80064 gives X 100 and Y 200.
            FoundWindow.UpdateBounds.X = WinAPI.LoWord(ExtendedData);
            FoundWindow.UpdateBounds.Y = WinAPI.HiWord(ExtendedData);
          }
          break;
        }

      case WindowsEvents.SizeChanging:
        {
          if (!Window.Minimized)
          {
            // Width is set on the control itself, while the height only goes into UpdateBounds.
            FoundWindow.Width = WinAPI.LoWord(ExtendedData);
            FoundWindow.UpdateBounds.Height = WinAPI.HiWord(ExtendedData);
            // The skin's TopIncreament goes back to the caller; zero becomes 1, so a handled
            // resize never returns zero.
            Result = FoundWindow.TopIncreament;
            if (Result == 0)
            {
              Result = 1;
            }
          }
          break;
        }

      case WindowsEvents.Maximized:
        {
          if (Window.Maximized)
          {
            FoundWindow.Maximized = true;
          }
          else if (FoundWindow.Maximized && !Window.Maximized)
          {
            FoundWindow.Maximized = false;
          }
          break;
        }

      case WindowsEvents.IconChanging:
        {
          // A zero handle clears the icon instead of building one.
          if (ExtendedData == 0)
          {
            FoundWindow.Icon = null;
          }
          else
          {
            FoundWindow.Icon = Icon.FromHandle(ExtendedData);
          }
          break;
        }

      case WindowsEvents.TitleChanging:
        {
          FoundWindow.Text = Marshal.PtrToStringAuto(ExtendedData);
          break;
        }

      case WindowsEvents.VisibleChanging:
        {
          // While the parent is minimized, its visibility changes are ignored.
          if (!Window.Minimized)
          {
            FoundWindow.Visible = ExtendedData != 0;
          }
          break;
        }

      case WindowsEvents.EnabledChanging:
        {
          FoundWindow.Enabled = Window.Enabled;
          break;
        }
    }
    // Runs after every event, including ones no case matches.
    MemoryCleaner.Start();
  }
}
