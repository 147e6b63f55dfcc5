namespace TALLENEX.Shared.Utility
{
    /// <summary>Length units for displays.</summary>
    public enum UnitsOfMeasurement
    {
        Millimetres,
        Inches
    }

    /// <summary>Mass units for displays.</summary>
    public enum UnitsOfMass
    {
        Kilograms,
        Pounds
    }

    /// <summary>Area units for displays.</summary>
    public enum UnitsOfArea
    {
        SquareMetres,
        SquareFeet
    }

    /// <summary>Volume units for displays.</summary>
    public enum UnitsOfVolume
    {
        CubicMetres,
        CubicFeet
    }

    /// <summary>Units for an Nth power of a length.</summary>
    public enum UnitsOfNthPower
    {
        Millimetres,
        Inches
    }

    /// <summary>How inches are shown.</summary>
    public enum InchDisplayStyle
    {
        Decimal,
        Fractional
    }

    /// <summary>An object that tells in which units its values are shown.</summary>
    public interface IUnitsProvider
    {
        UnitsOfMeasurement Units { get; }
    }
}
