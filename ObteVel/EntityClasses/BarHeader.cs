/*
 * Writes a bar block: the [[BAR]] and [HEAD] tags, then one line of text parameters as key:value,
 * then one line of numeric parameters with key and value run together, then AdditionalParameters
 * on its own line.
 */
using System.IO;
using System.Text;
using ObteVel.Interfaces;

namespace ObteVel.EntityClasses
{
    public class BarHeader : ParameterData, IOutput
    {
        public string AdditionalParameters { get; set; }

        public void Write(StreamWriter streamOutput, int numberOfDecimalPlaces)
        {
            streamOutput.WriteLine("[[BAR]]");
            streamOutput.WriteLine("[HEAD]");

            var stringBuilder = new StringBuilder();

            foreach (var kvp in _TextParameters)
            {
                stringBuilder.AppendFormat("{0}:{1} ", kvp.Key, kvp.Value);
            }
            streamOutput.WriteLine(stringBuilder.ToString());

            stringBuilder = new StringBuilder();
            foreach (var kvp in _NumericParameters)
            {
                // Values use the double's default string form through AppendFormat, so no
                // decimal-place formatting is applied on this line.
                stringBuilder.AppendFormat("{0}{1} ", kvp.Key, kvp.Value);
            }
            streamOutput.WriteLine(stringBuilder.ToString());

            streamOutput.WriteLine(AdditionalParameters);
        }

    }
}
