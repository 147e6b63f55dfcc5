/*
 * Describes one macro call and renders it as a 'MAC:' line. The line holds the macro name, an end
 * suffix and the group code, followed by each parameter name with its value formatted to two
 * decimals.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using AC.StruCam;
using ObteVel.Helper;

namespace ObteVel
{
    public class Macro
    {
        public enum PieceEnd
        {
            [Description("I")]
            Initial,
            [Description("F")]
            Final,
            [Description("M")]
            Middle,
            NotSet
        }

        /// <summary>
        /// The caller's list is kept by reference, so later changes to it appear in ToString.
        /// </summary>
        private readonly List<Tuple<string, double>> _parameterData;

        public string MacroName { get; set; }
        public string GroupCode { get; set; }
        public PieceEnd EndOfPiece { get; set; }

        public Macro(string name, PieceEnd end, string postfix, List<Tuple<string, double>> parameters)
        {
            MacroName = name;
            EndOfPiece = end;
            GroupCode = postfix;

            _parameterData = parameters;
        }

        private string CreateMacroName()
        {
            // The end letter comes from Utility.GetDescription; NotSet carries no Description
            // attribute.
            return MacroName + Utility.GetDescription(EndOfPiece) + GroupCode;
        }


        public override String ToString()
        {

            var stringBuilder = new StringBuilder("MAC:" + CreateMacroName());

            foreach (var item in _parameterData)
            {
                var value = Format.DblToString(item.Item2, 0, ' ', 2);
                // Each parameter is appended after a space, with name and value written together
                // and nothing between them.
                stringBuilder.Append(" " + item.Item1 + value);
            }

            return stringBuilder.ToString();
        }


    }
}
