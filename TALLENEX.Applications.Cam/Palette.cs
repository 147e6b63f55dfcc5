namespace TALLENEX.Applications.Cam
{
	using System.Drawing ;

	/// <summary>
	/// Contains specific colors & brushes to use within the plasma system
	/// </summary>
	public class Palette
	{
		/// <summary>
		/// Gets a color for drawing a feature that is selectable
		/// </summary>
		internal static Color Selectable {get{return Color.Black ;}}

		/// <summary>
		/// Gets a brush for drawing a feature that is selectable
		/// </summary>
		internal static Brush SelectableBrush {get{return Brushes.Black ;}}

		/// <summary>
		/// Gets a color for drawing a cope label that is selectable
		/// </summary>
		internal static Color SelectableCopeLabel {get{return Color.DarkBlue ;}}

		/// <summary>
		/// Gets a brush for drawing a cope label that is selectable
		/// </summary>
		internal static Brush SelectableBrushCopeLabel {get{return Brushes.DarkBlue ;}}

		/// <summary>
		/// Gets a color for drawing a feature on Rear Faces that is selectable
		/// </summary>
		internal static Color SelectableRearFace {get{return Color.Gray ;}}

		/// <summary>
		/// Gets a brush for drawing a feature on Rear Faces that is selectable
		/// </summary>
		internal static Brush SelectableRearFaceBrush {get{return Brushes.Gray ;}}

		/// <summary>
		/// Gets a color for drawing a feature that is Not selectable
		/// </summary>
		internal static Color NotSelectable {get{return Color.LightGray ;}}

		/// <summary>
		/// Gets a brush for drawing a feature that is Not selectable
		/// </summary>
		internal static Brush NotSelectableBrush {get{return Brushes.LightGray ;}}

		/// <summary>
		/// Gets a color for drawing a feature that is Selected
		/// </summary>
		internal static Color Selected {get{return Color.Blue ;}}

		/// <summary>
		/// Gets a brush for drawing a feature that is Selected
		/// </summary>
		internal static Brush SelectedBrush {get{return Brushes.Blue ;}}

		/// <summary>
		/// Gets a color for drawing a feature that is PartialSelected
		/// </summary>
		internal static Color PartialSelected {get{return Color.DodgerBlue;}}

		/// <summary>
		/// Gets a brush for drawing a feature that is PartialSelected
		/// </summary>
		internal static Brush PartialSelectedBrush {get{return Brushes.DodgerBlue;}}

		/// <summary>
		/// Gets a color for hi-lighting a feature besides selected
		/// </summary>
		internal static Color HiLighted {get{return Color.Crimson ;}}

		/// <summary>
		/// Gets a brush for hi-lighting a feature besides selected
		/// </summary>
		internal static Brush HiLightedBrush {get{return Brushes.Crimson ;}}

		/// <summary>
		/// Gets a color for drawing scribe lines
		/// </summary>
		internal static Color Scribe {get{return Color.Black ;}}

		/// <summary>
		/// Gets a brush for drawing scribe lines
		/// </summary>
		internal static Brush ScribeBrush {get{return Brushes.Black ;}}

		/// <summary>
		/// Gets a color for drawing a material that is to be removed
		/// </summary>
		internal static Color RemovedMaterialFill {get{return Color.MintCream ;}}

		/// <summary>
		/// Gets a brush for drawing a material that is to be removed
		/// </summary>
		internal static Brush RemovedMaterialFillBrush {get{return Brushes.MintCream ;}}

		/// <summary>
		/// Gets a color for drawing a material that is to be removed, edges of a feature
		/// </summary>
		internal static Color RemovedMaterialEdges {get{return Color.Aquamarine ;}}

		/// <summary>
		/// Gets a brush for drawing a material that is to be removed, edges of a feature
		/// </summary>
		internal static Brush RemovedMaterialEdgesBrush {get{return Brushes.Aquamarine ;}}

		/// <summary>
		/// Gets a color for drawing a piece
		/// </summary>
		internal static Color PieceFill {get{return Color.WhiteSmoke ;}}

		/// <summary>
		/// Gets a brush for drawing a piece
		/// </summary>
		internal static Brush PieceFillBrush {get{return Brushes.WhiteSmoke ;}}

		/// <summary>
		/// Gets a color for drawing a piece, edges of the piece
		/// </summary>
		internal static Color PieceEdge {get{return Color.Black ;}}

		/// <summary>
		/// Gets a brush for drawing a piece, edges of the piece
		/// </summary>
		internal static Brush PieceEdgeBrush {get{return Brushes.Black ;}}

		/// <summary>
		/// Gets a color for drawing a piece where the edges of the piece have been bevelled
		/// </summary>
		internal static Color PieceEdgeBevelled {get{return Color.RoyalBlue ;}}

		/// <summary>
		/// Gets a brush for drawing a piece where the edges of the piece have been bevelled
		/// </summary>
		internal static Brush PieceEdgeBevelledBrush {get{return Brushes.RoyalBlue ;}}

		/// <summary>
		/// Gets a color for drawing a standard or modified bevel feature
		/// </summary>
		internal static Color Bevel {get{return Color.PowderBlue ;}}

		/// <summary>
		/// Gets a brush for drawing a standard or modified bevel feature
		/// </summary>
		internal static Brush BevelBrush {get{return Brushes.PowderBlue ;}}
	}
}
