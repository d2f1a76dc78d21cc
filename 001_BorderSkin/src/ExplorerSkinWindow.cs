using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// The skin of an Explorer window: the Explorer theme, and a button on the top side that lists the
/// places the window has shown and navigates it to the one clicked.
/// </summary>
public class ExplorerSkinWindow : SkinWindow
{
    private const int NavigateCommand = 2;
    private readonly List<string> Places = new List<string>();
    private readonly ExplorerSkin Theme;
    private readonly LayeredButton RecentButton;

    public ExplorerSkinWindow(TopLevelWindow Parent, ExplorerSkin Skin) : base(Parent, Skin, false)
    {
        Theme = Skin;
        Places.Add(Parent.Title);
        RecentButton = new LayeredButton(TopBorder);
        RecentButton.SkinElement = Skin.DownArrowButton;
        RecentButton.DefaultLocation = true;
        RecentButton.SizeType = LayeredButton.SizingType.SizeToDefault;
        RecentButton.TextVisible = false;
        RecentButton.MouseUp += OnRecentButtonMouseUp;
        TopBorder.LayeredControls.Add(RecentButton);
        Theme.Box.Naviagte += OnNaviagte;
    }

    public static bool IsExplorerWindow(TopLevelWindow Window)
    {
        return Window.ClassName is "CabinetWClass" or "ExploreWClass";
    }

    public override string Text
    {
        get { return base.Text; }
        set
        {
            base.Text = value;
            if (!Places.Contains(value))
            {
                Places.Add(value);
            }
        }
    }

    private void OnRecentButtonMouseUp(object sender, MouseEventArgs e)
    {
        if (RecentButton.Hovered)
        {
            ShowRecentPlaces();
        }
    }

    /// <summary>
    /// Shows the theme's box under the button, with the places shown so far and the current one bold.
    /// </summary>
    public void ShowRecentPlaces()
    {
        SkinBox Box = Theme.Box;
        Box.Tag = this;
        Box.UseRecentIcon = true;
        Box.CurrentIndex = Places.IndexOf(Text);
        Box.List = new List<string>(Places);
        Box.Height = Math.Min(Places.Count, SkinBox.MaxListCount) * Box.BoxButton.FrameHeight;
        Box.Left = TopBorder.Left + RecentButton.Location.X;
        Box.Top = TopBorder.Top + RecentButton.Location.Y + RecentButton.Size.Height;
        Box.Show();
        Box.SetBounds(Box.Left, Box.Top, Box.Width, Box.Height);
        Box.Invalidate();
    }

    private void OnNaviagte(object sender, string Path)
    {
        // The box is the theme's, shared by its windows: the one that showed it navigates.
        if (Theme.Box.Tag != this)
        {
            return;
        }
        Theme.Box.Hide();
        Navigate(Path);
    }

    /// <summary>
    /// The path goes to the window's hook as data, since a message argument cannot hold it.
    /// </summary>
    public void Navigate(string Path)
    {
        WinAPI.COPYDATASTRUCT Data = new WinAPI.COPYDATASTRUCT();
        Data.dwData = (IntPtr)NavigateCommand;
        Data.lpData = Marshal.StringToHGlobalAuto(Path);
        Data.cbData = Marshal.SystemDefaultCharSize == 1 ? Encoding.UTF8.GetByteCount(Path) + 1 : (Path.Length + 1) * 2;
        WinAPI.SendMessage(Parent.Handle, WinAPI.WM_COPYDATA, IntPtr.Zero, ref Data);
        Marshal.FreeHGlobal(Data.lpData);
    }

    protected override void Dispose(bool disposing)
    {
        Theme.Box.Naviagte -= OnNaviagte;
        base.Dispose(disposing);
    }
}
