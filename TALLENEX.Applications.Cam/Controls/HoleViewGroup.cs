/*
 * Extends a hole view with settings for laying out an array of holes: the axis the array is
 * ordered along, its horizontal and vertical alignment, and a collection of array components. A
 * group is built from an existing hole view, taking over its face, hole type, diameter, position,
 * slot end, depth, head diameter, countersink setting, units and imperial precision. ResetArrays
 * restores the layout defaults, and Clone makes a copy whose component collection is independent
 * of the source.
 */
using System.Collections.Generic;
using TALLENEX.Shared.StruCad;
using System.ComponentModel;
using TALLENEX.Shared.Geometry;
using System.Windows.Forms;

namespace TALLENEX.Applications.Cam.Controls
{
    public class HoleViewGroup:HoleView
    {
        public enum ArrayOrderAxis
        {
            XAxis,
            YAxis
        }
        public enum HorizontalAlignment
        {
            Left, 
            Right,
        }
        public enum VerticalAlignment
        {
            Top,
            Bot
        }


        /// <summary>
        /// Static defaults are shared by every instance and can be changed from outside; each
        /// spacing default is twice the diameter default (44 = 2 × 22).
        /// </summary>
        public static double _defaultHoleDiameter=22d;
        public static double _defaultHoleSpacingX=44d;
        public static double _defaultHoleSpacingY=44d;


        private ArrayOrderAxis mArrayOrderAxis;
        private HorizontalAlignment mHorizontalAlignment;
        private VerticalAlignment mVerticalAlignment;
        private HoleArrayCollection mComponentsCollection;

        /// <summary>
        /// Clone does not copy this list, so a cloned group starts with an empty one.
        /// </summary>
        private List<List<HoleView>> mCreatedHoles=new List<List<HoleView>>();

        [BlindHole(true), StandardHole(true), SlotAttribute(true), CountersunkHole(true)]
        [TypeConverter(typeof(LocalizedEnumTypeConverter))]
        [ReadOnly(false)]
        [LocalizedCategory("HoleArrayPropertiesCaption")]
        [LocalizedDisplayName("HoleArraysOrderAxisCaption")]
        [LocalizedDescription("HoleArraysOrderAxisDescriptionCaption")]
        public ArrayOrderAxis ArrayOrderingAxis
        {
            get
            {
                return mArrayOrderAxis;
            }
            set
            {
                mArrayOrderAxis = value;
            }
        }

        /// <summary>
        /// Browsable(false) hides this alignment from the property grid, but it stays settable in
        /// code.
        /// </summary>
        [TypeConverter(typeof(LocalizedEnumTypeConverter))]
        [ReadOnly(false)]
        [Browsable(false)]
        public HorizontalAlignment ArrayHorizontalAlignment
        {
            get
            {
                return mHorizontalAlignment;
            }
            set
            {
                mHorizontalAlignment = value;
            }
        }

        [TypeConverter(typeof(LocalizedEnumTypeConverter))]
        [ReadOnly(false)]
        [Browsable(false)]
        public VerticalAlignment ArrayVerticalAlignment
        {
            get
            {
                return mVerticalAlignment;
            }
            set
            {
                mVerticalAlignment = value;
            }
        }

        /// <summary>
        /// There is no setter, so only the constructor, ResetArrays or Clone can replace the
        /// collection; callers can still change the contents of the instance they get.
        /// </summary>
        [TypeConverter(typeof(HoleArrayConverter))]
        [ReadOnly(false)]
        [BlindHole(true), StandardHole(true), SlotAttribute(true), CountersunkHole(true)]
        [LocalizedCategory("HoleArrayPropertiesCaption")]
        [LocalizedDisplayName("HoleArraysCaption")]
        [LocalizedDescription("HoleArraysDescriptionCaption")]
        public HoleArrayCollection ComponentsCollection
        {
            get
            {
                return mComponentsCollection;
            }
        }


        [Browsable(false)]
        public void ResetArrays()
        {
            mArrayOrderAxis = ArrayOrderAxis.XAxis;
            mHorizontalAlignment=HorizontalAlignment.Left ;
            mVerticalAlignment=VerticalAlignment.Top ;
            // A new collection replaces the old one instead of clearing it, so any caller still
            // holding the old instance keeps its components.
            mComponentsCollection = new HoleArrayCollection();
        }


        /// <summary>
        /// The ordering axis and both alignments are not set here and keep their enum defaults:
        /// XAxis, Left and Top.
        /// </summary>
        public HoleViewGroup(PieceView pieceView, HoleView hole)
            : base(pieceView, hole.Face, hole.HoleType, hole.Diameter, hole.Position, hole.SlotEndPosition, hole.Depth, hole.HeadDiameter, hole.CountersunkBored)
        {
            Units = hole.Units;
            ImperialPrecision = hole.ImperialPrecision;
            mComponentsCollection = new HoleArrayCollection();
        }

        public HoleViewGroup Clone()
        {
            HoleViewGroup newHoleView = new HoleViewGroup(ParentPiece, this);
            newHoleView.Units = Units;
            newHoleView.ImperialPrecision = ImperialPrecision;
            newHoleView.mArrayOrderAxis = mArrayOrderAxis;
            newHoleView.mHorizontalAlignment = mHorizontalAlignment;
            newHoleView.mVerticalAlignment = mVerticalAlignment;
            newHoleView.mComponentsCollection = new HoleArrayCollection();
            // Each component is cloned on its own, so editing the copy's components leaves the
            // original group unchanged.
            foreach (HoleArrayComponent comp in mComponentsCollection)
            {
                newHoleView.mComponentsCollection.Add(comp.Clone());
            }
            return newHoleView;
        }
    }
}
