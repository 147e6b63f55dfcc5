/*
 * Maps a cope side to the one-letter side code used in a macro: Left gives I, Right gives F and
 * Bot gives M; any other side returns an empty string.
 */
namespace TALLENEX.Applications.Cam
{
	using TALLENEX.Shared.Geometry;
	using TALLENEX.Shared.Utility ;
	using TALLENEX.Applications.Cam.Controls ;

	
	

	public class FeniceUtil
	{
		public static string GetMacroSideCode(CopeSide copeSide)
		{
			string macroSideCode = string.Empty ;
			switch(copeSide)
			{
				case CopeSide.Left:
				{
					macroSideCode = "I" ;
					break;
				}
				case CopeSide.Right:
				{
					macroSideCode = "F" ;
					break;
				}
				case CopeSide.Bot:
				{
					macroSideCode = "M" ;
					break;
				}
			}
			return macroSideCode ;
		}
	}
}
