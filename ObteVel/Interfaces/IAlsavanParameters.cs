/*
 * Output switches for pop marks, scribe data and macros, plus the decimal places and macro element
 * identifier.
 */
namespace ObteVel.Interfaces
{
    public interface IAlsavanParameters
    {
        bool OutputPopMarks { get; }
        bool OutputScribeData { get; }
        bool OutputMacros { get; }
        int NumberOfDecimalPlaces { get; }
        string MacroElementIdentifier { get; }
    }
}
