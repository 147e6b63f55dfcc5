/*
 * Writes a piece head block as three lines. The first is [HEAD] followed by text parameters as
 * key:value, the second holds numeric parameters with key and formatted value run together, and
 * the third holds integer parameters the same way. Integer parameters live in this class; text and
 * numeric ones come from ParameterData.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;
using AC.StruCam;
using ObteVel.Interfaces;

namespace ObteVel.EntityClasses
{
    public class PieceHeader : ParameterData, IOutput
    {
        public Dictionary<string, int> _IntegerParameters { get; set; }

        public PieceHeader()
        {
            _IntegerParameters = new Dictionary<string, int>();
        }


        public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
        {
            var stringBuilder = new StringBuilder("[HEAD]   ");


            foreach (var kvp in _TextParameters)
            {
                stringBuilder.AppendFormat("{0}:{1} ", kvp.Key, kvp.Value);
            }
            streamOutputFile.WriteLine(stringBuilder.ToString());


            stringBuilder = new StringBuilder();
            foreach (var kvp in _NumericParameters)
            {
                // Numeric values go through Format.DblToString with the caller's decimal places,
                // unlike in BarHeader.
                string value = Format.DblToString(kvp.Value, 0, ' ', numberOfDecimalPlaces);

                stringBuilder.AppendFormat("{0}{1} ", kvp.Key, value);
            }
            streamOutputFile.WriteLine(stringBuilder.ToString());


            stringBuilder = new StringBuilder();
            foreach (var kvp in _IntegerParameters)
            {
                // For example, key QI with value 3 is written as 'QI3 '.
                stringBuilder.AppendFormat("{0}{1} ", kvp.Key, kvp.Value);
            }
            streamOutputFile.WriteLine(stringBuilder.ToString());

        }
    }
}
