/*
 * Runs the program on a background STA thread and checks, with xUnit tests, how it skins windows
 * that a host library opens, retitles, moves and closes on text commands. Host starts that thread
 * once, waits until a control there has a handle, and then runs each test's body on that thread
 * with Invoke, so the program's event handlers and the test's asserts share one thread. Command
 * captures what the host prints for a command, and Pump lets WinForms timers run while a test
 * waits. After each test, Dispose closes every open host window and restores the settings file.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Xunit;

// The program's state is static and its windows are the stand-in's, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BorderSkin.Tests;

/// <summary>
/// The program as Program.Main joins it, on its own thread; each test runs its steps there, and
/// drives the stand-in's windows with the commands a user types.
/// </summary>
public static class Host
{
    private static readonly Control UIThread = Start();
    /// <summary>
    /// Read once, on first use of Host, before any test rewrites the file.
    /// </summary>
    public static readonly string DefaultSettings = File.ReadAllText(SkinPaths.SettingsFile);

    private static Control Start()
    {
        Control Created = null;
        ManualResetEventSlim Ready = new ManualResetEventSlim();
        // The control is created on the new thread so that Invoke runs work there. Ready is set
        // before Main starts, and Invoke calls wait until that thread pumps messages.
        Thread Program = new Thread(() =>
        {
            Created = new Control();
            Created.CreateControl();
            Ready.Set();
            BorderSkin.Program.Main();
        });
        // IsBackground lets the test process exit while Main is still running.
        Program.IsBackground = true;
        Program.SetApartmentState(ApartmentState.STA);
        Program.Start();
        Ready.Wait();
        return Created;
    }

    public static void Run(Action Steps)
    {
        // Invoke blocks until the steps finish on the program's thread and rethrows their
        // exceptions here, so a failed assert fails the test.
        UIThread.Invoke(Steps);
    }

    [DllImport("user32")]
    private static extern void HostCommand(string Line);
    [DllImport("libc")]
    private static extern int open(string Path, int Flags, int Mode);
    [DllImport("libc")]
    private static extern int dup(int File);
    [DllImport("libc")]
    private static extern int dup2(int File, int To);
    [DllImport("libc")]
    private static extern int close(int File);

    /// <summary>
    /// Runs one command and returns what the stand-in printed for it.
    /// </summary>
    public static string Command(string Line)
    {
        string Output = Path.GetTempFileName();
        int File = open(Output, 0x241, 0x180); // write only, create, truncate; rw for the owner
        // The host's printing goes to file descriptor 1 directly, so descriptor 1 itself is
        // pointed at the temporary file: dup keeps the old one, dup2 replaces it and close drops
        // the extra copy.
        int Saved = dup(1);
        dup2(File, 1);
        close(File);
        try
        {
            HostCommand(Line);
        }
        finally
        {
            // Restored even when HostCommand throws, so later output goes back to standard output.
            dup2(Saved, 1);
            close(Saved);
        }
        string Printed = System.IO.File.ReadAllText(Output).Trim();
        System.IO.File.Delete(Output);
        return Printed;
    }

    /// <summary>
    /// The window's line of the stand-in's table.
    /// </summary>
    public static string Listed(int Id)
    {
        // The trailing space keeps id 10 from matching the line of window 101; the result is null
        // when the window is not listed.
        return Command("list").Split('\n').FirstOrDefault(Line => Line.StartsWith(Id + " "));
    }

    public static TopLevelWindow Window(int Id)
    {
        // The window id serves as its handle, so this TopLevelWindow compares equal to the one the
        // program holds.
        return new TopLevelWindow((IntPtr)Id);
    }

    /// <summary>
    /// Writes settings.ini as a user would and has the program read it.
    /// </summary>
    public static void LoadSettings(string Text)
    {
        File.WriteAllText(SkinPaths.SettingsFile, Text);
        Settings.Load();
    }

    /// <summary>
    /// Lets the message loop run its timers until the condition holds or the time is up.
    /// </summary>
    public static void Pump(int Milliseconds, Func<bool> Until = null)
    {
        DateTime End = DateTime.Now.AddMilliseconds(Milliseconds);
        // Tests run inside Invoke on the program's thread, so its timers tick only while DoEvents
        // runs here; the loop ends early once Until returns true.
        while (DateTime.Now < End && (Until == null || !Until()))
        {
            Application.DoEvents();
            Thread.Sleep(5);
        }
    }

    public static SkinBorder TopBorder(SkinWindow Skin)
    {
        // First throws when no top border of that skin is open.
        return Application.OpenForms.OfType<SkinBorder>().First(Border => Border.Window == Skin && Border.Side == BorderType.Top);
    }
}

public class BorderSkinTests : IDisposable
{
    /// <summary>
    /// Closes every window of the stand-in and puts the settings back.
    /// </summary>
    public void Dispose()
    {
        // xUnit disposes the test class after each test, so this runs after every one; the list
        // ends with a line reading end, which is not a window.
        Host.Run(() =>
        {
            foreach (string Line in Host.Command("list").Split('\n').Where(Line => Line != "end"))
            {
                // The first field of each line is the window id.
                Host.Command("close " + Line.Split(' ')[0]);
            }
            Host.LoadSettings(Host.DefaultSettings);
        });
    }

    [Fact]
    public void NewWindowIsSkinnedAndItsEventsReachTheSkin() => Host.Run(() =>
    {
        // The fields after open are id, class name, X, Y, width, height and title, as the drag
        // test's expected bounds show.
        Host.Command("open 101 Notepad 100 100 400 300 Untitled");
        SkinWindow Skin = BorderSkiningManager.FindSkinWindow(Host.Window(101));
        Assert.NotNull(Skin);
        Assert.Contains("border=removed", Host.Listed(101));
        Host.Command("title 101 Readme");
        Assert.Equal("Readme", Skin.Text);
        Assert.Equal("30", Host.Command("size 101 500 350"));

        // Activation passing to its own border keeps the skin active; to another window, it does not.
        int Result = 0;
        BorderSkiningManager.Handler(WindowsEvents.DeActivating, Host.Window(101), Host.TopBorder(Skin).Handle, ref Result);
        Assert.Equal(ActiveState.Active, Skin.Activated);
        Host.Command("open 102 Paint 10 40 300 200 Picture");
        Assert.Equal(ActiveState.InActive, Skin.Activated);
        Host.Command("close 101");
        Assert.DoesNotContain(Skin, BorderSkiningManager.SkinnedWindows);
    });

    [Fact]
    public void IncludeAndExcludeListsChooseTheWindowsToSkin() => Host.Run(() =>
    {
        // An empty value excludes the class outright; WordPadClass with a value is still skinned
        // but marked IsExcluded.
        string Excluded = Host.DefaultSettings.Replace("[Exclude]", "[Exclude]\nNotepad=\nWordPadClass=Plain");
        Host.LoadSettings(Excluded);
        Host.Command("open 201 Notepad 10 40 300 200 Notes");
        Host.Command("open 202 WordPadClass 10 40 300 200 Letter");
        Host.Command("open 203 Paint 10 40 300 200 Picture");
        Assert.Null(BorderSkiningManager.FindSkinWindow(Host.Window(201)));
        Assert.True(BorderSkiningManager.FindSkinWindow(Host.Window(202)).IsExcluded);
        Assert.False(BorderSkiningManager.FindSkinWindow(Host.Window(203)).IsExcluded);

        // A class in both lists is skinned while [Include] lists anything; a class it omits is not.
        Host.LoadSettings(Excluded.Replace("[Include]", "[Include]\nNotepad="));
        Host.Command("open 204 Notepad 10 40 300 200 Notes");
        Host.Command("open 205 Paint 10 40 300 200 Picture");
        Assert.NotNull(BorderSkiningManager.FindSkinWindow(Host.Window(204)));
        Assert.Null(BorderSkiningManager.FindSkinWindow(Host.Window(205)));
    });

    [Fact]
    public void ShutDownDialogAndInvisibleWindowsAreNotSkinned() => Host.Run(() =>
    {
        // A window with this title stays unskinned; a new title, hiding and activation still leave
        // it unskinned, and only showing it again skins it.
        Host.Command("open 301 Notepad 10 40 300 200 Shut Down Windows");
        Assert.Null(BorderSkiningManager.FindSkinWindow(Host.Window(301)));
        Host.Command("title 301 Notes");
        Host.Command("show 301 0");
        Host.Command("activate 301");
        Assert.Null(BorderSkiningManager.FindSkinWindow(Host.Window(301)));
        Host.Command("show 301 1");
        Assert.NotNull(BorderSkiningManager.FindSkinWindow(Host.Window(301)));
    });

    [Fact]
    public void ExplorerWindowIsSkinnedAsExplorerAndItsRecentPlacesNavigate() => Host.Run(() =>
    {
        // The window opens at C:\Users and is retitled to C:\Windows. BorderSkiningManager leaves
        // it to ExplorerSkinningManager, and a click on the first recent place takes it back to
        // C:\Users.
        Host.Command(@"open 401 CabinetWClass 200 150 500 350 C:\Users");
        Host.Command(@"title 401 C:\Windows");
        Assert.Null(BorderSkiningManager.FindSkinWindow(Host.Window(401)));
        ExplorerSkinWindow Skin = (ExplorerSkinWindow)ExplorerSkinningManager.FindSkinWindow(Host.Window(401));
        Skin.ShowRecentPlaces();
        SkinBox Box = Settings.ExplorerSkin.Box;
        // A click on the first row, as the mouse on the box would.
        MouseEventArgs Click = new MouseEventArgs(MouseButtons.Left, 1, 20, Box.Controls[0].Top + 1, 0);
        // OnMouseClick is protected, so reflection calls it on the box directly.
        typeof(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Box, new object[] { Click });
        Assert.Equal(@"C:\Users", Host.Window(401).Title);
    });

    [Fact]
    public void SkinBoxListsDisplayNamesWithTheCurrentPlaceBold() => Host.Run(() =>
    {
        SkinBox Box = Settings.ExplorerSkin.Box;
        // CurrentIndex 2 makes the third place the bold one.
        Box.CurrentIndex = 2;
        Box.List = new List<string> { @"C:\", @"::{20D04FE0}\Documents", "/home/me/Music", "/home/me/" };
        // A drive root loses its trailing backslash, a path starting with :: and a slash path show
        // their last part, and a path ending in a slash stays whole.
        Assert.Equal(new[] { "C:", "Documents", "Music", "/home/me/" }, Box.Controls.Select(Button => Button.Text));
        Assert.Equal(new[] { false, false, true, false }, Box.Controls.Select(Button => Button.Bold));
        // More places than the box's eighteen rows, some named with one letter.
        Box.List = Enumerable.Range(0, 20).Select(Place => Place.ToString()).ToList();
        Assert.Equal(18, Box.Controls.Count);
    });

    [Fact]
    public void TurningBorderSkinningOffRestoresEveryBorder() => Host.Run(() =>
    {
        Host.Command("open 601 Notepad 10 40 300 200 Notes");
        Host.Command("open 602 Paint 10 40 300 200 Picture");
        // Switching BorderSkinning off in the file removes every skin and gives both windows their
        // own border back.
        Host.LoadSettings(Host.DefaultSettings.Replace("BorderSkinning=true", "BorderSkinning=false"));
        Assert.Empty(BorderSkiningManager.SkinnedWindows);
        Assert.Contains("border=own", Host.Listed(601));
        Assert.Contains("border=own", Host.Listed(602));
    });

    [Fact]
    public void DropAtTheLeftOrRightEdgeSnapsAndTheNextDragRestoresTheSize() => Host.Run(() =>
    {
        Host.Command("open 701 Notepad 300 200 500 350 Notes");
        Rectangle Area = Screen.GetWorkingArea(Point.Empty);
        Host.Command("drag 701");
        Cursor.Position = new Point(Area.X + 5, Area.Y + 300);
        Host.Command("move 701 5 300");
        Host.Command("drop 701");
        // A drop at the left edge fills the left half of the working area: a working area at 0,0
        // that is 1920 wide gives width 960.
        Assert.Equal(new Rectangle(Area.X, Area.Y, Area.Width / 2, Area.Height), Host.Window(701).Bounds);

        // Grabbed at half of its snapped width, it keeps the grip at half of its restored width.
        Cursor.Position = new Point(Area.X + Area.Width / 4, Area.Y + 300);
        Host.Command("drag 701");
        // With that area the grip is at X 480, so the restored 500 pixel window starts at 230.
        Assert.Equal(new Rectangle(Area.X + Area.Width / 4 - 250, Area.Y, 500, 350), Host.Window(701).Bounds);

        // Snapped right and grabbed a tenth of its width in, it keeps the grip a tenth of 500 in.
        Cursor.Position = new Point(Area.Right - 5, Area.Y + 300);
        Host.Command("move 701 900 300");
        Host.Command("drop 701");
        Rectangle Right = Host.Window(701).Bounds;
        Cursor.Position = new Point(Right.X + Right.Width / 10, Area.Y + 300);
        Host.Command("drag 701");
        Assert.Equal(Right.X + Right.Width / 10 - 50, Host.Window(701).Left);
    });

    [Fact]
    public void HideBarSettingReachesWindowsOfBothLists() => Host.Run(() =>
    {
        Host.Command("open 801 Notepad 10 40 300 200 Notes");
        Host.Command(@"open 802 CabinetWClass 10 40 300 200 C:\Users");
        // One settings change has to reach both an ordinary window and a CabinetWClass window.
        Host.LoadSettings(Host.DefaultSettings.Replace("HideAddressbar=false", "HideAddressbar=true"));
        Assert.Contains("addressbar=hidden", Host.Listed(801));
        Assert.Contains("addressbar=hidden", Host.Listed(802));
    });

    [Fact]
    public void HoverFadeEndsAndTheBorderStopsRedrawing() => Host.Run(() =>
    {
        Host.Command("open 901 Notepad 100 100 400 300 Notes");
        SkinBorder Top = Host.TopBorder(BorderSkiningManager.FindSkinWindow(Host.Window(901)));
        LayeredButton Close = Top.LayeredControls.OfType<LayeredButton>().First(Button => Button.Tag == "Close");
        Close.PerformMouseEnter(new MouseEventArgs(MouseButtons.None, 0, 0, 0, 0));
        // Waits up to 2 seconds for the fade to end.
        Host.Pump(2000, () => !Close.HoveringStarted);
        Assert.False(Close.HoveringStarted);
        Assert.Equal(ButtonState.Hover, Close.State);
        Image Shown = Top.BackgroundImage;
        // The same image object after 100 ms shows that the border stopped redrawing once the fade
        // ended.
        Host.Pump(100);
        Assert.Same(Shown, Top.BackgroundImage);
    });

    [Fact]
    public void LayeredButtonSizesToItsTextAndAlignsItRight() => Host.Run(() =>
    {
        Host.Command("open 1001 Notepad 100 100 400 300 Readme");
        SkinBorder Top = Host.TopBorder(BorderSkiningManager.FindSkinWindow(Host.Window(1001)));
        LayeredButton Title = Top.TitleButton;
        SkinElement Caption = Title.SkinElement;
        int Readme = SkinElement.TextWidth(Top.SkinElement, "Readme");
        // The title button is as wide as its measured text plus 8 pixels.
        Assert.Equal(Readme + 8, Title.Size.Width);

        // At the skin's width of 16, a short title stands at the right margin, a long one at the left.
        Title.SizeType = LayeredButton.SizingType.SizeToDefault;
        Caption.TextAlign = VerticalAlignment.right;
        try
        {
            Assert.Equal(Title.Location.X + 4, Title.TextBounds.X);
            Title.Text = "i";
            // If i measures 3 pixels, its text starts at Location.X + 9: the 16 pixel width less
            // the text and a 4 pixel right margin.
            Assert.Equal(Title.Location.X + 16 - SkinElement.TextWidth(Top.SkinElement, "i") - 4, Title.TextBounds.X);
        }
        finally
        {
            // The element is shared with later tests, so its alignment is put back even when an
            // assert fails.
            Caption.TextAlign = VerticalAlignment.left;
        }
    });

    [Fact]
    public void ExplorerSkinsAreListedAndTheirGeneralKeysRead() => Host.Run(() =>
    {
        string Copy = Path.Combine(SkinPaths.SkinsFolder, "Copied");
        Directory.CreateDirectory(Path.Combine(Copy, "Blue"));
        try
        {
            foreach (string Image in Directory.GetFiles(Path.Combine(SkinPaths.SkinsFolder, "Explorer", "Blue")))
            {
                File.Copy(Image, Path.Combine(Copy, "Blue", Path.GetFileName(Image)));
            }
            string Ini = File.ReadAllText(Path.Combine(SkinPaths.SkinsFolder, "Explorer", "skin.ini"));
            // Copies the Blue colour scheme and a skin.ini with two keys changed, so the values
            // read back can only come from the copy.
            File.WriteAllText(Path.Combine(Copy, "skin.ini"), Ini.Replace("DefaultSearchText=Search", "DefaultSearchText=Find").Replace("BreadcrumbRightArrowWidth=12", "BreadcrumbRightArrowWidth=9"));
            Assert.Equal(new[] { "Copied", "Explorer" }, ExplorerSkin.AllExplorerSkins.OrderBy(Name => Name));
            ExplorerSkin Theme = ExplorerSkin.LoadTheme("Copied", "Blue");
            Assert.Equal("Find", Theme.DefaultSearchText);
            Assert.Equal(9, Theme.RightArrowWidth);
            Theme.Dispose();
        }
        finally
        {
            // The copied skin is removed even when an assert fails, so the skin list stays as
            // other tests expect.
            Directory.Delete(Copy, true);
        }
    });

    [Fact]
    public void SettingsLoadRaisesChangedOnlyForChangedValues() => Host.Run(() =>
    {
        int MenuBar = 0, Snap = 0;
        Settings.SettingChangedEventHandler OnMenuBar = () => MenuBar++, OnSnap = () => Snap++;
        Settings.HideMenuBarChanged += OnMenuBar;
        Settings.AeroSnapChanged += OnSnap;
        Host.LoadSettings(Host.DefaultSettings.Replace("HideMenuBar=false", "HideMenuBar=true"));
        // A second Load of unchanged content must raise nothing more, so HideMenuBar counts 1 and
        // AeroSnap, which never changed, counts 0.
        Settings.Load();
        // The handlers are removed before the asserts, so a failure leaves no counter attached to
        // the static events.
        Settings.HideMenuBarChanged -= OnMenuBar;
        Settings.AeroSnapChanged -= OnSnap;
        Assert.Equal(1, MenuBar);
        Assert.Equal(0, Snap);
    });
}
