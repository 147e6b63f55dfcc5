/*
 * Wraps an existing hole as an editable property-grid object for laying out an array of holes,
 * adding lists of hole centres in X and Y and a CentreY switch. The constructor copies the source
 * hole's geometry and display settings into the base HoleView, then turns CentreY off. Turning
 * CentreY on sets PositionY to the middle of the piece's section on the hole's face, and uses
 * reflection to flip the ReadOnly flag on the PositionY descriptor so the grid locks that field
 * while the hole is centred.
 */
namespace TALLENEX.Applications.Cam.Drawing
{
	using System.Drawing.Drawing2D ;

	using System.Windows.Forms ;
	using System.Reflection ;
	using System.ComponentModel;
	using TALLENEX.Shared.StruCad ;
	using TALLENEX.Shared.Utility ;
	using TALLENEX.Applications.Cam.Controls;

	[TypeConverter(typeof(TALLENEX.Applications.Cam.Controls.PropertySorter))]
	public class CreateHoleView:HoleView 
	{
		private bool mCentreY;
		private CamControl mCamControl = null;
		private PitchList mSeperationInX;
		private PitchList mSeperationInY;
		
		public CreateHoleView(CamControl camControl ,HoleView hole): base(camControl.PieceView ,hole.Face,hole.HoleType , hole.Diameter , hole.Position,hole.SlotEndPosition, hole.Depth , hole.HeadDiameter, hole.CountersunkBored )
		{
			mCamControl = camControl;
			this.Units  = hole.Units;
			this.ImperialPrecision = hole.ImperialPrecision;
			// Going through the setter rather than the field also sets the PositionY descriptor's
			// ReadOnly flag to false, so PositionY starts out editable.
			this.CentreY = false;

			mSeperationInX = new PitchList();
			mSeperationInY = new PitchList();
		}

		/// <summary>
		/// All four hole-kind attributes are set to true, so this property is listed for standard,
		/// countersunk and blind holes and for slots, and PitchListEditor is used to edit the list
		/// in the grid.
		/// </summary>
		[LocalizedCategory("HoleArrayPropertiesCaption")]
		[LocalizedDisplayName("HoleCentresInXCaption")]
		[LocalizedDescription("HoleCentresInXDescriptionCaption")]
		[PropertyOrder(1)]
		[StandardHole(true)]
		[CountersunkHole(true)]
		[BlindHole(true)]
		[Slot(true)]
		[TypeConverter(typeof(PitchListConverter))]
		[System.ComponentModel.ReadOnly(false)]
		[System.ComponentModel.Editor(typeof(PitchListEditor),typeof(System.Drawing.Design.UITypeEditor))]
		public PitchList HoleCentresInX
		{
			get
			{
				return mSeperationInX;
			}
			
			set
			{
				mSeperationInX = value;
			}
		}

		[LocalizedCategory("HoleArrayPropertiesCaption")]
		[LocalizedDisplayName("HoleCentresInYCaption")]
		[LocalizedDescription("HoleCentresInYDescriptionCaption")]
		[PropertyOrder(3)]
		[StandardHole(true)]
		[CountersunkHole(true)]
		[BlindHole(true)]
		[Slot(true)]
		[TypeConverter(typeof(PitchListConverter))]
		[System.ComponentModel.ReadOnly(false)]
		[System.ComponentModel.Editor(typeof(PitchListEditor),typeof(System.Drawing.Design.UITypeEditor))]
		public PitchList HoleCentresInY
		{
			get
			{
				return mSeperationInY;
			}
			set
			{
				mSeperationInY = value;
			}
		}
		
		[LocalizedCategory("HoleArrayPropertiesCaption")]
		[LocalizedDisplayName("CentreYCaption")]
		[LocalizedDescription("CentreYDescriptionCaption")]
		[PropertyOrder(4)]
		[StandardHole(true)]
		[CountersunkHole(true)]
		[BlindHole(true)]
		[Slot(true)]
		[TypeConverter(typeof(YesNoLocalizedBooleanTypeConverter))]
		[System.ComponentModel.ReadOnly(false)]
		[System.ComponentModel.RefreshProperties(RefreshProperties.All)]
		public bool CentreY
		{
			get  { return mCentreY ;}
			set
			{
				mCentreY = value;

				double sectionWidth ;
				if(mCentreY)
				{
					// Web faces use the section depth and flange faces its width, halved to give
					// PositionY; for example, a top flange 200 wide gives PositionY = 100. Any
					// other face keeps 0, so PositionY becomes 0.
					sectionWidth = 0.0;
					if(this.Face == FaceType.WebRear)
					{
						sectionWidth = mCamControl.PieceView.OriginalPiece.Section.Depth ;
					}
					else if(this.Face == FaceType.BotFlange)
					{
						sectionWidth = mCamControl.PieceView.OriginalPiece.Section.Width ;
					}
					else if(this.Face == FaceType.WebFront)
					{
						sectionWidth = mCamControl.PieceView.OriginalPiece.Section.Depth ;
					}
					else if(this.Face == FaceType.TopFlange)
					{
						sectionWidth = mCamControl.PieceView.OriginalPiece.Section.Width ;
					}
			
					PositionY = (Length) (0.5*sectionWidth);
				}
				// make 'PositionY' property read-only if mCentreY is true
				// make 'PositionY' property read-write if mCentreY is false
				PropertyDescriptor descriptor = TypeDescriptor.GetProperties(GetType())["PositionY"];
				// When CentreY is false, PositionY keeps its current value and only becomes
				// editable again.
				ReadOnlyAttribute attr = (ReadOnlyAttribute)descriptor.Attributes[typeof(ReadOnlyAttribute)];
				FieldInfo fld = attr.GetType().GetField("isReadOnly", 
					BindingFlags.NonPublic | BindingFlags.Instance) ?? attr.GetType().GetField("<IsReadOnly>k__BackingField",
					BindingFlags.NonPublic | BindingFlags.Instance);
				// The private field is "isReadOnly" on .NET Framework and the property's backing
				// field on Mono. RefreshProperties.All makes the grid pick up the change.
				fld.SetValue(attr, mCentreY) ;
			}
		}
	}
}
