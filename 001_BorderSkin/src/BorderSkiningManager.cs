/*
 * Decides which top-level windows get a border skin and keeps the shared static list of skinned
 * windows. Load ties the Settings.BorderSkinning switch to Start and Stop, which attach or detach
 * Handler on WindowsHook.WindowsEvent, and Stop also removes every skinned window. For each event,
 * Handler reuses the SkinWindow already made for that window. Otherwise, if Check passes,
 * NewWindowDetected builds one from the include and exclude lists, and the event then goes to
 * SharedSkinningManager.
 */
using System;
using System.Collections.Generic;

namespace BorderSkin
{
    
    public class BorderSkiningManager
    {
        
        public static List<SkinWindow> SkinnedWindows = new List<SkinWindow>();
        
        public static void Load()
        {
            Settings.BorderSkinningChanged += OnSkinningChangedHandler;
            // Called once right away so the current setting takes effect at load time, not only at
            // the next change.
            OnSkinningChangedHandler();
        }
        
        public static void UnLoad()
        {
            Settings.BorderSkinningChanged -= OnSkinningChangedHandler;
            Stop();
        }
        
        public static void Start()
        {
            WindowsHook.WindowsEvent += Handler;
        }
        
        public static void Stop()
        {
            WindowsHook.WindowsEvent -= Handler;
            RemoveAllList();
        }
        
        /// <summary>
        /// Removes only the first window in each call, then starts a fresh enumeration and returns.
        /// The old enumerator is never advanced after the list may have changed, and the recursion
        /// stops at the first call that finds the list empty.
        /// </summary>
        public static void RemoveAllList()
        {
            foreach (SkinWindow Window in SkinnedWindows)
            {
                SharedSkinningManager.RemoveSkinWindow(Window, true, true);
                RemoveAllList();
                return;
            }
        }
        
        private static void OnSkinningChangedHandler()
        {
            // The two tests are exclusive, so exactly one of Start or Stop runs on each change.
            if (Settings.BorderSkinning)
            {
                Start();
            }
            if (!Settings.BorderSkinning)
            {
                Stop();
            }
        }
        
        public static SkinWindow CreateSkinWindow(TopLevelWindow Window, BorderTheme Skin, bool IsExcluded, WindowsEvents WindowEvent)
        {
            SkinWindow skinWindow = new SkinWindow(Window, Skin, IsExcluded);
            // The window is listed before preparation, so FindSkinWindow can already find it.
            SkinnedWindows.Add(skinWindow);
            SharedSkinningManager.PrepareSkinWindow(skinWindow);
            return skinWindow;
        }
        
        /// <summary>
        /// Linear search by Parent that returns the first match, or null when the window has no
        /// skin yet.
        /// </summary>
        public static SkinWindow FindSkinWindow(TopLevelWindow Window)
        {
            foreach (SkinWindow Skin in SkinnedWindows)
            {
                if (Skin.Parent == Window)
                {
                    return Skin;
                }
            }
            return null;
        }
        
        public static SkinWindow NewWindowDetected(TopLevelWindow Window, WindowsEvents WindowEvent)
        {
            // A non-empty include list overrides the exclude list. Only listed windows are
            // skinned, each with its own skin or the default Settings.Skin, and all other windows
            // get null.
            if (Settings.IncludeList.HasWindows)
            {
                ExcludedWindow Included = Settings.IncludeList[Window];
                if (Included != null)
                {
                    BorderTheme Theme = Settings.Skin;
                    if (Included.Skin != null)
                    {
                        Theme = Included.Skin;
                    }
                    return CreateSkinWindow(Window, Theme, false, WindowEvent);
                }
            }
            else
            {
                // Without an include list, unlisted windows get the default skin. A listed window
                // is skinned only if it carries its own skin, and is then flagged as excluded.
                ExcludedWindow Excluded = Settings.ExcludeList[Window];
                if (Excluded != null)
                {
                    if (Excluded.HasSkin)
                    {
                        return CreateSkinWindow(Window, Excluded.Skin, true, WindowEvent);
                    }
                }
                else
                {
                    return CreateSkinWindow(Window, Settings.Skin, false, WindowEvent);
                }
            }
            return null;
        }
        
        private static bool Check(TopLevelWindow Window, WindowsEvents WindowEvent, IntPtr Extended)
        {
            bool IsNew = SharedSkinningManager.CheckNew(Window, WindowEvent, Extended);
            bool IsExplorerSkinned = Settings.ExplorerSkinning && ExplorerSkinWindow.IsExplorerWindow(Window);
            // A window counts as a candidate only if SharedSkinningManager reports it as new and
            // it is not an Explorer window already covered by Explorer skinning.
            if (!IsNew || IsExplorerSkinned)
            {
                return false;
            }
            return true;
        }
        
        public static void Handler(WindowsEvents WindowEvent, TopLevelWindow Window, IntPtr ExtendedData, ref int Result)
        {
            SkinWindow Skin = FindSkinWindow(Window);
            // Check runs only for windows not yet skinned, so a known window is never rebuilt.
            if (Skin== null && Check(Window, WindowEvent, ExtendedData))
            {
                Skin = NewWindowDetected(Window, WindowEvent);
            }
            if (Skin!= null)
            {
                SharedSkinningManager.Handler(Skin, WindowEvent, Window, ExtendedData, ref Result);
            }
        }
    }
}
