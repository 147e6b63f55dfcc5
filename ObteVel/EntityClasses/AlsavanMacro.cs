/*
 * Holds one notching macro, a name plus named numeric parameters, and writes it as a single line
 * starting with "[NOTCH] MAC:" and the name. Each parameter follows in the dictionary's
 * enumeration order as its key joined directly to the formatted value. The first two characters of
 * the name form the prefix. For a five-character name, the third character is matched against the
 * PieceEnd descriptions to find which end of the piece the macro belongs to.
 */
using ObteVel.Helper;
using ObteVel.Interfaces;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text;

namespace ObteVel.EntityClasses
{
    public class AlsavanMacro : IOutput
    {
        #region Public Enumerations

        public enum PieceEnd
        {
            /// <summary>
            /// These description letters are what GetMacroEnd matches against; NotSet carries an
            /// empty description.
            /// </summary>
            [Description("")]
            NotSet,
            [Description("I")]
            Initial,
            [Description("F")]
            Final,
            [Description("M")]
            Middle
        }

        #endregion Public Enumerations

        #region Public Fields

        public string _MacroName;

        #endregion Public Fields

        #region Properties

        public Dictionary<string, double> _NumericParameters { get; set; }

        /// <summary>
        /// So it does not have the PieceEnd
        /// </summary>
        public string MacroPreFix
        {
            get
            {
                // The name must have at least two characters: a shorter name makes Substring throw
                // ArgumentOutOfRangeException, and a null name throws NullReferenceException.
                return _MacroName.Substring(0, 2);
            }
        }

        #endregion Properties

        #region Constructors

        public AlsavanMacro()
        {
            _NumericParameters = new Dictionary<string, double>();
        }



        #endregion Constructors

        #region Public Methods

        #region IOutput implementation

        public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
        {
            StringBuilder line = new StringBuilder("[NOTCH] ");

            line.AppendFormat("MAC:{0} ", _MacroName);

            foreach (var entry in _NumericParameters)
            {
                string stringOutput = AC.StruCam.Format.DblToString(entry.Value, 0, ' ', numberOfDecimalPlaces);
                // The value is already a string here, and the invariant culture keeps the rest of
                // the line independent of the machine's locale.
                line.AppendFormat(CultureInfo.InvariantCulture, "{0}{1} ", entry.Key, stringOutput);
            }
            streamOutputFile.WriteLine(line.ToString());

            #endregion IOutput implementation
        }

        #endregion Public Methods
        internal PieceEnd GetMacroEnd()
        {
            PieceEnd pieceEnd = PieceEnd.NotSet;

            // Names of any other length stay NotSet. A five-character name whose third character
            // is "F" gives Final through GetValueFromDescription.
            if (_MacroName.Length == 5)
            {
                string macroEnd = _MacroName.Substring(2, 1);
                pieceEnd = macroEnd.GetValueFromDescription<PieceEnd>();
            }
            return pieceEnd;
        }
    }

}
