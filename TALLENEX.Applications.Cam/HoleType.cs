namespace TALLENEX.Applications.Cam
{
	/// <summary>
	/// The kinds of hole a HoleView can be.
	/// </summary>
	public enum HoleType
	{
		Regular,
		CounterSunk,
		BlindHole,
		Slot,
		SquareSlot,
		Square,
		PopMark
	}
}
