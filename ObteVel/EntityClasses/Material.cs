using System.IO;
using System.Text;
using ObteVel.Interfaces;

namespace ObteVel.EntityClasses
{
    public class Material : ParameterData, IOutput
    {
        /// <summary>
        /// Writes out parameters based on dictionary references
        /// material entity should only have text parameters.
        /// </summary>
        public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
        {
            // The block header line comes first. The entries follow on a single "[MAT] " line.
            streamOutputFile.WriteLine("[[MAT]]");
            var sb = new StringBuilder("[MAT] ");
            foreach (var kvp in _TextParameters)
            {
                // Each pair is followed by a space, so several text parameters stay apart.
                sb.AppendFormat("{0}:{1} ", kvp.Key, kvp.Value);
            }
            streamOutputFile.WriteLine(sb.ToString());
            streamOutputFile.WriteLine("");
        }
    }
}
