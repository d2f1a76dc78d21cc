/*
 * Names the four window edges, numbered 1 to 4 instead of from zero.
 */
namespace BorderSkin
{
	public enum BorderType
	{
		Top = 1,
		Left = 2,
		Right = 3,
		Bottom = 4
	}
}
