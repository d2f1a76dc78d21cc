/*
 * Applies the hide-menu-bar and hide-address-bar settings to skinned windows. Load subscribes to
 * both setting-change events, so a change to either one resends both flags to every window in the
 * Explorer and border skinned lists.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace BorderSkin
{
    public partial class HideBarsManager
    {
        /// <summary>
        /// Command codes sent as wParam of the WindowsEvents.Message message; lParam is 1 when the
        /// matching setting is on and 0 otherwise.
        /// </summary>
        private const int HideMenuBarCommand = 3;
        private const int HideAddressBarCommand = 4;

        public static void Load()
        {
            Settings.HideMenuBarChanged += UpdateExplorerWindows;
            Settings.HideAddressbarChanged += UpdateExplorerWindows;
        }

        public static void UnLoad()
        {
            Settings.HideMenuBarChanged -= UpdateExplorerWindows;
            Settings.HideAddressbarChanged -= UpdateExplorerWindows;
        }

        public static void UpdateExplorerWindows()
        {
            UpdateFromList(ExplorerSkinningManager.SkinnedWindows);
            UpdateFromList(BorderSkiningManager.SkinnedWindows);
        }

        /// <summary>
        /// Sends each window's hook the hide-bar commands of the current settings.
        /// </summary>
        public static void UpdateFromList(List<SkinWindow> Windows)
        {
            foreach (SkinWindow Window in Windows)
            {
                // Sent to each window's Parent handle; SendMessage waits until that window has
                // handled the message.
                WinAPI.SendMessage(Window.Parent.Handle, (int)WindowsEvents.Message, (IntPtr)HideMenuBarCommand, (IntPtr)(Settings.HideMenuBar ? 1 : 0));
                WinAPI.SendMessage(Window.Parent.Handle, (int)WindowsEvents.Message, (IntPtr)HideAddressBarCommand, (IntPtr)(Settings.HideAddressbar ? 1 : 0));
            }
        }
    }
}
