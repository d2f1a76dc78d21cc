using System.Windows.Forms;

namespace BorderSkin;

/// <summary>
/// The text box of an Explorer theme.
/// </summary>
public class SkinTextBox : TextBox
{
}
