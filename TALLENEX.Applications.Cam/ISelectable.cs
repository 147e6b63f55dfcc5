namespace TALLENEX.Applications.Cam
{
	using System.Drawing ;

	/// <summary>
	/// A feature of the CAM view that can be picked with the mouse or a selection rectangle.
	/// </summary>
	public interface ISelectable
	{
		bool IsMovable { get; }
		bool Selected { get; set; }
		bool Intersects(PointF location);
		bool Intersects(RectangleF rectangle);
		bool ContainedBy(RectangleF rectangle);
	}
}
