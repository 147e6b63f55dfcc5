/*
 * Reads a DSTV file line by line, tracking the name of the current block and passing each data
 * line to the parser for that block. Hole, text and marking lines become entries in a DstvData
 * object as they are read. Header lines are only collected during the pass and are turned into
 * DstvHeader values after it, by their position in the block. The current marking line is carried
 * from one KO/PU line to the next and is reset at every block name. Number parses every numeric
 * field, so all values read the same way regardless of the machine's culture.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using AC.DSTV;
using AC.DSTV.DstvUtility;

namespace TALLENEX.DstvReader
{
    /// <summary>
    /// Reads one DSTV NC file into DstvData: the ST header, BO holes, SI signing texts and KO/PU
    /// marking lines. "**" comment lines are skipped, other blocks are passed over, EN ends the file.
    /// </summary>
    public class DstvFileReader
    {
        /// <summary>
        /// The using block closes the file even when parsing throws.
        /// </summary>
        public static DstvData Read(string fileName)
        {
            using (var reader = new StreamReader(fileName))
            {
                return Read(reader);
            }
        }

        /// <summary>
        /// block stays null until the first block name, so lines before it, like lines of any block
        /// not in the switch, fall through and are dropped.
        /// </summary>
        public static DstvData Read(TextReader reader)
        {
            var data = new DstvData();
            var headerLines = new List<string>();
            string block = null;
            DstvScribeContour contour = null;
            string line;

            while ((line = reader.ReadLine()) != null)
            {
                // Checked before anything else so comment lines are never read as data of the
                // current block.
                if (line.TrimStart().StartsWith("**"))
                {
                    continue;
                }
                if (IsBlockName(line))
                {
                    // Resetting contour makes a new KO or PU block start a new marking line, even
                    // on the same face as the last one.
                    block = line.Trim();
                    contour = null;
                    if (block == "EN")
                    {
                        // Anything after EN is ignored; the header is still built after the loop.
                        break;
                    }
                    continue;
                }

                // Runs of spaces or tabs between columns yield no empty fields, so fields[0] is
                // always the first token.
                string[] fields = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                switch (block)
                {
                    case "ST":
                        // Whole trimmed lines are kept because each ST line is one header value,
                        // and text values may contain spaces.
                        headerLines.Add(line.Trim());
                        break;
                    case "BO":
                        // Lines with fewer than face, x, y and diameter are skipped, so ReadHole
                        // can index fields 0 to 3 without checks.
                        if (fields.Length >= 4)
                        {
                            data.Holes.Add(ReadHole(fields));
                        }
                        break;
                    case "SI":
                        if (fields.Length >= 4)
                        {
                            data.StampLists.Add(ReadStamp(fields));
                        }
                        break;
                    case "KO":
                    case "PU":
                        // The returned contour is passed back in on the next line, so consecutive
                        // points build one marking line.
                        contour = ReadMarkPoint(data, contour, fields);
                        break;
                }
            }

            // Without an ST block every text value is "", every number 0 and the shape DSTV_OTHER.
            ReadHeader(data.Header, headerLines);
            return data;
        }

        /// <summary>
        /// A block name stands at the start of its line: two capital letters.
        /// </summary>
        private static bool IsBlockName(string line)
        {
            // Only the end is trimmed, so a line with leading spaces is never a block name.
            string name = line.TrimEnd();
            return name.Length == 2 && char.IsUpper(name[0]) && char.IsUpper(name[1]);
        }

        private static void ReadHeader(DstvHeader header, List<string> lines)
        {
            // Each value is picked by its 0-based line position in the ST block.
            header.OrderNumber = Field(lines, 0);
            header.DrawingNumber = Field(lines, 1);
            header.PhaseNumber = Field(lines, 2);
            header.PieceNumber = Field(lines, 3);
            header.SteelQuality = Field(lines, 4);
            // The number is truncated toward zero by the cast, for example "2.00" gives 2.
            header.Quantity = (int)Number(Field(lines, 5));
            header.ProfileName = Field(lines, 6);
            header.Shape = ShapeOf(Field(lines, 7));
            header.Length = Number(Field(lines, 8));
            header.ProfileHeight = Number(Field(lines, 9));
            header.FlangeWidth = Number(Field(lines, 10));
            header.FlangeThickness = Number(Field(lines, 11));
            header.WebThickness = Number(Field(lines, 12));
            header.RootRadius = Number(Field(lines, 13));
            header.WeightPerMetre = Number(Field(lines, 14));
            // Line 15 is the painting surface per metre.
            header.WebStartMitre = Number(Field(lines, 16));
            header.WebEndMitre = Number(Field(lines, 17));
            header.FlangeStartMitre = Number(Field(lines, 18));
            header.FlangeEndMitre = Number(Field(lines, 19));
        }

        private static string Field(List<string> lines, int index)
        {
            // A missing line reads as "", which Number turns into 0.
            return index < lines.Count ? lines[index] : "";
        }

        public static Shape ShapeOf(string profileCode)
        {
            // Case-insensitive, so "ro" also gives DSTV_TUBE; codes not listed give DSTV_OTHER.
            switch (profileCode.ToUpperInvariant())
            {
                case "I": return Shape.DSTV_I;
                case "U": return Shape.DSTV_U;
                case "L": return Shape.DSTV_L;
                case "B": return Shape.DSTV_FLAT;
                case "M": return Shape.DSTV_RHS;
                case "RO": return Shape.DSTV_TUBE;
                case "C": return Shape.DSTV_UL;
                default: return Shape.DSTV_OTHER;
            }
        }

        public static Face FaceOf(string letter)
        {
            // Case-sensitive: only the lowercase letters match, and any other text, such as a
            // coordinate, gives Undefined.
            switch (letter)
            {
                case "v": return Face.Fv;
                case "o": return Face.Fo;
                case "u": return Face.FU;
                case "h": return Face.FI;
                default: return Face.Undefined;
            }
        }

        /// <summary>
        /// BO line: face, x, y, diameter, then depth and the type letter of a slotted hole (l).
        /// </summary>
        private static DstvHole ReadHole(string[] fields)
        {
            // Fields 0 to 3 sit at fixed positions, and the hole stays Round unless a slot flag is
            // found.
            var hole = new DstvHole
                        {
                            Face = FaceOf(fields[0]),
                            X = Number(fields[1]),
                            Y = Number(fields[2]),
                            Diameter = Number(fields[3]),
                            TypeOfHole = DstvHole.HoleType.Round
                        };
            // A field ending in "l" marks a slot. For "v 100 50 22 0 l 30 22 45" the flag is at i
            // = 5, so the length is 30 and the angle is 45. If several fields match, the last one
            // wins.
            for (int i = 3; i < fields.Length; i++)
            {
                if (fields[i].EndsWith("l"))
                {
                    hole.TypeOfHole = DstvHole.HoleType.Slotted;
                    // Then the slot's length, width and angle.
                    hole.SlotLength = i + 1 < fields.Length ? Number(fields[i + 1]) : 0;
                    // Skips the width at i + 2. A missing angle reads as 0, which puts the slot
                    // along X.
                    hole.SlotAngle = i + 3 < fields.Length ? Number(fields[i + 3]) : 0;
                }
            }
            return hole;
        }

        /// <summary>
        /// SI line: face, x, y, angle, letter height, text (the rest of the line).
        /// </summary>
        private static DstvStamp ReadStamp(string[] fields)
        {
            // With more than five fields the text starts at field 5; otherwise it is just the last
            // field. For "v 100 50 0 10 HELLO WORLD" the text is "HELLO WORLD".
            int textStart = fields.Length > 5 ? 5 : fields.Length - 1;
            return new DstvStamp
                    {
                        X = Number(fields[1]),
                        Text = string.Join(" ", fields, textStart, fields.Length - textStart)
                    };
        }

        /// <summary>
        /// KO/PU line: [face,] x, y, radius. A line without a face letter, or with the face of the
        /// line before, carries on the current marking line; another face starts a new one.
        /// </summary>
        private static DstvScribeContour ReadMarkPoint(DstvData data, DstvScribeContour contour, string[] fields)
        {
            // A line holding only whitespace leaves the current marking line unchanged.
            if (fields.Length == 0)
            {
                return contour;
            }
            int first = 0;
            Face face = FaceOf(fields[0]);
            if (face != Face.Undefined)
            {
                first = 1;
            }
            else if (contour != null)
            {
                // A line without a face letter takes the face of the open marking line, or stays
                // Undefined if none is open.
                face = contour.Face;
            }
            // x and y must follow the optional face letter; a shorter line is ignored.
            if (fields.Length < first + 2)
            {
                return contour;
            }
            // For the lines "v 0 0", "10 0" and "o 0 0", this gives two marking lines, the first
            // with two points.
            if (contour == null || contour.Face != face)
            {
                contour = new DstvScribeContour { Face = face };
                data.MarkContours.Add(contour);
            }
            var point = new DstvScribePoint(face, Number(fields[first]), Number(fields[first + 1]));
            // The radius is optional; if it is absent, Radius keeps its default of 0, a straight
            // segment.
            if (fields.Length > first + 2)
            {
                point.Radius = Number(fields[first + 2]);
            }
            contour.MarkPoint.Add(point);
            return contour;
        }

        /// <summary>
        /// A DSTV number, with any reference letter after it (100.00s) left off; empty is 0.
        /// </summary>
        public static double Number(string text)
        {
            // Trailing lowercase letters are dropped after trimming, so "100.00s" becomes
            // "100.00". Uppercase letters are kept.
            string digits = text.Trim().TrimEnd('a', 'b', 'c', 'd', 'e', 'f', 'g', 'h', 'i', 'j', 'k', 'l', 'm',
                                                 'n', 'o', 'p', 'q', 'r', 's', 't', 'u', 'v', 'w', 'x', 'y', 'z');
            // Empty text reads as 0, which is what missing header lines rely on.
            if (digits.Length == 0)
            {
                return 0;
            }
            // The invariant culture makes "." the decimal point on every machine. Any other
            // non-numeric text throws FormatException, which propagates out of Read.
            return double.Parse(digits, NumberStyles.Float, CultureInfo.InvariantCulture);
        }
    }
}
