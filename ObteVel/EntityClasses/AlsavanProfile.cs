/*
 * Writes the profile's parameters as a block: a "[[PRF]]" line, then one "[PRF]" line and a blank
 * line. On the "[PRF]" line each text parameter appears as key:value, followed by each numeric
 * parameter as its key joined directly to its formatted value. The two parameter dictionaries come
 * from ParameterData.
 */
using AC.StruCam;
using ObteVel.Interfaces;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace ObteVel.EntityClasses
{
    public class AlsavanProfile : ParameterData, IOutput
    {
        #region IOutput implementation

        public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
        {
            streamOutputFile.WriteLine(@"[[PRF]]");

            StringBuilder output = new StringBuilder("[PRF]  ");

            foreach (KeyValuePair<string, string> keyAndValue in _TextParameters)
            {
                output.AppendFormat("{0}:{1} ", keyAndValue.Key, keyAndValue.Value);
            }
            foreach (KeyValuePair<string, double> keyAndValue in _NumericParameters)
            {
                // Numeric values use the caller's decimal places, the same formatting call
                // AlsavanMacro uses.
                string stringOutput = Format.DblToString(keyAndValue.Value, 0, ' ', numberOfDecimalPlaces);
                output.AppendFormat("{0}{1} ", keyAndValue.Key, stringOutput);
            }
            streamOutputFile.WriteLine(output.ToString());
            streamOutputFile.WriteLine();
        }
        #endregion
    }
}
