namespace TALLENEX.Applications.Cam.Controls
{
	using System.Windows.Forms ;

	/// <summary>
	/// The CAM view of one piece.
	/// </summary>
	public class CamControl : UserControl
	{
		public CamControl(PieceView pieceView)
		{
			PieceView = pieceView;
		}

		/// <summary>The piece shown.</summary>
		public PieceView PieceView { get; set; }
	}
}
