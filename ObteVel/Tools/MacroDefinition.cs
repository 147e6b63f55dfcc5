/*
 * Describes a notching macro: a two-letter name, a group code, its tool, key parameters and ends.
 * The constructor validates before assigning, so an object with a bad name or group code is never
 * built.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using ObteVel.Interfaces;
using ObteVel.Enums;

namespace ObteVel.Tools
{
    public class MacroDefinition : IMacroDefinition
    {
        public string MacroName { get; private set; }
        public int GroupCode { get; private set; }
        public NotchingTool Tool { get; private set; }
        public List<MacroEnds> Ends { get; set; }
        public List<string> KeyExtremetityParameters { get; set; }

        public MacroDefinition(string macroName, int groupCode, NotchingTool tool, List<string> keyParameters, List<MacroEnds> ends)
        {
            ValidateMacroName(macroName, groupCode);

            MacroName = macroName;
            GroupCode = groupCode;
            Tool = tool;
            KeyExtremetityParameters = keyParameters;
            Ends = ends;
        }

        static void ValidateMacroName(string macroName, int groupCode)
        {
            // A null name throws NullReferenceException at this check, before any
            // ArgumentException.
            if (macroName.Length != 2)
            {
                throw new ArgumentException("Macro Name Invalid");
            }

            // The name must be exactly two uppercase letters A to Z: 'NT' passes, while 'nt' and
            // 'N1' fail.
            var reg = new Regex("^[A-Z]{2}$");

            if (reg.IsMatch(macroName) == false)
            {
                throw new ArgumentException("Macro Name Invalid");
            }


            // Only a group code of 1 passes this range check.
            if ((groupCode < 1) || (groupCode > 1))
            {
                throw new ArgumentException("Maximum Group Code Invalid");
            }

        }
    }
}
