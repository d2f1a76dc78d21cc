/*
 * Snaps top-level windows to the left half, right half or full working area when they are dragged
 * to a screen edge, driven by events from WindowsHook. Load builds a translucent, borderless,
 * topmost preview form and ties the hook handler to Settings.AeroSnap. When a drag starts,
 * detection is switched on and a window snapped earlier gets its saved size back. Each location
 * change then tests the cursor against edge zones and moves or hides the preview. When the move
 * ends, the window is snapped and its previous size is recorded in SnappedWindows.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

namespace BorderSkin
{
    public partial class AeroSnap
    {

        public struct SnapInfo
        {
            public TopLevelWindow Window;
            public System.Drawing.Size RestoreSize;
        }

        /// <summary>
        /// Translucent form laid over the target rectangle during a drag; Load creates and styles
        /// the instance in use.
        /// </summary>
        private static Form SnappedPreview = new System.Windows.Forms.Form();
        /// <summary>
        /// Windows currently snapped, each with its pre-snap size; SnapWindow adds an entry and
        /// OnStartMoving removes it at that window's next drag.
        /// </summary>
        private static List<SnapInfo> SnappedWindows = new List<SnapInfo>();
        /// <summary>
        /// Depth in pixels of each snap zone, measured inward from the left, right and top edges of
        /// the working area.
        /// </summary>
        private static int SnapEdgesIncrement = 30;
        /// <summary>
        /// True from a drag start to the end of the move, so location changes outside a drag never
        /// show the preview.
        /// </summary>
        private static bool StartDetection;
        private static TopLevelWindow CurrentSnapped;

        /// <summary>
        /// Must run before events arrive; the final OnSettingsHandler call applies the current
        /// setting at once rather than waiting for a change.
        /// </summary>
        public static void Load()
        {
            Settings.AeroSnapChanged += OnSettingsHandler;

            SnappedPreview = new System.Windows.Forms.Form();
            SnappedPreview.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            SnappedPreview.ShowInTaskbar = false;
            SnappedPreview.BackColor = System.Drawing.Color.LightSkyBlue;
            // Empty bounds until UpdateSnapPreview gives the preview its first target rectangle.
            SnappedPreview.DesktopBounds = new Rectangle();
            SnappedPreview.Opacity = 0.5D;
            SnappedPreview.TopMost = true;

            OnSettingsHandler();
        }
        /// <summary>
        /// Removes the settings subscription and disposes the preview, then detaches the hook
        /// handler.
        /// </summary>
        public static void UnLoad()
        {
            Settings.AeroSnapChanged -= OnSettingsHandler;

            Program.DisposeObject(SnappedPreview);
            Stop();
        }

        public static void Start()
        {
            WindowsHook.WindowsEvent += Handler;
        }
        public static void Stop()
        {
            WindowsHook.WindowsEvent -= Handler;
        }

        /// <summary>
        /// Attaches the hook handler when Settings.AeroSnap is true and detaches it when it is
        /// false.
        /// </summary>
        public static void OnSettingsHandler()
        {
            if (Settings.AeroSnap)
            {
                Start();
            }
            if (!Settings.AeroSnap)
            {
                Stop();
            }
        }

        public enum SnapType
        {
            Right,
            Top,
            Left,
            None
        }


        /// <summary>
        /// Only these three events are handled; ExtendedData and Result are not read.
        /// </summary>
        public static void Handler(WindowsEvents WindowEvent, TopLevelWindow Window, IntPtr ExtendedData, ref int Result)
        {
            switch (WindowEvent)
            {
                case WindowsEvents.SysCommandDrag:
                    OnStartMoving(Window);
                    break;
                
                case WindowsEvents.LocationChanging:
                    OnMoving();
                    break;

                case WindowsEvents.SizeMoveEnds:
                    OnEndMoving(Window);
                    break;
            }
        }

        /// <summary>
        /// Only the first matching entry is restored; the break also keeps the foreach from
        /// continuing over a list it has just modified.
        /// </summary>
        public static void OnStartMoving(TopLevelWindow Window)
        {
            StartDetection = true;

            foreach (var SnappedInfo in SnappedWindows)
            {
                // The cursor's offset in the window is scaled by the ratio of the restore width to the current
                // width. For example, with a restore width of 800, a current width of 960 and the cursor 600
                // from the window's left edge, NewLeftLocation is 500. After the resize the window then shifts
                // right by 100, to keep roughly the same relative grip point under the cursor.
                if (SnappedInfo.Window == Window)
                {
                    //restore window proportionally
                    int GripX = Cursor.Position.X - Window.Left;
                    // The product is cast to double before dividing, so the quotient is not
                    // truncated; Math.Round then gives the nearest pixel.
                    int NewLeftLocation = (int)Math.Round((double)(SnappedInfo.RestoreSize.Width * GripX) / Window.Width);
                    Window.Size = SnappedInfo.RestoreSize;
                    Window.Left += GripX - NewLeftLocation;

                    SnappedWindows.Remove(SnappedInfo);
                    break;
                }
            }
        }

        public static void OnMoving()
        {
            if (StartDetection)
            {
                SnapType SnapResult = TestSnap();
                UpdateSnapPreview(SnapResult);
            }
        }

        /// <summary>
        /// The snap type comes from the cursor position at the moment the move ends.
        /// </summary>
        public static void OnEndMoving(TopLevelWindow Window)
        {
            StartDetection = false;
            SnapWindow(Window, TestSnap());
        }

        /// <summary>
        /// A window snapped to a side or the top keeps its size to be restored at the next drag.
        /// </summary>
        public static void SnapWindow(TopLevelWindow Window, SnapType Type)
        {
            // The preview is hidden whether or not a snap happens.
            SnappedPreview.Hide();
            if (Type != SnapType.None)
            {
                SnapInfo Info = new SnapInfo();
                Info.Window = Window;
                // Read before the bounds are replaced, so the stored size is the window's size
                // before snapping.
                Info.RestoreSize = Window.Bounds.Size;
                SnappedWindows.Add(Info);
                Window.Bounds = GetSnapRectangle(Type);
            }
        }

        private static Rectangle GetCurrentWorkingArea()
        {
            // Snap targets follow the display under the cursor, not the display the window started
            // on.
            return Screen.GetWorkingArea(Cursor.Position);
        }

        private static Rectangle LeftSnapBounds
        {
            get
            {
                Rectangle CurrentWorkingArea = GetCurrentWorkingArea();
                // A width of 1920 gives 960; 1365 gives 682.5, which decimal Math.Round rounds to
                // the even value 682.
                CurrentWorkingArea.Width = (int)Math.Round((decimal)CurrentWorkingArea.Width/2);
                return CurrentWorkingArea;
            }
        }
        private static Rectangle TopSnapBounds
        {
            get
            {
                Rectangle CurrentWorkingArea = GetCurrentWorkingArea();
                return CurrentWorkingArea;
            }
        }
        private static Rectangle RightSnapBounds
        {
            get
            {
                Rectangle CurrentWorkingArea = GetCurrentWorkingArea();
                CurrentWorkingArea.Width = (int)Math.Round((decimal)CurrentWorkingArea.Width / 2);
                // With a working area at X 0 and width 1920, the right half starts at 960 and is
                // 960 wide.
                CurrentWorkingArea.X += CurrentWorkingArea.Width;
                return CurrentWorkingArea;
            }
        }

        private static Rectangle GetSnapRectangle(SnapType SnapType)
        {
            switch (SnapType)
            {
                case SnapType.Left:
                    return LeftSnapBounds;
                case SnapType.Top:
                    return TopSnapBounds;
                case SnapType.Right:
                    return RightSnapBounds;
            }

            // Reached only for None; neither caller passes None here.
            return new Rectangle();
        }

        /// <summary>
        /// Checks run left, right, then top, so a cursor in a top corner snaps to that side. With a
        /// working area at (0,0) and width 1920, X from 0 to 30 gives Left, X from 1890 to 1920
        /// gives Right, and Y from 0 to 30 gives Top. All bounds are inclusive.
        /// </summary>
        private static SnapType TestSnap()
        {
            if (Cursor.Position.X >= LeftSnapBounds.X)
            {
                if (Cursor.Position.X <= LeftSnapBounds.X + SnapEdgesIncrement)
                {
                    return SnapType.Left;
                }
            }
            if (Cursor.Position.X >= RightSnapBounds.X + RightSnapBounds.Width - SnapEdgesIncrement)
            {
                if (Cursor.Position.X <= RightSnapBounds.X + RightSnapBounds.Width)
                {
                    return SnapType.Right;
                }
            }
            if (Cursor.Position.Y >= TopSnapBounds.Y)
            {
                if (Cursor.Position.Y <= TopSnapBounds.Y + SnapEdgesIncrement)
                {
                    return SnapType.Top;
                }
            }
            return SnapType.None;
        }

        private static void UpdateSnapPreview(SnapType Type)
        {
            if (Type == SnapType.None)
            {
                SnappedPreview.Hide();
            }
            else
            {
                SnappedPreview.DesktopBounds = GetSnapRectangle(Type);
                SnappedPreview.Show();
            }
        }
    }
}
