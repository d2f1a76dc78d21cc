/*
 * Small enums for skin alignment, button states, edge sides and the active state.
 */
namespace BorderSkin
{
	public enum AlignType
	{
		Vertical,
		Horizontal
	}
	public enum ButtonState
	{
		/// <summary>
		/// Normal starts at zero.
		/// </summary>
		None = -1,
		Normal,
		Hover,
		Pressed,
		Disabled
	}
	public enum SkinRect
	{
		Left,
		Top,
		Right,
		Bottom
	}
	public enum VerticalAlignment
	{
		left,
		center,
		right
	}
	public enum ActiveState
	{
		Active,
		InActive
	}
}
