using System;

namespace TALLENEX.Applications.Cam
{
	 /// Summary
	///	A Localized Attribute to define whether the class represents a blind hole or not. 
	///
	/// Used for defining whether the properties are displayed or not.
	/// Summary
	public sealed class BlindHoleAttribute : Attribute
	{
		private bool mIsBlindHole;
		
		/// <summary>
		/// The flag tells whether the marked property is shown for blind holes.
		/// </summary>
		public BlindHoleAttribute(bool isBlindHole) 
		{
			mIsBlindHole = isBlindHole;
		}

		public bool IsBlindHole 
		{
			get 
			{
				return mIsBlindHole;
			}
		}
	}
}
