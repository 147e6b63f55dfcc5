namespace TALLENEX.Applications.Cam
{
	using System;
	using System.Drawing.Printing;
	using TALLENEX.Shared.Geometry;
	using TALLENEX.Shared.Utility ;

	 /// <summary>
	///	Transformation matrices for moving from one part of the standard piece coordinate system to another.
	/// 
	/// Used to transform the points read from the macro file to the screen, and back from screen to real coordinates 
	/// when these have been modified in the user interface.  
	///
	/// There is a STANDARD rotation for the piece (a matrix), which is applied so that the original co-ordinate system (X,Y,Z)
	/// is rotated to our internal specific co-ordinate system (X,Z,-Y)
	/// </summary>
	internal static class PieceTransformations
	{
		private static Matrix4 standardPieceRotation = Matrix4.Identity ;
		private static bool standardPieceRotationInitialised = false ;

		// the STANDARD TALLENEX rotation for the pieces, converting "real world co-_ordinates , which are X,Y,Z" to
		// "(X,Z,-Y)" system which is used internally.
		internal static Matrix4 StandardPieceRotation
		{
			get
			{
				// Built lazily on first read; the flag stops the rotation being applied more than
				// once. Access from several threads at once is not guarded.
				if(!standardPieceRotationInitialised)
				{
					standardPieceRotation = Matrix4.Identity ;
					// A quarter turn about X maps (X,Y,Z) to (X,Z,-Y): the point (0,1,0) ends up
					// along the third axis with the sign given by this matrix convention.
					standardPieceRotation.Matrix3 *= Matrix3.EulerAnglesXYZ(Math.PI/2, 0, 0);
					standardPieceRotationInitialised = true ;
				}
				return standardPieceRotation ;
			}
		}

		
	}
}
