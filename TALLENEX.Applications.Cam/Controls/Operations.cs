/*
 * Property-grid view models for a steel shape: a base set of read-only shape dimensions and two
 * derived sets, one with DSTV header fields, skew cut angles and hole and contour reference
 * points, the other with CAM fields. Each property's grid category, display name and description
 * come from localized attributes keyed by caption resource names. DstvProperties names
 * PropertySorter as its type converter. That converter reads PropertyOrderAttribute from each
 * property, ranks the properties through PropertyOrderPair (by order, then by name), and returns
 * the descriptors in that sequence. StringArrayConverter makes a string array show blank text in
 * its value cell while still expanding into its elements.
 */
using System;
using System.ComponentModel;
using System.Drawing.Printing;

using TALLENEX.Shared.StruCad;
using TALLENEX.Shared.Utility;
using TALLENEX.Applications.Cam;

namespace TALLENEX.Applications.Cam.Controls
{

	/// <summary>
	/// Shape data shared by both derived classes. Every member is ReadOnly, so a property grid
	/// shows it but does not let the user edit it, and all of them use ShapePropertiesCaption as
	/// both category and description key.
	/// </summary>
	public class BaseProperties
	{
		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("ShapeCaption"),
		ReadOnly(true)]
		public string Shape { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("WidthCaption"),
		ReadOnly(true)]
		public Length Width { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("DepthCaption"),
		ReadOnly(true)]
		public Length Depth { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("FlangeThicknessCaption"),
		ReadOnly(true)]
		public Length FlangeThickness { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("WebThicknessCaption"),
		ReadOnly(true)]
		public Length WebThickness { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("RootRadiusCaption"),
		ReadOnly(true)]
		public Length RootRadius { get; set; }

		[LocalizedCategoryAttribute("ShapePropertiesCaption"),
		LocalizedDescription("ShapePropertiesCaption"),
		LocalizedDisplayName("StockSizeCaption"),
		ReadOnly(true)]
		public string StockSize { get; set; }
	}







	/// <summary>
	/// Inherited base members carry no PropertyOrder, so PropertySorter gives them order 0 and
	/// lists them ahead of the numbered DSTV fields 1 to 10. Among themselves they are sorted by
	/// name, for example Depth, FlangeThickness, RootRadius, Shape, StockSize, WebThickness, Width.
	/// </summary>
	[TypeConverter(typeof(PropertySorter))]
	public class DstvProperties : BaseProperties
	{
		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("OrderIdentificationCaption"),
		PropertyOrder(1)]
		public string OrderIdentification { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("DrawingIdentificationCaption"),
		PropertyOrder(2)]
		public string DrawingIdentification { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("PhaseIdentificationCaption"),
		PropertyOrder(3)]
		public string PhaseIdentification { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("PieceIdentificationCaption"),
		PropertyOrder(4)]
		public string PieceIdentification { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("SteelQualityCaption"),
		PropertyOrder(5)]
		public string SteelQuality { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("QuantityOfPiecesCaption"),
		PropertyOrder(6)]
		public int QuantityOfPieces { get; set; }

		/// <summary>
		/// The four skew cut angles convert to and from text through CustomDoubleConverter rather
		/// than the default double converter, and continue the numbering at 7 to 10.
		/// </summary>
		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("SkewCutWebStartCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(7)]
		public double SkewCutAngleWebStart { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("SkewCutWebEndCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(8)]
		public double SkewCutAngleWebEnd { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("SkewCutFlangeStartCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(9)]
		public double SkewCutAngleFlangeStart { get; set; }

		[LocalizedCategoryAttribute("DstvPropertiesCaption"),
		LocalizedDescription("DstvPropertiesCaption"),
		LocalizedDisplayName("SkewCutFlangeEndCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(10)]
		public double SkewCutAngleFlangeEnd { get; set; }

		/// <summary>
		/// None of the eight reference point properties has a PropertyOrder, so each ranks at 0
		/// next to the base members and is placed by name.
		/// </summary>
		[LocalizedCategoryAttribute("HoleReferencePointsCaption"),
		LocalizedDescription("HoleReferencePointsCaption"),
		LocalizedDisplayName("TopFlangeCaption")]
		public DimensionalReference TopFlangeHolesReferencePoint { get; set; }

		[LocalizedCategoryAttribute("HoleReferencePointsCaption"),
		LocalizedDescription("HoleReferencePointsCaption"),
		LocalizedDisplayName("BottomFlangeCaption")]
		public DimensionalReference BottomFlangeHolesReferencePoint { get; set; }

		[LocalizedCategoryAttribute("HoleReferencePointsCaption"),
		LocalizedDescription("HoleReferencePointsCaption"),
		LocalizedDisplayName("WebFrontCaption")]
		public DimensionalReference WebFrontHolesReferencePoint { get; set; }

		[LocalizedCategoryAttribute("HoleReferencePointsCaption"),
		LocalizedDescription("HoleReferencePointsCaption"),
		LocalizedDisplayName("WebRearCaption")]
		public DimensionalReference WebRearHolesReferencePoint { get; set; }

		[LocalizedCategoryAttribute("ContourReferencePoints"),
		LocalizedDescription("ContourReferencePoints"),
		LocalizedDisplayName("TopFlangeCaption")]
		public DimensionalReference TopFlangeCutsReferencePoint { get; set; }

		[LocalizedCategoryAttribute("ContourReferencePoints"),
		LocalizedDescription("ContourReferencePoints"),
		LocalizedDisplayName("BottomFlangeCaption")]
		public DimensionalReference BottomFlangeCutsReferencePoint { get; set; }

		[LocalizedCategoryAttribute("ContourReferencePoints"),
		LocalizedDescription("ContourReferencePoints"),
		LocalizedDisplayName("WebFrontCaption")]
		public DimensionalReference WebFrontCutsReferencePoint { get; set; }

		[LocalizedCategoryAttribute("ContourReferencePoints"),
		LocalizedDescription("ContourReferencePoints"),
		LocalizedDisplayName("WebRearCaption")]
		public DimensionalReference WebRearCutsReferencePoint { get; set; }
	}
	
	
	



	/// <summary>
	/// CAM counterpart of DstvProperties: it uses the same order slots 1 to 10, and slots 7 to 10
	/// hold the same skew cut angles. The PropertyOrder values only take effect when PropertySorter
	/// builds the property list.
	/// </summary>
	public class CamProperties : BaseProperties
	{
		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("QuantityCaption"),
		PropertyOrder(1)]
		public int Quantity { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("GradeCaption"),
		PropertyOrder(2)]
		public string Grade { get; set; }

		/// <summary>
		/// Read-only array shown through StringArrayConverter. Its value cell stays blank, and
		/// ArrayConverter still lists each element as a child row.
		/// </summary>
		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("UserAttributesCaption"),
		PropertyOrder(3),
		TypeConverter(typeof(StringArrayConverter)),
		ReadOnly(true)]
		public string[] UserAttributes { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("ContractCaption"),
		PropertyOrder(4)]
		public string Contract { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("MarkCaption"),
		PropertyOrder(5)]
		public string Mark { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("RevisionCaption"),
		PropertyOrder(6)]
		public string Revision { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("SkewCutWebStartCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(7)]
		public double SkewCutAngleWebStart { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("SkewCutWebEndCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(8)]
		public double SkewCutAngleWebEnd { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("SkewCutFlangeStartCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(9)]
		public double SkewCutAngleFlangeStart { get; set; }

		[LocalizedCategoryAttribute("CamPropertiesCaption"),
		LocalizedDescription("CamPropertiesCaption"),
		LocalizedDisplayName("SkewCutFlangeEndCaption"),
		TypeConverter(typeof(CustomDoubleConverter)),
		PropertyOrder(10)]
		public double SkewCutAngleFlangeEnd { get; set; }
	}
	





	/// <summary>
	/// Expandable converter that reorders an object's property descriptors by
	/// PropertyOrderAttribute before the grid displays them.
	/// </summary>
	public class PropertySorter : ExpandableObjectConverter
	{
		/// <summary>
		/// Returning true tells the grid that this converter supplies a property list, so
		/// GetProperties is called to build the child rows.
		/// </summary>
		public override bool GetPropertiesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes)
		{
			// Starts from the default descriptors of the value, filtered by the attributes the
			// grid passes in, so the sorted result holds exactly those properties.
			PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(value, attributes);

			System.Collections.ArrayList orderedProperties = new System.Collections.ArrayList();
			foreach (PropertyDescriptor pd in pdc)
			{
				// A property without the attribute gets order 0, which places it before any
				// property numbered 1 or higher.
				Attribute attribute = pd.Attributes[typeof(PropertyOrderAttribute)];
				if (attribute != null)
				{
					PropertyOrderAttribute poa = (PropertyOrderAttribute)attribute;
					orderedProperties.Add(new PropertyOrderPair(pd.Name, poa.Order));
				}
				else
				{
					orderedProperties.Add(new PropertyOrderPair(pd.Name, 0));
				}
			}
			// ArrayList.Sort uses PropertyOrderPair.CompareTo, giving ascending order with ties
			// broken by name.
			orderedProperties.Sort();

			System.Collections.ArrayList propertyNames = new System.Collections.ArrayList();
			foreach (PropertyOrderPair pop in orderedProperties)
			{
				propertyNames.Add(pop.Name);
			}

			// PropertyDescriptorCollection.Sort(string[]) places the named descriptors first, in
			// the array's sequence. Every descriptor's name was added, so the whole collection
			// follows the computed order.
			return pdc.Sort((string[])propertyNames.ToArray(typeof(string)));
		}
	}
	

	/// <summary>
	/// Allowed only on properties. PropertySorter is the code here that reads Order.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class PropertyOrderAttribute : Attribute
	{
		private int _order;

		public PropertyOrderAttribute(int order)
		{
			_order = order;
		}

		public int Order { get { return _order; } }
	}

	/// <summary>
	/// Pairs a property name with its order key so that the untyped ArrayList can be sorted by
	/// IComparable.
	/// </summary>
	public class PropertyOrderPair : IComparable
	{
		private int _order;
		private string _name;

		public string Name
		{
			get
			{
				return _name;
			}
		}

		public PropertyOrderPair(string name, int order)
		{
			_order = order;
			_name = name;
		}

		/// <summary>
		/// Lower order sorts first, and equal orders fall back to string.Compare on the names.
		/// Example: comparing (Grade, 2) with (Quantity, 1) gives otherOrder 1, which is less than
		/// 2, so the method returns 1 and Quantity comes first. A non-pair argument fails the cast.
		/// </summary>
		public int CompareTo(object obj)
		{
			int otherOrder = ((PropertyOrderPair)obj)._order;
			if (otherOrder == _order)
			{
				string otherName = ((PropertyOrderPair)obj)._name;
				return string.Compare(_name, otherName);
			}
			else if (otherOrder > _order)
				return -1;
			else
				return 1;
		}
	}

	/// <summary>
	/// Array converter that changes only the summary text of a string array, leaving expansion into
	/// elements to ArrayConverter.
	/// </summary>
	class StringArrayConverter : ArrayConverter
	{
		public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destType)
		{
			// Only a string[] value converted to string returns empty text. Any other value or
			// destination type goes to the base conversion.
			if (destType == typeof(string))
			{
                if (value is string[])
					return string.Empty;
			}

			return base.ConvertTo(context, culture, value, destType);
		}
	}
}
