/*
 * Draws a dropdown list of paths as a borderless popup of the Win32 menu window class, painting
 * its skin background and item buttons itself. Setting List builds one BoxButton per path into
 * AllControls, sizes the box to the longest text and sets the scroll range; UpdateListItems then
 * puts up to MaxListCount buttons from the scroll value into Controls, stacked vertically.
 * Clicking a shown button raises Naviagte with its path, and losing activation hides the box.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.IO;


namespace BorderSkin
{
    /// <summary>
    /// This enables me some more accurate design control for certian elements.
    /// Basically instead of using a win32 dropdown function (which I do use
    /// some times for other things) I now draw them my self, on a form 
    /// using the menu window class to make it nice-looking and stuff...COOL.
    /// </summary>
    public class SkinBox : Form
	{
		public delegate void NaviagteEventHandler(object sender, string Path);
		/// <summary>
		/// Holds the geometry that Left, Top, Width, Height and Size read and write, in place of
		/// the form's own bounds.
		/// </summary>
		private Rectangle _Bounds;
		public SkinElement SkinElement;
		public SkinElement BoxButton;
		public SkinElement RecentIconElement;
		
		/// <summary>
		/// Hides Form.Controls, which is why the scroll bar is added through base.Controls.
		/// </summary>
		public List<BoxButton> Controls;//These are the visible controls that can display on screen
		private List<BoxButton> AllControls;//This hold ALL the controls
		
		private List<string> _List;
		/// <summary>
		/// Index in List of the current location, drawn bold; the List setter reads it, so it must
		/// be set first.
		/// </summary>
		public int CurrentIndex;
		public bool AlsoChecked;
		public bool UseRecentIcon;
		
		public const int MaxListCount = 18;
		private const int MaxWidth = 230;
		private const int MinWidth = 130;
		
		public event NaviagteEventHandler Naviagte;
        private VScrollBar _VScrollBar;

        public virtual VScrollBar VScrollBar
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _VScrollBar;
            }
            // Moves the ValueChanged handler from the old bar to the new one, so only the assigned
            // bar drives UpdateListItems.
            [System.Diagnostics.DebuggerNonUserCode(),System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                EventHandler _VScrollBar_ValueChanged_event = new EventHandler(VScrollBar_ValueChanged);
                if (_VScrollBar != null)
                {
                    _VScrollBar.ValueChanged -= _VScrollBar_ValueChanged_event;
                }
                _VScrollBar = value;
                if (_VScrollBar != null)
                {
                    _VScrollBar.ValueChanged += _VScrollBar_ValueChanged_event;
                }
            }
        }


        public SkinBox(SkinElement Box, SkinElement BoxButton, SkinElement Icons)
		{
			this.MouseLeave += new  System.EventHandler(SkinBox_MouseLeave);
		    this.Deactivate += new System.EventHandler(SkinBox_Deactivate);
        	this.SkinElement = Box;
			this.BoxButton = BoxButton;
		    RecentIconElement = Icons;
			AllControls = new List<BoxButton>();
			Controls = new List<BoxButton>();
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.VScrollBar = new VScrollBar();	
			this.VScrollBar.Enabled = true;
			this.VScrollBar.Visible = true;
			this.VScrollBar.Minimum = 0;
			this.VScrollBar.Value = 0;
			this.VScrollBar.SmallChange = 1;
			this.VScrollBar.LargeChange = 1;
			// The bar's left edge and height are set later by UpdateScrollBarBounds whenever Width
			// or Height is assigned.
			this.VScrollBar.Top = this.SkinElement.ContentRect.Top;
			base.Controls.Add(this.VScrollBar);
		}
				
		protected override void Dispose(bool disposing)
		{
			this._Bounds =	default(Rectangle);
			this.SkinElement = null;
			this.BoxButton = null;
			base.Dispose(disposing);
		}	
				
		/// <summary>
		/// Uses the menu window class "#32768" and fixed style bits instead of the form's defaults.
		/// </summary>
		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				cp.ClassName = "#32768";
				cp.Style = unchecked((int)0x86000000);
				cp.ExStyle = 0x88;
				return cp;
			}
		}
		
		/// <summary>
		/// Paints background and shown buttons into an off-screen DCImage, then copies it in one
		/// BitBlt; the size comes from _Bounds.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{	
			DCImage BG = new DCImage(Size);
			Graphics G = Graphics.FromHdc(BG.DC);
			this.SkinElement.DrawImage(BG, ActiveState.Active,this.Width, this.Height);
			foreach (BoxButton Button in Controls)
			{
				Button.Draw(BG, G);
			}
			WinAPI.BitBlt(e.Graphics.GetHdc(),0,0,this.Width,this.Height, BG.DC,0,0, CopyPixelOperation.SourceCopy);
			e.Graphics.ReleaseHdc();
			BG.Dispose();
			G.Dispose();
		}
		
		public void DeActivate()
		{
			this.Hide();
		}
		
		public void OnButtonsClick(object sender, MouseEventArgs e)
		{
			BoxButton MyButton = (BoxButton)sender;
			this.Naviagte?.Invoke(this, MyButton.Path);
		}
		
		public Rectangle Bounds
		{
            get { return _Bounds; }
            set { _Bounds = value;}
		}
		
		public Size Size { get { return this._Bounds.Size; } }
		
		public int Left
		{
			get{return this.Bounds.Left;}
			set{this._Bounds.X = value;}
		}
		
		public int Top
		{
			get { return this._Bounds.Top; }
			set { this._Bounds.Y = value; }
		}
		
		/// <summary>
		/// Clamps to MinWidth..MaxWidth: 300 becomes 230 and 50 becomes 130.
		/// </summary>
		public int Width
		{
			get{return this.Bounds.Width;}
			set
			{
				this._Bounds.Width = value;
				if (this.Width > MaxWidth)
				{
					this._Bounds.Width = MaxWidth;
				}
				else if (this.Width < MinWidth)
				{
					this._Bounds.Width = MinWidth;
				}
				this.UpdateScrollBarBounds();
			}
		}
		
		/// <summary>
		/// The value is the content height; the skin's top and bottom content margins are added, so
		/// 100 with margins 4 and 6 stores 110.
		/// </summary>
		public int Height
		{
			get{ return this.Bounds.Height;}
			set
			{
				this._Bounds.Height = value;
				this._Bounds.Height += (this.SkinElement.ContentRect.Top + this.SkinElement.ContentRect.Bottom);
				this.UpdateScrollBarBounds();
			}
		}
		
		/// <summary>
		/// Disposes all old buttons, then builds one per path. A path with "::" or ending in a
		/// drive root like "C:\" goes through ExtendedFileInfo.GetDisplayName, "C:\Work\Docs" shows
		/// "Docs", and one with no file name part shows in full.
		/// </summary>
		public List<string> List
		{
			get { return this._List; }
			set
			{
				this._List = value;
				this.RemoveControls(true);
				String Longest = "";
				int cur;
				int loopTo = checked (this.List.Count - 1);
				for (cur = 0; cur <= loopTo; cur++)
				{
					string Path = List[cur];
					string DisplayText = Path;
					BoxButton MyBoxButton = new BoxButton(this);
					MyBoxButton.SkinElement = this.BoxButton;
					if (DisplayText.Contains("::"))
						DisplayText = ExtendedFileInfo.GetDisplayName(DisplayText);
					else if (Path.Length > 1 && Path[Path.Length-2] == ':' && Path[Path.Length-1] == '\\')
						DisplayText = ExtendedFileInfo.GetDisplayName(Path);
					else if (System.IO.Path.GetFileName(Path).Length > 0)
						DisplayText = System.IO.Path.GetFileName(Path);
					else
						DisplayText = Path;
		
					MyBoxButton.Text = DisplayText;
					MyBoxButton.Path = Path;
					
					if (UseRecentIcon)
					{
						if (List.IndexOf(Path) > this.CurrentIndex)
							MyBoxButton.RecentState = ButtonState.Pressed;	// Back
						else if (List.IndexOf(Path) > this.CurrentIndex)
							MyBoxButton.RecentState = ButtonState.Normal;  // Foreward
						else if (List.IndexOf(Path) < this.CurrentIndex)
							MyBoxButton.RecentState = ButtonState.Hover; // Else, a previous visited place
					}
					if (List.IndexOf(Path) == this.CurrentIndex)
					{
						MyBoxButton.Bold = true;
						MyBoxButton.Checked = this.AlsoChecked;
					}
					if (DisplayText.Length > Longest.Length) { Longest = DisplayText; }
					AllControls.Add(MyBoxButton);
				}
				// Fits the longest text plus the stretch margins, then passes through the Width
				// clamp.
				this.Width = SkinElement.TextWidth(Longest) + this.SkinElement.StretchRect.Left + this.SkinElement.StretchRect.Right;
				// With 25 paths the maximum is 7, so scroll values 0 to 7 show items 0–17 up to
				// 7–24; with 18 or fewer it stays 0.
				this.VScrollBar.Maximum = Math.Max(0, this.List.Count - MaxListCount);
				this.UpdateListItems();
			}
		}
		
		/// <summary>
		/// Unhooks and clears the shown buttons, then places items from the scroll value on, each
		/// one frame height below the last.
		/// </summary>
		private void UpdateListItems()
		{
			RemoveControls(false);	
			int loopTo;
			int cur;
			int TopPos = this.SkinElement.ContentRect.Top;
			loopTo = checked (this.VScrollBar.Value + MaxListCount - 1);
			// A list shorter than MaxListCount shows every item.
			if (this.List.Count < MaxListCount) { loopTo = checked (this.List.Count - 1); }
			BoxButton B;
			
			for (cur = this.VScrollBar.Value; cur <= loopTo; cur++)
			{
				B = AllControls[cur];
				B.SkinElement = this.BoxButton;
				B.Top = TopPos;
				// RemoveControls removes this handler before the next rebuild, so a button never
				// stacks click handlers.
				B.MouseClick += OnButtonsClick;
				this.Controls.Add(B);
				TopPos = TopPos + this.BoxButton.FrameHeight;
			}
			Invalidate();
		}
		
		private void UpdateScrollBarBounds()
		{
			SkinElement S = this.SkinElement;
			// Keeps the bar inside the content area on the side ElementAlign names.
			if (this.SkinElement.ElementAlign == VerticalAlignment.left)
				this.VScrollBar.Left = S.ContentRect.Left;
			else
				this.VScrollBar.Left = Width - (this.VScrollBar.Width + S.ContentRect.Right);
			this.VScrollBar.Height = Height - (S.ContentRect.Top + S.ContentRect.Bottom);
		}

		/// <summary>
		/// With All false only the shown buttons are cleared; with All true every built button is
		/// disposed too.
		/// </summary>
		public void RemoveControls(bool All)
		{
			foreach (BoxButton B in this.Controls)
			{
				B.MouseClick -= OnButtonsClick;
			}
			Controls.Clear();
			if (All)
			{
				foreach (BoxButton B in this.AllControls)
				{
					B.Dispose();
				}
				this.AllControls.Clear();
			}
		}
		
		/// <summary>
		/// Resets every shown unchecked button to Normal so no hover highlight stays after the
		/// pointer leaves.
		/// </summary>
		private void SkinBox_MouseLeave(object sender, System.EventArgs e)
		{
			foreach (BoxButton b in this.Controls)
			{
				if (!b.Checked)
				{
					b.State = ButtonState.Normal;
				}
			}
			Invalidate();
		}
		
		private void VScrollBar_ValueChanged(object sender, System.EventArgs e)
		{
			//Redraw the control at a new range
			this.UpdateListItems();
		}
		
		private void SkinBox_Deactivate(object sender, System.EventArgs e)
		{
			this.DeActivate();
		}
	}
	
}
