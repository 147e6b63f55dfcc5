using System;

namespace TALLENEX.Applications.Cam
{
	 /// Summary
	///	A Localized Attribute to define whether the class represents a standard hole or not. 
	///
	/// Used for defining whether the properties are displayed or not.
	/// Summary
	public sealed class StandardHoleAttribute : Attribute
	{
		private bool mIsStandardHole;
		
		/// <summary>
		/// The flag tells whether the marked property is shown for standard holes.
		/// </summary>
		public StandardHoleAttribute(bool isHole) 
		{
			mIsStandardHole = isHole;
		}

		public bool IsStandardHole 
		{
			get 
			{
				return mIsStandardHole;
			}
		}
	}
}
