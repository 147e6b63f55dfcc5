/*
 * Holds the export flags and formatting settings behind IFeniceParameters; the constructor sets
 * two decimal places and the "NOTCH" macro identifier and leaves every flag false.
 */
namespace FeniceWriter
{
    public class FeniceOutputOptions : IFeniceParameters
    {
        public FeniceOutputOptions()
        {
            NumberOfDecimalPlaces = 2;
            MacroElementIdentifier = "NOTCH";
        }

        public bool OutputPopMarks { get; set; }

        public bool OutputScribeData { get; set; }

        public bool OutputMacros { get; set; }

        public int NumberOfDecimalPlaces { get; set; }

        public string MacroElementIdentifier { get; set; }
    }
}
