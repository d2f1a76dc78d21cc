/*
 * Keeps four SkinBorder forms around a TopLevelWindow and redraws them when its activation,
 * maximised or enabled state changes; title and icon changes redraw only the top border. Owners
 * write the wanted rectangle into UpdateBounds, and a 15 ms timer calls ApplyBounds, which lays
 * the borders outward from that rectangle and shows or hides them. Each state setter stores its
 * value before calling Update, so the borders redraw after the new value is in place.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// The skin of one window: four borders laid around it, following its bounds and state.
/// </summary>
public class SkinWindow : IDisposable
{
    public TopLevelWindow Parent;
    public BorderTheme Skin;
    public bool IsExcluded;
    public bool IsClosing;
    public bool IsMoving;
    /// <summary>
    /// The bounds the borders are to be laid at; a timer applies them.
    /// </summary>
    public Rectangle UpdateBounds;
    protected SkinBorder TopBorder;
    /// <summary>
    /// The order is Top, Left, Right, Bottom; ApplyBounds takes the side widths from indices 1 and
    /// 2 and the bottom height from index 3.
    /// </summary>
    private readonly SkinBorder[] Borders;
    private readonly Timer BoundsTimer = new Timer();
    /// <summary>
    /// Starts empty, so the first tick lays the borders out unless UpdateBounds is itself empty.
    /// </summary>
    private Rectangle LastBounds;
    private ActiveState _Activated;
    private bool _Maximized;
    private bool _Visible;
    private bool _Enabled = true;

    public SkinWindow(TopLevelWindow Parent, BorderTheme Skin, bool IsExcluded)
    {
        this.Parent = Parent;
        this.Skin = Skin;
        this.IsExcluded = IsExcluded;
        TopBorder = new SkinBorder(this, BorderType.Top, Skin.TopBorder, Skin);
        Borders = new SkinBorder[] { TopBorder, new SkinBorder(this, BorderType.Left, Skin.LeftBorder, Skin), new SkinBorder(this, BorderType.Right, Skin.RightBorder, Skin), new SkinBorder(this, BorderType.Bottom, Skin.BottomBorder, Skin) };
        UpdateBounds = Parent.Bounds;
        TopBorder.TitleButton.Text = Parent.Title;
        _Maximized = Parent.Maximized;
        _Enabled = Parent.Enabled;
        // Callers only write UpdateBounds; the timer moves the forms within about 15 ms.
        BoundsTimer.Interval = 15;
        BoundsTimer.Tick += OnBoundsTimerTick;
        BoundsTimer.Start();
    }

    public int Width
    {
        get { return UpdateBounds.Width; }
        // Takes effect on the next timer tick, not at once.
        set { UpdateBounds.Width = value; }
    }

    /// <summary>
    /// The height of the top side.
    /// </summary>
    public int TopIncreament
    {
        get { return TopBorder.SkinElement.FrameHeight; }
    }

    public ActiveState Activated
    {
        get { return _Activated; }
        set
        {
            _Activated = value;
            Update();
        }
    }

    public bool Maximized
    {
        get { return _Maximized; }
        set
        {
            _Maximized = value;
            Update();
        }
    }

    public Icon Icon
    {
        set
        {
            TopBorder.WindowIcon.Icon = value;
            TopBorder.Update();
        }
    }

    public virtual string Text
    {
        get { return TopBorder.TitleButton.Text; }
        set
        {
            TopBorder.TitleButton.Text = value;
            TopBorder.Update();
        }
    }

    public bool Visible
    {
        get { return _Visible; }
        set
        {
            _Visible = value;
            // Applied at once rather than on the next tick.
            ApplyBounds();
        }
    }

    public bool Enabled
    {
        get { return _Enabled; }
        set
        {
            _Enabled = value;
            Update();
        }
    }

    public void Update()
    {
        foreach (SkinBorder Border in Borders)
        {
            Border.Update();
        }
    }

    private void OnBoundsTimerTick(object sender, EventArgs e)
    {
        ApplyBounds();
    }

    /// <summary>
    /// Lays the borders around UpdateBounds when it changed, and shows them while the skin is
    /// visible and the window is not minimised.
    /// </summary>
    private void ApplyBounds()
    {
        if (UpdateBounds != LastBounds)
        {
            bool Resized = UpdateBounds.Size != LastBounds.Size;
            LastBounds = UpdateBounds;
            Rectangle R = UpdateBounds;
            int LeftWidth = Borders[1].SkinElement.FrameWidth;
            int RightWidth = Borders[2].SkinElement.FrameWidth;
            // With R at 100,100 sized 400x300, side widths of 8 and a top height of 30, the top
            // border lies at 92,70 sized 416x30 and the right border starts at X 500.
            TopBorder.Bounds = new Rectangle(R.X - LeftWidth, R.Y - TopIncreament, R.Width + LeftWidth + RightWidth, TopIncreament);
            Borders[1].Bounds = new Rectangle(R.X - LeftWidth, R.Y, LeftWidth, R.Height);
            Borders[2].Bounds = new Rectangle(R.Right, R.Y, RightWidth, R.Height);
            Borders[3].Bounds = new Rectangle(R.X - LeftWidth, R.Bottom, R.Width + LeftWidth + RightWidth, Borders[3].SkinElement.FrameHeight);
            // A pure move keeps the drawn images; only a change of size redraws the borders.
            if (Resized)
            {
                Update();
            }
        }
        // Borders are hidden while the window is minimised, and Visible is set only when it
        // differs, not on every tick.
        bool Show = _Visible && !Parent.Minimized;
        foreach (SkinBorder Border in Borders)
        {
            if (Border.Visible != Show)
            {
                Border.Visible = Show;
            }
        }
    }

    public void Dispose()
    {
        Dispose(true);
    }

    protected virtual void Dispose(bool disposing)
    {
        // The timer is disposed first, so no tick can reach borders that are already disposed.
        BoundsTimer.Dispose();
        foreach (SkinBorder Border in Borders)
        {
            Border.Dispose();
        }
    }
}
