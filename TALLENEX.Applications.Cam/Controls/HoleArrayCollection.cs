namespace TALLENEX.Applications.Cam.Controls
{
	using System;
	using System.ComponentModel;
	using System.Collections.ObjectModel;
	using System.Globalization;
	using TALLENEX.Shared.Utility ;

	/// <summary>
	/// The hole arrays of a HoleViewGroup.
	/// </summary>
	public class HoleArrayCollection : Collection<HoleArrayComponent>
	{
	}

	/// <summary>
	/// One array made from the group's hole: a number of holes at a pitch along the group's ordering axis.
	/// </summary>
	public class HoleArrayComponent
	{
		public HoleArrayComponent()
		{
			NumberOfHoles = 1;
			Pitch = 0.0;
		}

		public int NumberOfHoles { get; set; }

		public Length Pitch { get; set; }

		public HoleArrayComponent Clone()
		{
			return (HoleArrayComponent)MemberwiseClone();
		}
	}

	/// <summary>
	/// Shows a HoleArrayCollection as its number of arrays.
	/// </summary>
	public class HoleArrayConverter : CollectionConverter
	{
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			HoleArrayCollection arrays = value as HoleArrayCollection;
			if (destinationType == typeof(string) && arrays != null)
				return arrays.Count.ToString(culture);
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
