using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace TALLENEX.Applications.Cam
{
    //------------------------------------------------------------
    // Denotes a specific cope pattern on a specific side at a specific position
    // Used by the CopeCommentBlock class
    //
    public class CopeCommentLine
    {
        // A comment line string consists of parts separated by '|' characters
        // 
        // Part One         - CopeSide got as string, and then parsed
        // Part Two         - Copeid, also parsed as a particular ID in CopeLibrary
        // Remaining Parts  - Parameters of cope, each with two parts: name=value

        public CopeCommentLine(CopeSide copeSide, string copePatternID, List<Tuple<string, double>> copeVars)
        {
            // Valid is true only when the side is known and the pattern ID is one the library
            // accepts; the variables are stored as given and are not checked here.
            CopeSide = copeSide;
            CopePatternID = copePatternID;
            CopeVariables = copeVars;
            Valid = CopeSide != CopeSide.Unknown;
            Valid &= CopeLibrary.IsValidCopePatternID(copePatternID);
        }
        
        /// <summary>
        /// Reads one line written by ToCommentString; if anything fails, Valid stays false and the
        /// side, pattern and variables keep their defaults.
        /// </summary>
        public CopeCommentLine(string commentLine)  // constructor parsing the comment line
        {
            bool valid = false;
            if (commentLine != null && commentLine.Length > 4)                 // Needs to be more than 4 Chars
            {
                // Takes off the first three characters without looking at them, so the line must
                // begin with a three-character marker or the side name gets cut.
                commentLine = commentLine.Remove(0, 3);                        // We need to remove the leading comment marker of the comment line                   
               
                // ToCommentString ends every line with '|', so the last segment is usually empty;
                // that is harmless because it has no '=' and the loop skips it.
                string[] stringSegments = commentLine.Split('|');              // Split the comment line by '|' characters
                
                if (stringSegments.Length >= 2)                                // At least, we need the CopeSide and the pattern label
                {
                    // Get the CopeSide, need to ensure it is a valid one
                    CopeSide cSide;
                    
                    // Get the CopePatternID, it needs to be valid too!
                    string cPatternID = stringSegments[1];
                    // The pattern ID is checked before the side, but both results are ANDed, so
                    // neither check can be skipped and the order does not matter.
                    valid = CopeLibrary.IsValidCopePatternID(cPatternID);
                    valid &= Enum.TryParse(stringSegments[0], out cSide);
                    
                    // OK, now we can loop through and get the parameters, ie all other segments, each segment is: name=value
                    List<Tuple<string, double>> copeVars = new List<Tuple<string, double>>();
                    // Segments from index 2 on are name=value pairs; a segment with no '=' or with
                    // more than one '=' is skipped and does not fail the line.
                    for (int c = 2; c < stringSegments.Length; ++c)
                    {
                        string[] opVarVal = stringSegments[c].Split('=');
                        if (opVarVal.Length == 2)
                        {
                            string varName=opVarVal[0];
                            valid &= CopeLibrary.IsValidVarName(varName);  // Just make sure that the variable name is acceptable
                            double varValue;
                            // ToCommentString writes with the invariant culture; lines written earlier
                            // with the current culture are still accepted when the invariant read fails.
                            valid &= (Double.TryParse(opVarVal[1], NumberStyles.Float, CultureInfo.InvariantCulture, out varValue)
                                      || Double.TryParse(opVarVal[1], NumberStyles.Float, CultureInfo.CurrentCulture, out varValue));
                            // Once any pair fails, valid stays false and later pairs are no longer
                            // added, so a partly parsed list is never kept.
                            if (valid)
                            {
                                copeVars.Add(new Tuple<string, double>(varName, varValue));
                            }
                        }
                    }

                    // The members are set only when everything parsed; otherwise CopeVariables
                    // stays empty.
                    if (valid)
                    {
                        // The segment is valid, and hence we can initialize our class members
                        CopeSide = cSide;
                        CopePatternID = cPatternID;
                        CopeVariables = copeVars;
                    }
                }
            }
            Valid = valid;
        }
        
        internal bool Valid { get; set; }
        internal CopeSide CopeSide { get; set; }
        internal string CopePatternID { get; set; }
        internal List<Tuple<string, double>> CopeVariables { get; set; } = new List<Tuple<string, double>>();

        /// <summary>
        /// Gives "Side|PatternID|name=value|...|", always ending in '|'. For example, Left, pattern
        /// "P1" and variables a=10 and b=2.5 give "Left|P1|a=10|b=2.5|". No comment marker is added
        /// here.
        /// </summary>
        internal string ToCommentString()
        {
             string commentLine = CopeSide + "|";
             commentLine = commentLine + CopePatternID + "|" ;
             foreach (var copevar in CopeVariables)
             {
                 // Written with the invariant culture, so a value reads back on any machine;
                 // double.ToString may round, so it is not guaranteed to be bit-identical.
                 commentLine += copevar.Item1 + "=" + copevar.Item2.ToString(CultureInfo.InvariantCulture) + "|";
             }
             return commentLine;
        }
    }

    //------------------------------------------------------------
    // Associated with a particular Cope
    //
    public class CopeCommentBlock
    {
        //
        // Initialise with Cope class and extract all the parameters from it 
        //
        public CopeCommentBlock(Cope cope)
        {
            // Starts out valid and becomes false as soon as any line it builds is invalid.
            mValid = true;
            mParsedCommentLines = new List<CopeCommentLine>();

            // Only the sides in Cope.LeftRightSides are written, and read-only patterns are left
            // out, so they never appear in the comment block.
            foreach (var curCopeSide in Cope.LeftRightSides)
            {
                var copeParameters = cope.GetSideParameters(curCopeSide).CopeParameters;
                foreach (var cp in copeParameters)
                {
                    if (!cp.Pattern.HasFlag(CopePattern.Flags.ReadOnly))
                    {
                        List<Tuple<string, double>> vars = new List<Tuple<string, double>>();
                        foreach (CopeVariable var in cp.Variables.Values)
                        {
                            vars.Add(new Tuple<string, double>(var.Name, var.Value));
                        }

                        var commentLine = new CopeCommentLine(curCopeSide, cp.Pattern.ID, vars);
                        mValid &= commentLine.Valid;
                        mParsedCommentLines.Add(commentLine);
                    }
                }
            }
        }
        //
        // Initialise with List of Strings that might contain CopeComment Lines 
        //
        public CopeCommentBlock(List<string> headerComments)
        {
            mParsedCommentLines = new List<CopeCommentLine>();
            
            if (headerComments != null)
            {
                
                bool inRange = false;
                foreach (var curLine in headerComments)
                {
                    // Lines are collected only after a line containing the begin token. A second
                    // begin token sets mValid back to true, which drops the result of lines
                    // already read.
                    if (curLine.Contains(ms_BeginToken))
                    {
                        inRange = true;
                        // If no begin token is found, mValid keeps its default of false and the
                        // block is invalid.
                        mValid = true;
                    }
                    else if (inRange)
                    {
                        // Stops at the first end token. With no end token, every line up to the
                        // end of the list is parsed as a cope line.
                        if (curLine.Contains(ms_EndToken))
                        {
                            break;
                        } 
                        var commentLine = new CopeCommentLine(curLine);
                        mParsedCommentLines.Add(commentLine);
                        mValid &= commentLine.Valid;
                    }
                }
            }
        }

        internal bool Valid { get { return mValid; } }
        internal List<CopeCommentLine> ParsedCommentLines { get { return mParsedCommentLines; } }
        /// <summary>
        /// Each call builds a new list: a begin marker line, one line per parsed cope line, then an
        /// end marker line. The reading constructor only needs the tokens to appear somewhere
        /// within the marker lines.
        /// </summary>
        internal List<string> CommentLineStrings
        {
            get
            {
                List<string> commentLineStrings = new List<string>();
                commentLineStrings.Add(ms_CommentMarker + ms_BeginToken + "***************************************************");
                foreach (CopeCommentLine c in mParsedCommentLines)
                {
                    commentLineStrings.Add(ms_CommentMarker + c.ToCommentString());   // the reading constructor strips the marker
                }
                commentLineStrings.Add(ms_CommentMarker + ms_EndToken + "****************************************************");
                return commentLineStrings;
            }
        }

        //
        // Keeps a track of the parsed comment lines which are read in the 
        //  constructor CopeCommentBlock(List<string> headerComments)
        //
        private bool mValid;
        private List<CopeCommentLine> mParsedCommentLines;
        
        // These two tokens are used to denote a begin and end of the range for
        // a Brivorix-Specific CopeComment Block
        //
        private static string ms_BeginToken = @"BRIVORIX_BEGIN_CUTS"; 
        private static string ms_EndToken = @"BRIVORIX_END_CUTS";
        // The three characters CopeCommentLine removes before parsing (a DSTV comment line).
        private static string ms_CommentMarker = @"** ";
    }
}
