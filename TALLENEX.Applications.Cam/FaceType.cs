namespace TALLENEX.Applications.Cam
{
	/// <summary>
	/// The face of a piece a feature lies on.
	/// </summary>
	public enum FaceType
	{
		WebFront,
		WebRear,
		TopFlange,
		BotFlange,
		Unknown
	}
}
