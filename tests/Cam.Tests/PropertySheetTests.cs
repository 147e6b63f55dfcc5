/*
 * Checks how the property grid sees DSTV settings and holes: PropertySorter's ordering of
 * DstvProperties, captions, categories and converters on HoleView, and CreateHoleView's centring
 * of Y. Values go through each property's descriptor and TypeConverter, the way a grid uses them.
 * The Context class passes the hole as the instance, so the length converter can read its units.
 */
using System.ComponentModel;
using System.Linq;
using TALLENEX.Applications.Cam;
using TALLENEX.Applications.Cam.Controls;
using TALLENEX.Applications.Cam.Drawing;
using TALLENEX.Shared.Geometry;
using TALLENEX.Shared.Utility;
using Xunit;

namespace Cam.Tests
{
    public class PropertySheetTests
    {
        [Fact]
        public void DstvSheetListsUnnumberedByNameThenByOrder()
        {
            DstvProperties sheet = new DstvProperties();
            // GetProperties is called with no context and no attributes, and only the order of the
            // returned names is checked.
            string[] names = new PropertySorter().GetProperties(null, sheet, null).Cast<PropertyDescriptor>().Select(p => p.Name).ToArray();
            // The unnumbered ones (section sizes, reference points) first, by name; then orders 1 to 10.
            Assert.Equal(new[] { "BottomFlangeCutsReferencePoint", "BottomFlangeHolesReferencePoint", "Depth" }, names.Take(3));
            Assert.Equal(new[] { "OrderIdentification", "DrawingIdentification", "PhaseIdentification", "PieceIdentification",
                "SteelQuality", "QuantityOfPieces", "SkewCutAngleWebStart", "SkewCutAngleWebEnd", "SkewCutAngleFlangeStart", "SkewCutAngleFlangeEnd" },
                names.Skip(names.Length - 10));
        }

        [Fact]
        public void PropertiesShowReadableCaptionsAndValues()
        {
            HoleView hole = new HoleView(HoleRulesTests.Piece(), FaceType.WebFront, HoleType.CounterSunk, 22, new Vector2(100, 150), new Vector2(100, 150), 5, 32, false);
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(hole);

            PropertyDescriptor type = properties["HoleType"];
            Assert.Equal("Hole type", type.DisplayName);
            Assert.Equal("Hole", type.Category);
            Assert.Equal("The kind of hole.", type.Description);
            // The enum converter works both ways with readable names: Countersunk going out, and
            // "Square slot" back to SquareSlot.
            Assert.Equal("Countersunk", type.Converter.ConvertToString(HoleType.CounterSunk));
            Assert.Equal(HoleType.SquareSlot, type.Converter.ConvertFromString("Square slot"));

            PropertyDescriptor bored = properties["CountersunkBored"];
            // Booleans show as No and Yes in both directions.
            Assert.Equal("No", bored.Converter.ConvertToString(false));
            Assert.Equal(true, bored.Converter.ConvertFromString("Yes"));

            // Lengths are edited as numbers, in inches when the hole says so.
            PropertyDescriptor diameter = properties["Diameter"];
            // Invariant conversion gives a plain number, and 24.5 set through the descriptor
            // reaches Diameter.
            Assert.Equal("22", diameter.Converter.ConvertToInvariantString(hole.Diameter));
            diameter.SetValue(hole, diameter.Converter.ConvertFromInvariantString("24.5"));
            Assert.Equal(24.5, (double)hole.Diameter);
            hole.Units = UnitsOfMeasurement.Inches;
            // With the hole in inches and passed through Context, 25.4 shows as 1" and 2" reads
            // back as 50.8, at 25.4 per inch.
            Assert.Equal("1\"", diameter.Converter.ConvertToString(new Context(hole), System.Globalization.CultureInfo.InvariantCulture, (Length)25.4));
            Assert.Equal(50.8, (double)(Length)diameter.Converter.ConvertFrom(new Context(hole), System.Globalization.CultureInfo.InvariantCulture, "2\""), 6);

            // The display name and category are also found when reading from the type, with no
            // instance.
            Assert.Equal("Order", TypeDescriptor.GetProperties(typeof(DstvProperties))["OrderIdentification"].DisplayName);
            Assert.Equal("DSTV", TypeDescriptor.GetProperties(typeof(DstvProperties))["OrderIdentification"].Category);
        }

        [Fact]
        public void CreateHoleViewCentresYAndLocksIt()
        {
            HoleView hole = new HoleView(HoleRulesTests.Piece(), FaceType.WebFront, HoleType.Regular, 22, new Vector2(100, 40), new Vector2(100, 40), 0, 0, false);
            CreateHoleView create = new CreateHoleView(new CamControl(hole.ParentPiece), hole);
            Assert.False(TypeDescriptor.GetProperties(create)["PositionY"].IsReadOnly);
            Assert.Equal(22.0, (double)create.Diameter);

            // CentreY puts Y at 150, half the 300 depth, and makes PositionY read-only until
            // CentreY is turned off again.
            create.CentreY = true;
            Assert.Equal(150.0, (double)create.PositionY);
            Assert.True(TypeDescriptor.GetProperties(create)["PositionY"].IsReadOnly);
            create.CentreY = false;
            Assert.False(TypeDescriptor.GetProperties(create)["PositionY"].IsReadOnly);
        }

        /// <summary>
        /// Minimal context that carries the instance; the other members return null or do nothing,
        /// and OnComponentChanging returns true.
        /// </summary>
        class Context : ITypeDescriptorContext
        {
            public Context(object instance) { Instance = instance; }
            public object Instance { get; private set; }
            public IContainer Container { get { return null; } }
            public PropertyDescriptor PropertyDescriptor { get { return null; } }
            public void OnComponentChanged() { }
            public bool OnComponentChanging() { return true; }
            public object GetService(System.Type serviceType) { return null; }
        }
    }
}
