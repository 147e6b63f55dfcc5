using System;
using System.Collections.Generic;
using System.Linq;
using TALLENEX.Shared.Utility;
using TALLENEX.Shared.Geometry;
using TALLENEX.Shared.StruCad;
using System.ComponentModel;
using TALLENEX.Shared.Controls.LocalizationControls;
using System.Drawing;
using System.Drawing.Design;
using TALLENEX.Applications.Cam.Controls;

namespace TALLENEX.Applications.Cam
{
    /// <summary>Represents a hole and its position in the view.</summary>
    [TypeConverter(typeof(PropertySorter))]
    public class HoleView : ISelectable, IUnitsProvider
    {
        #region HoleView construction.
        // Selection internal routines.
        private const double PopMarkSelectionRadius = 10;

        #region Private member data.

        // The hole type
        private HoleType mHoleType;

        // Diameter of the hole. Can be 0.
        private double mDiameter;

        // The holes position in it's parent piece.
        private TALLENEX.Shared.Geometry.Vector2 mPosition;

        // The length of the slot, if it is a slotted hole (Otherwise 0).
        private double mSlotLength;

        // Angle of the slot, if it is a slotted hole.
        private double mSlotAngle;

        // The holes position on the pieces face.
        private FaceType mFace;

        // The parent piece.
        private PieceView mParentPiece;

        // The holes depth (To the bottom of a blind hole, not relevant for other hole types).
        private double mDepth;

        // Countersunk bored?
        // (Equivalent to specifying a countersink angle of 0)
        private bool mCountersunkBored;

        // The head diameter.
        private double mHeadDiameter;

        // Countersunk angle. (Not used if countersunk bored = true).
        private double mCounterSunkAngle;

        // Is the hole selected? 
        private bool mSelected;

        // Was the hole selected due to an "Array Selection"?
        private bool mSelectedArray;

        // Is the hole on the rear flange and selected?
        private bool mRearSelected;

        // Was the item recently selected due to grouping? 
        private bool mWasSelectedDueToGrouping;

        // The holes parent group. If the hole is not grouped 
        // this should be null;
        private HoleViewGroup mGroup;
        #endregion

        /// <summary>
        /// Calculate the required angle on a countersunk hole that would generate a hole
        /// of the specified diameter and head diameter.
        /// </summary>
        public static double CalculateCountersunkAngleFromDepthAndHeadDiameter(double depth, double diameter, double headDiameter)
        {
            // The radial step from the hole wall out to the head edge. For example, diameter 22
            // and head 32 give 5.
            double opposite = (headDiameter - diameter) / 2.0;
            // Atan2 accepts a zero step. When head equals diameter, atan2(depth, 0) is 90 degrees,
            // so the result below is 0 (bored). When depth and step are both 0, atan2 returns 0
            // and the result is 180.
            double angle = Math.Atan2(depth, opposite);
            double angleInDegrees = (angle * (180.0 / Math.PI));
            // The wall's angle from the hole axis, doubled to give the included angle. For
            // example, depth 5 and step 5 give atan2 = 45 degrees, so (90 - 45) * 2 = 90.
            return (90.0 - angleInDegrees) * 2.0;
        }
        /// <summary>
        /// Calculate the required head diameter on a countersunk hole that would generate a hole
        /// with the specified diameter and countersunk angle.
        /// </summary>
        public static double CalculateCountersunkHeadDiameterFromDepthAndAngle(double depth, double diameter, double angle)
        {
            // This is the inverse of the method above: half the included angle, measured from the
            // face.
            double angleFromVertical = 90.0 - (angle / 2.0);
            double angleFromVerticalInRadians = angleFromVertical * (Math.PI / 180.0);
            // The radial step is depth * tan(half angle). With angle 90 the step equals the depth,
            // so depth 5 and diameter 22 give a head of 32. With angle 0 the step is close to 0,
            // so the head equals the diameter. The CounterSunkAngle setter clamps to 170, which
            // keeps the tangent away from 0. At 170 the step is about 11.4 * depth.
            double opposite = depth / Math.Tan(angleFromVerticalInRadians);
            return diameter + (2 * opposite);
        }

        /// <summary>
        /// Construct a hole
        /// </summary>
        public HoleView(PieceView piece, FaceType faceType, HoleType type, double diameter, Vector2 position, Vector2 slotEndPosition, double depth, double headDiameter, bool countersunkBored)
        {
            // Type and depth are stored before the property setters below run, so the Diameter
            // setter zeroes pop marks and angle calculations use the real depth.
            mParentPiece = piece;
            mFace = faceType;
            mHoleType = type;
            mPosition = position;
            mDepth = depth;
            mGroup = null;

            // Caller can't be trusted to provide constraint checked values.
            this.Diameter = (Length)diameter;
            this.SlotEndPosition = slotEndPosition;
            this.HeadDiameter = (Length)headDiameter;
            // This runs last, so the countersink angle is derived from the final diameter, head
            // and depth, or is forced to 0 when bored.
            this.CountersunkBored = countersunkBored;

        }
        #endregion

        #region ShapeView Public properties
        /// <summary>The hole type.</summary>
        [LocalizedCategory("HoleBasicPropertiesCaption")]
        [LocalizedDisplayName("HoleTypeCaption")]
        [LocalizedDescription("HoleTypeDescriptionCaption")]
        [TypeConverter(typeof(LocalizedEnumTypeConverter))]
        [StandardHole(true)]
        [CountersunkHole(true)]
        [BlindHole(true)]
        [Slot(true)]
        [ReadOnly(false)]
        public HoleType HoleType
        {
            get { return mHoleType; }
            set 
            {
                // Changing the type only fills in defaults. Values that are already valid are
                // kept.
                mHoleType = value;

                // Make sure at least a default diameter and countersink angle are specified.
                // Use the parent piece thickness and keep the depth within it.
                if ((mHoleType == HoleType.BlindHole) || (mHoleType == HoleType.CounterSunk))
                {
                    if (mParentPiece != null)
                    {
                        double plateDepth = mParentPiece.GetProfileView(this.Face).PlateDepth;
                        // A depth outside (0, plate depth) is replaced by half the plate depth.
                        // For example, a plate depth of 20 gives a depth of 10. The depth is fixed
                        // before any head diameter is derived from it below.
                        if (this.mDepth <= 0 || this.mDepth >= plateDepth)
                        {
                            this.Depth = plateDepth * 0.5;
                        }
                    }
                }

                // Inforce pop marks to never have any diameter.
                if (mHoleType == HoleType.PopMark)
                {
                    // The field is written directly, so the head diameter and angle are left as
                    // they were.
                    mDiameter = 0;
                }
                else
                {
                    if ((double)this.Diameter <= 0)
                    {
                        // The default diameter is 22. The head is derived for a 90 degree
                        // countersink, so the head equals 22 + 2 * depth.
                        mDiameter = 22;
                        this.HeadDiameter = CalculateCountersunkHeadDiameterFromDepthAndAngle(mDepth, mDiameter, 90);
                    }
                }

                if (mHoleType == HoleType.CounterSunk)
                {
                    // A countersunk hole needs a head wider than its shaft. Otherwise a 90 degree
                    // head is derived.
                    if (mHeadDiameter <= mDiameter)
                    {
                        this.HeadDiameter = CalculateCountersunkHeadDiameterFromDepthAndAngle(mDepth, mDiameter, 90); ;
                    }
                }
            }
        }
        /// <summary>The holes X location relative to the pieces origin.
        /// Units = millimeters or inches depending on user settings.</summary>
        [PropertyOrder(7)]
        [LocalizedCategory("HoleBasicPropertiesCaption")]
        [LocalizedDisplayName("PositionXCaption")]
        [LocalizedDescription("PositionXDescriptionCaption")]
        [StandardHole(true)]
        [CountersunkHole(true)]
        [BlindHole(true)]
        [Slot(true)]
        [ReadOnly(false)]
        public TALLENEX.Shared.Utility.Length PositionX
        {
            get { return mPosition.X; }
            set { mPosition.X = value; }
        }

        /// <summary>The holes Y location relative to the pieces origin. This should simply be the distance from the flange.
        /// Units = millimeters or inches depending on user settings.</summary>
        [PropertyOrder(8)]
        [LocalizedCategory("HoleBasicPropertiesCaption")]
        [LocalizedDisplayName("PositionYCaption")]
        [LocalizedDescription("PositionYDescriptionCaption")]
        [StandardHole(true)]
        [CountersunkHole(true)]
        [BlindHole(true)]
        [Slot(true)]
        [ReadOnly(false)]
        public TALLENEX.Shared.Utility.Length PositionY
        {
            get { return mPosition.Y; }
            set { mPosition.Y = value; }
        }
        /// <summary>The holes Position in the web/flange face. Units = millimeters.</summary>
        [Browsable(false)]
        public Vector2 Position
        {
            get { return mPosition; }
            set { mPosition = value; }
        }
        /// <summary>The slot angle as displayed, in degrees.</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("SlotAngleCaption")]
        [LocalizedDescription("SlotAngleDescriptionCaption")]
        [TypeConverter(typeof(CustomDoubleConverter))]
        [Slot(true)]
        [ReadOnly(false)]
        public double OutputSlotAngle
        {
            // Negating an angle is its own inverse, so the same helper converts in both
            // directions.
            get { return DisplayAngle(SlotAngleDegrees); }
            set { this.SlotAngleDegrees = DisplayAngle(value); }
        }
        /// <summary>The slot length if the hole is a slotted hole. Units = millimeters.</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("SlotLengthCaption")]
        [LocalizedDescription("SlotLengthDescriptionCaption")]
        [Slot(true)]
        [ReadOnly(false)]
        public Length SlotLengthMeasurement
        {
            get { return mSlotLength; }
            set { this.mSlotLength = value; }
        }
        /// <summary>The slot end position in the web/flange face.</summary>
        [Browsable(false)]
        public Vector2 SlotEndPosition
        {
            get
            {
                Vector2 pos = mPosition;
                // The slot is stored as a length and an angle from mPosition, so the end follows
                // the hole when it is moved.
                pos.X += (float)(mSlotLength * Math.Cos(mSlotAngle));
                pos.Y += (float)(mSlotLength * Math.Sin(mSlotAngle));
                return pos;
            }
            set
            {
                Vector2 v = value - mPosition;

                // A zero-length vector gives length 0 and angle 0, rather than a meaningless atan2
                // angle.
                if (v.Length() == 0)
                {
                    mSlotLength = mSlotAngle = 0;
                }
                else
                {
                    // For example, a start at (0,0) and an end at (30,40) give length 50 and an
                    // angle of atan2(40,30), about 0.927 radians.
                    mSlotLength = Math.Sqrt(v.X * v.X + v.Y * v.Y);
                    mSlotAngle = Math.Atan2(v.Y, v.X);
                }
            }
        }
        /// <summary>Hole slot length.</summary>
        [Browsable(false)]
        public double SlotLength
        {
            get { return mSlotLength; }
            set { mSlotLength = value; }
        }
        /// <summary>Slot angle in radians.</summary>
        [Browsable(false)]
        public double SlotAngleRadians
        {
            get { return mSlotAngle; }
            set { mSlotAngle = value; }
        }
        /// <summary>Slot angle in degrees.</summary>
        [Browsable(false)]
        public double SlotAngleDegrees
        {
            get { return mSlotAngle * (180.0 / Math.PI); }
            set { mSlotAngle = value * (Math.PI / 180.0); }
        }
        /// <summary>The holes diameter. Units = millimeters or inches depending on user settings.</summary>
        [LocalizedCategory("HoleBasicPropertiesCaption")]
        [LocalizedDisplayName("DiameterCaption")]
        [LocalizedDescription("DiameterDescriptionCaption")]
        [StandardHole(true)]
        [CountersunkHole(true)]
        [BlindHole(true)]
        [Slot(true)]
        [ReadOnly(false)]
        public Length Diameter
        {
            get { return mDiameter; }
            set
            {
                mDiameter = value;
                // Negative input is clamped to 0.
                if (mDiameter < 0)
                {
                    mDiameter = 0;
                }

                // Enforce the rule that popmarks always have 0 diameter.
                if (mHoleType == HoleType.PopMark)
                {
                    mDiameter = 0;
                }

                // Keep the countersunk angle between some reasonable values.
                if (mHeadDiameter < mDiameter)
                {
                    mHeadDiameter = mDiameter;
                }

                // Every edit to diameter, depth, head or bored recomputes the angle, which keeps
                // the four values consistent.
                if (mCountersunkBored == true)
                {
                    mCounterSunkAngle = 0;
                }
                else
                {
                    mCounterSunkAngle = CalculateCountersunkAngleFromDepthAndHeadDiameter(mDepth, mDiameter, mHeadDiameter);
                }
            }
        }
        /// <summary>The holes depth if the hole is a blind hole. Units=millimeters or inches depending on user settings.</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("DepthCaption")]
        [LocalizedDescription("HoleDepthDescriptionCaption")]
        [CountersunkHole(true)]
        [BlindHole(true)]
        [ReadOnly(false)]
        public Length Depth
        {
            get { return mDepth; }
            set
            {
                // Depth is not clamped here. The head diameter is kept and the angle is derived
                // from the new depth.
                mDepth = value;
                if (mCountersunkBored == true)
                {
                    mCounterSunkAngle = 0;
                }
                else
                {
                    mCounterSunkAngle = CalculateCountersunkAngleFromDepthAndHeadDiameter(mDepth, mDiameter, mHeadDiameter);
                }
            }
        }
        /// <summary>Is the countersunk hole countersunk or bored. (NB: countersunk bored holes are equivalent to holes with a 0 countersink angle).</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("CountersunkBoredCaption")]
        [LocalizedDescription("CountersunkBoredDescriptionCaption")]
        [TypeConverter(typeof(YesNoLocalizedBooleanTypeConverter))]
        [CountersunkHole(true)]
        public bool CountersunkBored
        {
            get { return mCountersunkBored; }
            set
            {
                mCountersunkBored = value;
                if (mCountersunkBored == true)
                {
                    // A bored hole is stored with a countersink angle of 0.
                    mCounterSunkAngle = 0;
                }
                else
                {
                    mCounterSunkAngle = CalculateCountersunkAngleFromDepthAndHeadDiameter(mDepth, mDiameter, mHeadDiameter);
                }
            }
        }
        /// <summary>The holes head diameter if the hole is a countersunk hole. Units = millimeters or inches depending on user settings.</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("HeadDiameterCaption")]
        [LocalizedDescription("HeadDiameterDescriptionCaption")]
        [CountersunkHole(true)]
        public Length HeadDiameter
        {
            get { return mHeadDiameter; }
            set
            {
                mHeadDiameter = value;
                // For example, head 10 with diameter 22 becomes head 22, which gives a derived
                // angle of 0.
                if (mHeadDiameter < mDiameter)
                {
                    mHeadDiameter = mDiameter;
                }

                if (mCountersunkBored == true)
                {
                    mCounterSunkAngle = 0;
                }
                else
                {
                    mCounterSunkAngle = CalculateCountersunkAngleFromDepthAndHeadDiameter(mDepth, mDiameter, mHeadDiameter);
                }
            }
        }
        /// <summary>The holes CounterSunk angle if the hole is a countersunk hole (and not countersunk-bored).
        /// Units = degrees.</summary>
        [LocalizedCategory("HoleTypePropertiesCaption")]
        [LocalizedDisplayName("CountersunkAngleCaption")]
        [LocalizedDescription("CountersunkAngleDescriptionCaption")]
        [TypeConverter(typeof(CustomDoubleConverter))]
        [CountersunkHole(true)]
        public double CounterSunkAngle
        {
            get { return mCounterSunkAngle; }
            set
            {
                // While bored, any entered angle is ignored and stays 0.
                if (mCountersunkBored == true)
                {
                    mCounterSunkAngle = 0;
                    return;
                }

                mCounterSunkAngle = value;
                // The property is re-assigned here, not the field. The nested call applies the
                // same checks, and its own head recomputation, to the clamped value.
                if (CounterSunkAngle < 0)
                {
                    CounterSunkAngle = 0;
                }
                // This cap keeps the tangent in the head calculation non-zero.
                if (CounterSunkAngle > 170)
                {
                    CounterSunkAngle = 170;
                }

                // When the angle is entered, the head diameter is derived from it, which is the
                // reverse of the other setters.
                mHeadDiameter = CalculateCountersunkHeadDiameterFromDepthAndAngle(mDepth, mDiameter, mCounterSunkAngle);
            }
        }
        #endregion

        #region Output Helpers
        /// <summary>Get the output position.</summary>
        [Browsable(false)]
        public Vector2 OutputPosition
        {
            get
            {
                return DisplayPosition(mPosition);
            }
        }
        private double DisplayAngle(double slotAngle)
        {
            // The parent piece decides per face whether displayed holes are mirrored. When a hole
            // is mirrored in Y, its slot angle is negated to match.
            bool flipSlot = mParentPiece.FlipHoleForDisplay(Face);
            double output = slotAngle;
            if (flipSlot == true)
            {
                output = -output;
            }

            return output;
        }
        /// <summary>Get the output position of the hole slot end.</summary>
        [Browsable(false)]
        public Vector2 SlotEndOutputPosition
        {
            get 
            {
                return DisplayPosition(SlotEndPosition);
            }
        }
        private Vector2 DisplayPosition(Vector2 holePosition)
        {
            Vector2 output = holePosition;

            ShapeType outputShapeType = mParentPiece.ShapeType;

            // If the hole needs to be flipped for output - do it now.
            bool flipHole = mParentPiece.FlipHoleForDisplay(Face);
            // Mirroring reflects Y across the face's full extent. The webs use the section depth
            // and the flanges use the section width. For example, a depth of 300 and Y of 50 give
            // 250. Other faces are returned unchanged.
            if (flipHole == true)
            {
                if (Face == FaceType.WebRear)
                {
                    double depth = this.mParentPiece.OriginalPiece.Section.Depth;
                    output.Y = depth - output.Y;
                }
                else if (Face == FaceType.BotFlange)
                {
                    double width = this.mParentPiece.OriginalPiece.Section.Width;
                    output.Y = width - output.Y;
                }
                else if (Face == FaceType.WebFront)
                {
                    double depth = this.mParentPiece.OriginalPiece.Section.Depth;
                    output.Y = depth - output.Y;
                }
                else if (Face == FaceType.TopFlange)
                {
                    double width = this.mParentPiece.OriginalPiece.Section.Width;
                    output.Y = width - output.Y;
                }
            }

            return output;
        }

        /// <summary>Get a reference to the parent piece.</summary>
        [Browsable(false)]
        public PieceView ParentPiece
        {
            get { return mParentPiece; }
        }
        #endregion

        #region ISelectable implementation.
        /// <summary>Can the holes position be changed?</summary>
        [Browsable(false)]
        public bool IsMovable
        {
            get { return true; }
        }
        /// <summary>Is the holes selected?</summary>
        [Browsable(false)]
        public bool Selected
        {
            get { return mSelected; }
            set { mSelected = value; }
        }
        /// <summary>Was the hole selected due to an array selection?</summary>
        [Browsable(false)]
        public bool SelectedArray
        {
            get { return mSelectedArray; }
            set { mSelectedArray = value; }
        }
        /// <summary>Is the hole selected AND on the rear flange?</summary>
        [Browsable(false)]
        public bool RearSelected
        {
            get { return mRearSelected; }
            set { mRearSelected = value; }
        }
        /// <summary>Was the hole selected due to grouping?</summary>
        [Browsable(false)]
        public bool WasSelectedDueToGrouping
        {
            get { return mWasSelectedDueToGrouping; }
            set { mWasSelectedDueToGrouping = value; }
        }
        /// <summary>Which face is the hole on?</summary>
        [Browsable(false)]
        public FaceType Face
        {
            get { return mFace; }
            set { mFace = value; }
        }
        /// <summary>The units of measurement for displays.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UnitsOfMeasurement Units
        {
            get;
            set;
        }
        /// <summary>The units of mass for displays.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UnitsOfMass UnitsOfMass
        {
            get;
            set;
        }
        /// <summary>The area units for displays.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UnitsOfArea UnitsOfArea
        {
            get;
            set;
        }

        /// <summary>THe volume units for displays.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UnitsOfVolume UnitsOfVolume
        {
            get;
            set;
        }

        /// <summary> The units for an Nth power some length.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UnitsOfNthPower UnitsOfNthPower
        {
            get;
            private set;
        }

        /// <summary>Additional imperial precision.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int ImperialPrecision
        {
            get;
            set;
        }
        /// <summary>Inches display style.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public InchDisplayStyle InchesDisplayStyle
        {
            get;
            set;
        }
        #endregion


        #region HoleView Public members and Properties.
        /// <summary>Get a reference to the holes parent group. If the hole is not grouped a null reference is
        /// returned.</summary>
        [Browsable(false)]
        public HoleViewGroup Group
        {
            get { return mGroup; }
            set { mGroup = value; }
        }
        #endregion
        #region HoleView public methods.
        /// <summary>Get the holes bounding rectangle.</summary>
        /// <returns>The holes bounding rectangle.</returns>
        public RectangleF GetBoundingRectangle()
        {
            // The rectangle starts as zero size at the hole centre. It is then grown to cover the
            // slot end and the hole radius.
            RectangleF output = new RectangleF(mPosition, new SizeF());

            // If the hole is a slotted hole - add on the bounds
            // for the other end of the slot.
            if (mHoleType == HoleType.Slot || mHoleType == HoleType.SquareSlot)
            {
                output = output.Expand(SlotEndPosition);
            }

            // Calc the radius of the hole.
            float radius = (float)(mDiameter / 2);

            // For square slots we need to expand the bounds by the
            // diagonal distance from a corner to the holes center point.
            // In other words we will take the length of the line segment 
            // C->B where A is the holes center point, B is a corner of the slot hole,
            // and C is a point perpendicular to B when dropped onto the line that contains
            // both A and the opposite corner of the slot hole.
            if (mHoleType == HoleType.SquareSlot)
            {
                double theta = SlotAngleRadians;
                // This is the extent of a rotated square of half-side r, along each axis: r *
                // (|cos| + |sin|). For example, r 11 at 45 degrees gives about 15.56. At 0 degrees
                // it gives 11.
                float expandAmount = radius * (float)(Math.Abs(Math.Cos(theta)) + Math.Abs(Math.Sin(theta)));
                output.Inflate(expandAmount, expandAmount);
            }
            else
            {
                output.Inflate(radius, radius);
            }

            return output;
        }
        /// <summary>Get the holes bounding rectangle.</summary>
        /// <returns>The holes bounding rectangle.</returns>
        public RectangleF GetBoundingRectangleNew(out Vector2 holeBoundsLocationToHoleOrigin)
        {
            // The corners are built in the hole's local frame, with the slot along +X and the
            // centre at the origin. They are then rotated by the slot angle.
            RectangleF output = RectangleF.Empty;
            double halfDiameter = (double)Diameter * 0.5;

            List<Vector2> points = new List<Vector2>();


            Vector2 startPoint = Vector2.Zero;
            Vector2 endPoint = Vector2.Zero;

            if (HoleType == HoleType.SquareSlot || HoleType == HoleType.Slot)
            {
                double length = SlotLength;
                // extraX is 0, so startPoint is the origin and endPoint is (length, 0). The end-cap
                // circles below sit on the two slot centres.
                double extraX = 0;
                // Square slots have square ends that reach one radius past each slot centre.
                double endExtent = (HoleType == HoleType.SquareSlot) ? halfDiameter : 0;
                points.Add(new Vector2(length + endExtent, halfDiameter));
                points.Add(new Vector2(-endExtent, halfDiameter));
                points.Add(new Vector2(-endExtent, -(halfDiameter + extraX)));
                points.Add(new Vector2(length + endExtent, -(halfDiameter + extraX)));

                startPoint = new Vector2(0, extraX * 0.5);
                endPoint = new Vector2(length, extraX * 0.5);

                double angle = SlotAngleRadians;
                Matrix2 rotation = Matrix2.Rotation(angle);
                for (int i = 0; i < points.Count; i++)
                {
                    points[i] = rotation * points[i];
                }

                startPoint = rotation * startPoint;
                endPoint = rotation * endPoint;
            }
            else
            {
                points.Add(new Vector2(halfDiameter, halfDiameter));
                points.Add(new Vector2(-halfDiameter, halfDiameter));
                points.Add(new Vector2(-halfDiameter, -halfDiameter));
                points.Add(new Vector2(halfDiameter, -halfDiameter));
            }

            Vector2 topLeft = points[0];
            Vector2 bottomRight = points[0];
            for (int i = 1; i < points.Count; i++)
            {
                topLeft.X = Math.Min(topLeft.X, points[i].X);
                bottomRight.X = Math.Max(bottomRight.X, points[i].X);
                topLeft.Y = Math.Min(topLeft.Y, points[i].Y);
                bottomRight.Y = Math.Max(bottomRight.Y, points[i].Y);
            }

            // Round slots add a circle of the hole radius at each end, so the box covers the
            // rounded caps. Square slots use only the four body corners.
            if (this.HoleType == HoleType.Slot)
            {
                topLeft.X = Math.Min(topLeft.X, startPoint.X - halfDiameter);
                bottomRight.X = Math.Max(bottomRight.X, startPoint.X + halfDiameter);
                topLeft.Y = Math.Min(topLeft.Y, startPoint.Y - halfDiameter);
                bottomRight.Y = Math.Max(bottomRight.Y, startPoint.Y + halfDiameter);

                topLeft.X = Math.Min(topLeft.X, endPoint.X - halfDiameter);
                bottomRight.X = Math.Max(bottomRight.X, endPoint.X + halfDiameter);
                topLeft.Y = Math.Min(topLeft.Y, endPoint.Y - halfDiameter);
                bottomRight.Y = Math.Max(bottomRight.Y, endPoint.Y + halfDiameter);
            }

            output.Width = (float)(bottomRight.X - topLeft.X);
            output.Height = (float)(bottomRight.Y - topLeft.Y);


            // The local box is moved to the hole's position on the face.
            output.Location = new PointF((float)(Position.X + topLeft.X), (float)(Position.Y + topLeft.Y));

            // This is the offset from the rectangle's corner back to the hole centre. For example,
            // a regular hole of diameter 22 gives topLeft (-11,-11), a 22 by 22 box at position -
            // 11, and an offset of (11,11).
            holeBoundsLocationToHoleOrigin = -topLeft;
            return output;
        }
        /// <summary>Get the holes bounding rectangle.</summary>
        /// <returns>The holes bounding rectangle.</returns>
        public RectangleF GetBoundingRectangleNew()
        {
            Vector2 v;
            return GetBoundingRectangleNew(out v);
        }
        /// <summary>Test to see if a position intersects with the hole.</summary>
        /// <returns>true if the position intersects with the hole.</returns>
        public bool Intersects(PointF location)
        {
            switch (mHoleType)
            {
                case HoleType.PopMark:
                    // Pop marks have diameter 0, so a fixed radius is used to keep them pickable.
                    return Functions.PointIntersectsWithCircle(location, mPosition, PopMarkSelectionRadius);
                case HoleType.Square:
                    return GetBoundingRectangle().Contains(location);
                case HoleType.Slot:
                    {
                        Vector2 fromV = mPosition;
                        Vector2 toV = SlotEndPosition;
                        Vector2 pv = location;

                        Vector2 boundsVector = toV - fromV;
                        // This projects the point onto the slot axis as a fraction of its length.
                        // It is clamped to [0,1] so the nearest point lies on the segment between
                        // the two centres.
                        double ratioAlongBoundsVector = ((pv - fromV) % boundsVector);
                        double boundsLengthSquared = boundsVector.LengthSquared();
                        ratioAlongBoundsVector = (boundsLengthSquared > 0) ? (ratioAlongBoundsVector / boundsLengthSquared) : 0;
                        if (ratioAlongBoundsVector < 0)
                        {
                            ratioAlongBoundsVector = 0;
                        }

                        if (ratioAlongBoundsVector > 1)
                        {
                            ratioAlongBoundsVector = 1;
                        }

                        Vector2 contactPoint = fromV + (ratioAlongBoundsVector * boundsVector);

                        Vector2 contactPointToPv = pv - contactPoint;
                        double contactPointToPvLengthSquared = contactPointToPv.LengthSquared();
                        double holeRadiusSquared = mDiameter * mDiameter / 4.0;
                        // Distances are compared squared, so no square root is needed. This treats
                        // the slot as a capsule.
                        return (contactPointToPvLengthSquared <= holeRadiusSquared);
                    }
                case HoleType.SquareSlot:
                    {
                        double radius = mDiameter / 2;
                        // In the slot's own frame, the body runs from -r to length + r along the
                        // axis and from -r to r across it.
                        RectangleF slotArea = new RectangleF(-(float)radius, -(float)radius, (float)(SlotLength + mDiameter), (float)mDiameter);
                        // The point is rotated by the negative slot angle, so an axis-aligned
                        // Contains test can be used.
                        Matrix2 rotationMatrix = Matrix2.Rotation(-SlotAngleRadians);
                        Vector2 adjustedPoint = (Vector2)location - mPosition;
                        adjustedPoint = rotationMatrix * adjustedPoint;
                        return slotArea.Contains(adjustedPoint);
                    }
                case HoleType.Regular:
                case HoleType.CounterSunk:
                case HoleType.BlindHole:
                default:
                    return Functions.PointIntersectsWithCircle(location, mPosition, mDiameter / 2);
            }
        }
        /// <summary>Test to see if a rectangle intersects with the hole.</summary>
        /// <returns>true if the rectangle intersects with the hole.</returns>
        public bool Intersects(RectangleF rectangle)
        {
            switch (mHoleType)
            {
                case HoleType.PopMark:
                    return Functions.RectangleIntersectsWithCircle(rectangle, mPosition, PopMarkSelectionRadius);
                case HoleType.Square:
                    return GetBoundingRectangle().IntersectsWith(rectangle);
                case HoleType.Slot:
                case HoleType.SquareSlot:
                    {
                        // Round slots test both end circles first. A hit there returns early,
                        // before the body test.
                        if (mHoleType == HoleType.Slot)
                        {
                            if (Functions.RectangleIntersectsWithCircle(rectangle, mPosition, mDiameter / 2))
                            {
                                return true;
                            }
                            if (Functions.RectangleIntersectsWithCircle(rectangle, SlotEndPosition, mDiameter / 2))
                            {
                                return true;
                            }
                        }

                        // Slot bounds
                        RectangleF slotBounds = new RectangleF(mPosition, new SizeF((float)mSlotLength, (float)mDiameter));
                        Matrix2 matrix = Matrix2.Rotation(SlotAngleRadians);
                        Vector2 directionAlongLength = matrix * Vector2.XAxis;
                        Vector2 directionAlongWidth = matrix * Vector2.YAxis;

                        // This moves the body rectangle back by half a diameter across the slot,
                        // so it straddles the centre line. Square slots are also moved back along
                        // the slot and lengthened by one diameter, to cover the square ends.
                        Vector2 slotMove = directionAlongWidth * -(mDiameter / 2.0);
                        if (mHoleType == HoleType.SquareSlot)
                        {
                            slotMove += directionAlongLength * -(mDiameter / 2.0);
                            slotBounds.Width += (float)mDiameter;
                        }
                        slotBounds.X += (float)slotMove.X;
                        slotBounds.Y += (float)slotMove.Y;

                        return Functions.RotatedRectanglesIntersect(rectangle, slotBounds, 0, SlotAngleRadians);
                    }
                case HoleType.Regular:
                case HoleType.CounterSunk:
                case HoleType.BlindHole:
                default:
                    return Functions.RectangleIntersectsWithCircle(rectangle, mPosition, mDiameter / 2);
            }
        }
        /// <summary>Is the hole clashing with another hole (using Hole Center Line clash detection).
        /// </summary>
        public bool IsClashing()
        {
            return mParentPiece.GetProfileView(mFace).HoleCentreLineIsClashing(this);
        }
        /// <summary>Test to see if the hole is contained by the test rectangle.</summary>
        /// <returns>true if the holes complete bounds are contained by the test rectangle.</returns>
        public bool ContainedBy(RectangleF rectangle)
        {
            // Containment uses the axis-aligned bounds, so rotated square slots count as their
            // enclosing box.
            return rectangle.Contains(GetBoundingRectangle());
        }
        /// <summary>Move the hole by the specified amount.</summary>
        public void MoveHole(PointF moveVector)
        {
            // Only the start point moves. The slot end moves with it because it is stored relative
            // to the start.
            mPosition.X += moveVector.X;
            mPosition.Y += moveVector.Y;
        }
        /// <summary>Get the global space position of the hole.</summary>
        public Vector2 GetGlobalPosition()
        {
            return mParentPiece.ConvertProfilePointToGlobalPoint(mFace, Position);
        }
        /// <summary>Clone the hole.</summary>
        public HoleView Clone()
        {
            // MemberwiseClone copies fields shallowly, so any reference-type fields such as the
            // parent piece and group are shared with the original.
            return (HoleView)this.MemberwiseClone();
        }
        #endregion
    }
}
