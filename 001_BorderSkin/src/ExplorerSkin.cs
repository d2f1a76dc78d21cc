/*
 * Adds the extra named skin elements an Explorer theme draws, such as navigation, search,
 * breadcrumb and address bar buttons and a SkinBox dropdown. The base theme loads the skin first;
 * this constructor then fetches each element by key and reads two General settings, and Dispose
 * releases them before the base. Static helpers find and load skins whose skin.ini marks them as
 * Explorer skins.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

/// <summary>
/// This class is used when BorderSkin and Explorer.exe is running, it conatins
/// the special extra skin elements needed for an explorer theme
/// </summary>
namespace BorderSkin
{
	public class ExplorerSkin : BorderTheme
	{
		public SkinElement NavigateBackButton;
		public SkinElement NavigateForewardButton;
		public SkinElement SearchButton;
		public SkinElement HistoryButton;
		public SkinElement DownArrowButton;
		public SkinElement RefreshButton;
		public SkinElement BreadCrumbButton;
		public SkinElement BoxButton;
		public SkinElement AddressBarButton;
		
		public SkinBox Box;
		public SkinTextBox TextBox;
		
		
		public int RightArrowWidth;//Width of the bradcrumb button arrow
		public string DefaultSearchText;
		
		/// <summary>
		/// Runs after the base constructor, so GetSkinElement and SkinIni already refer to the
		/// loaded skin.
		/// </summary>
		public ExplorerSkin(string SkinPath, string ColorScheme)
			: base(SkinPath, ColorScheme)
		{
			this.NavigateBackButton = this.GetSkinElement("NavigateBack-Button");
			this.NavigateForewardButton = this.GetSkinElement("NavigateForeward-Button");
			this.SearchButton = this.GetSkinElement("Search-Button");
			this.RefreshButton = this.GetSkinElement("Refresh-Button");
			this.DownArrowButton = this.GetSkinElement("DownArrow-Button");
			this.BreadCrumbButton = this.GetSkinElement("BreadCrumb-Button");
						
			this.HistoryButton = this.GetSkinElement("History-Button");
			this.AddressBarButton = this.GetSkinElement("AddressBar-Background");
			
			// BoxButton below is fetched again by the same "Box-Button" key for the theme itself.
			this.Box = new SkinBox(this.GetSkinElement("Box"),GetSkinElement("Box-Button"),GetSkinElement("Recent-Icons"));
			this.TextBox = new SkinTextBox();

			this.BoxButton = this.GetSkinElement("Box-Button"); 
			// Missing keys fall back to "Search" and to 0.
			this.DefaultSearchText = this.SkinIni.GetValue("General","DefaultSearchText","Search");
			this.RightArrowWidth = this.SkinIni.GetValue("General","BreadcrumbRightArrowWidth",0);
		}
		
		protected override void Dispose(bool disposing)
		{
			
			Program.DisposeObject(this.NavigateBackButton);
			Program.DisposeObject(this.NavigateForewardButton);
			Program.DisposeObject(this.SearchButton);
			Program.DisposeObject(this.HistoryButton);
			Program.DisposeObject(this.DownArrowButton);
			Program.DisposeObject(this.RefreshButton);
			Program.DisposeObject(this.BreadCrumbButton);
			Program.DisposeObject(this.BoxButton);
			Program.DisposeObject(this.AddressBarButton);
			
			Program.DisposeObject(this.Box);
			Program.DisposeObject(this.TextBox);
			
			base.Dispose(disposing);
		}

		public static ExplorerSkin LoadTheme(string SkinName, string ColorSchemeName)
		{
			string SkinPath = GetSkinFolder(SkinName);
			return new ExplorerSkin(SkinPath, ColorSchemeName);
		}

		/// <summary>
		/// Reads Info/ExplorerSkin from skin.ini in the named folder; a skin without that key
		/// counts as not an Explorer skin.
		/// </summary>
		public static bool IsExplorerSkin(string SkinName)
		{
			IniFile ini = new IniFile(Path.Combine(SkinPaths.SkinsFolder, (SkinName + "\\skin.ini")));
			return ini.GetValue("Info", "ExplorerSkin", false);
			
		}
		
		/// <summary>
		/// Scans every subfolder of SkinsFolder on each read and returns a new list.
		/// </summary>
		public static List<string> AllExplorerSkins
		{
			get
            {
				List<string> SkinNames = new List<string> ();
				DirectoryInfo SkinDirectory = new DirectoryInfo (SkinPaths.SkinsFolder);
				foreach (DirectoryInfo ChildDirectory in SkinDirectory.GetDirectories ()) {
					if (IsExplorerSkin (ChildDirectory.Name))
						SkinNames.Add (ChildDirectory.Name);
				}
				return SkinNames;
			}
		}
	}
}
