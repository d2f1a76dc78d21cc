/*
 * Four sizing hit-test results; None comes last, so its value is 3.
 */
namespace BorderSkin
{
	public enum SizingHitTest
	{
		LeftCorner,RightCorner,TopSizing,None
	}
}
