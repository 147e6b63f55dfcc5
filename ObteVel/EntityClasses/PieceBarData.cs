using System.Collections.Generic;
using System.IO;
using System.Text;
using ObteVel.Interfaces;
using AC.StruCam;

namespace ObteVel.EntityClasses
{
    /// <summary>
    /// Create a class that will be responsible for writing the bar data parameters 
    /// </summary>
    public class PieceBarData : ParameterData, IOutput
    {
        /// <summary>
        /// Gets and Sets the integer parameters
        /// </summary>
        public Dictionary<string, int> _IntegerParameters { get; set; }

        public PieceBarData()
        {
            _IntegerParameters = new Dictionary<string, int>();
        }


        /// <summary>
        /// Outputs bar data parameters
        /// </summary>
        /// <param name="streamOutput">Stream writer to write the output</param>
        /// <param name="numberOfDecimalPlaces">Gets the number of decimal places</param>
        public void Write(StreamWriter streamOutput, int numberOfDecimalPlaces)
        {
            var sb = new StringBuilder();
            // The order is text, then numeric, then integer parameters, each followed by a
            // trailing space.
            foreach (var kvp in _TextParameters)
            {
                sb.AppendFormat("{0}:{1} ", kvp.Key, kvp.Value);
            }
            foreach (var kvp in _NumericParameters)
            {
                // Numbers are formatted through DblToString so that large or small values are not
                // written in scientific notation.
                string nonScientificNotation = Format.DblToString(kvp.Value, 0, ' ', numberOfDecimalPlaces);
                sb.AppendFormat("{0}{1} ", kvp.Key, nonScientificNotation);
            }
            foreach (var kvp in _IntegerParameters)
            {
                sb.AppendFormat("{0}{1} ", kvp.Key, kvp.Value);
            }
            streamOutput.WriteLine(sb.ToString());
        }

    }
}
