namespace TALLENEX.Applications.Cam
{
	/// <summary>
	/// The section shape of a piece (the DSTV profile codes I, U, L, B, M, RO, RU, C, T, SO).
	/// </summary>
	public enum ShapeType
	{
		IBeam,
		Channel,
		Angle,
		Plate,
		RectangularHollow,
		RoundHollow,
		RoundBar,
		ColdRolled,
		TSection,
		Special
	}
}
