using System.Windows.Forms;

namespace BorderSkin
{
    public partial class HideBarsManager
    {

        public static void Load()
        {
            Settings.HideMenuBarChanged += UpdateExplorerWindows;
            Settings.HideAddressbarChanged += UpdateExplorerWindows;
        }

        /// <summary>
        /// This must mirror Load, otherwise repeated loads would refresh the windows several times
        /// per change.
        /// </summary>
        public static void UnLoad()
        {
            Settings.HideMenuBarChanged -= UpdateExplorerWindows;
            Settings.HideAddressbarChanged -= UpdateExplorerWindows;
        }

        /// <summary>
        /// Either setting change refreshes windows in both skinning managers' lists, since both
        /// kinds can show those bars.
        /// </summary>
        public static void UpdateExplorerWindows()
        {
            UpdateFromList(ExplorerSkinningManager.SkinnedWindows);
            UpdateFromList(BorderSkiningManager.SkinnedWindows);
        }
    }
}
