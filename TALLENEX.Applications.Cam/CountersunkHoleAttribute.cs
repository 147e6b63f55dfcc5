using System;

namespace TALLENEX.Applications.Cam
{
	 /// Summary
	///	A Localized Attribute to define whether the class represents a Countersunk hole or not. 
	///
	/// Used for defining whether the properties are displayed or not.
	/// Summary
	public sealed class CountersunkHoleAttribute : Attribute
	{
		private bool mIsCountersunkHole;
		
		/// <summary>
		/// The flag tells whether the marked property is shown for countersunk holes.
		/// </summary>
		public CountersunkHoleAttribute(bool isCountersunkHole) 
		{
			mIsCountersunkHole = isCountersunkHole;
		}

		public bool IsCountersunkHole 
		{
			get 
			{
				return mIsCountersunkHole;
			}
		}
	}
}
