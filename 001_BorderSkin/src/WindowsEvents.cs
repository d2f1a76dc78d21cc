/*
 * Event codes counting up from 32768, except TitleChanging.
 */
namespace BorderSkin
{
	public enum WindowsEvents
	{
		Message = 32768,
		Activating,
		/// <summary>
		/// The explicit 12 breaks the sequence, so IconChanging restarts it at 32771 and
		/// WindowDetected ends at 32783.
		/// </summary>
		TitleChanging = 12,
		IconChanging = 32771,
		Closed,
		Maximized,
		SizeChanging,
		LocationChanging,
		ManualUpdate,
		DeActivating,
		VisibleChanging,
		EnabledChanging,
		SizeMoveBegins,
		SizeMoveEnds,
		SysCommandDrag,
		WindowDetected
	}
}
