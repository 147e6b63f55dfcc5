namespace TALLENEX.Applications.Cam
{
	/// <summary>
	/// The edge of a face that Y positions on it are measured from.
	/// </summary>
	public enum DimensionalReference
	{
		Bottom,
		Top
	}
}
