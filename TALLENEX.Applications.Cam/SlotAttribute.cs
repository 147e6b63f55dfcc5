using System;

namespace TALLENEX.Applications.Cam
{
	 /// Summary
	///	A Localized Attribute to define whether the class represents a Slot or not. 
	///
	/// Used for defining whether the properties are displayed or not.
	/// Summary
	public sealed class SlotAttribute : Attribute
	{
		private bool mIsSlot;
		
		/// <summary>
		/// The flag tells whether the marked property is shown for slots.
		/// </summary>
		public SlotAttribute(bool isSlot) 
		{
			mIsSlot = isSlot;
		}

		public bool IsSlot
		{
			get 
			{
				return mIsSlot;
			}
		}
	}
}
