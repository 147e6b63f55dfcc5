/*
 * Declares the export settings: three on/off output flags, a decimal-place count and a macro
 * element identifier.
 */
namespace FeniceWriter
{
    public interface IFeniceParameters
    {
        bool OutputPopMarks { get; set; }

        bool OutputScribeData { get; set; }

        bool OutputMacros { get; set; }

        int NumberOfDecimalPlaces { get; set; }

        string MacroElementIdentifier { get; set; }
    }
}
