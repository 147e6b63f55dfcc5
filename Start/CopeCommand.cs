/*
 * Runs the cope test command in one of three ways: it lists the cope catalogue, cuts one pattern
 * on one side of a fixed beam with NAME=VALUE overrides, or restores the copes from a file's
 * comment block. Cut and Read both build the beam through Beam and add copes through Cope.AddCope
 * or AddCopes. Each cope's variables, face outlines and pattern check are then printed by Print.
 * Cut also prints the comment block written for the beam, which is the text Read parses back.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using TALLENEX.Applications.Cam;
using TALLENEX.Shared.StruCad;

namespace Start
{
    /// <summary>
    /// cope list | cope PATTERNID SIDE [NAME=VALUE...] | cope read FILE: the cope catalogue, a cope cut on
    /// a beam with its variables set, and the copes a comment block restores.
    /// </summary>
    static class CopeCommand
    {
        const string Usage = "usage: Start.exe cope list | cope PATTERNID SIDE [NAME=VALUE...] | cope read FILE";
        // The beam the copes are cut on: 300 deep, 150 wide, flange 10, web 8, 3000 long, of the pattern's first shape.
        const double BeamLength = 3000;

        public static int Run(string[] args)
        {
            try
            {
                // The order of these checks matters. Exactly "list" and exactly "read FILE" are
                // caught before the general case, so "read X" is read as a file and not cut as
                // pattern "read".
                if (args.Length == 1 && args[0] == "list")
                    return List();
                if (args.Length == 2 && args[0] == "read")
                    return Read(args[1]);
                if (args.Length >= 2)
                    return Cut(args);
                return Fail(Usage);
            }
            catch (Exception e) when (e is ArgumentException || e is FormatException || e is IOException || e is UnauthorizedAccessException)
            {
                // Only argument, format and I/O exceptions are turned into a message here, such as
                // AddCope rejecting a side or shape. Any other exception propagates out of Run.
                return Fail("cope: " + e.Message);
            }
        }

        static int Fail(string message)
        {
            Console.Error.WriteLine(message);
            // Every failure in this command, whether usage or bad input, exits with 2.
            return 2;
        }

        static int List()
        {
            foreach (CopePattern pattern in CopeLibrary.Instance.Patterns)
                Console.WriteLine("{0,-48} {1,-36} profiles: {2,-26} sides: {3}", pattern.ID, pattern.Name,
                    string.Join(",", pattern.Profiles), string.Join(",", pattern.Sides));
            return 0;
        }

        static int Cut(string[] args)
        {
            if (!CopeLibrary.IsValidCopePatternID(args[0]))
                return Fail("cope: unknown pattern " + args[0]);
            CopeSide side;
            // Side names match case-insensitively, so "left" and "LEFT" both parse. Unknown parses
            // as a valid enum value, so it has to be rejected explicitly.
            if (!Enum.TryParse(args[1], true, out side) || side == CopeSide.Unknown)
                return Fail("cope: unknown side " + args[1] + " (Left, Right, Top, Bot)");
            CopePattern pattern = CopeLibrary.Instance.GetPattern(args[0]);
            // The beam takes the pattern's first profile as its shape, which satisfies AddCope's
            // check that the pattern lists the piece's shape.
            Cope cope = Beam(pattern);
            // AddCope has already applied the pattern defaults, so the NAME=VALUE arguments below
            // only override them.
            CopeParameters copeParameters = cope.AddCope(pattern, side);
            for (int i = 2; i < args.Length; i++)
            {
                // A single '=' is required, so "a=b=c" splits into three parts and is rejected.
                // Values parse in invariant culture, so "12.5" always uses a dot and exponents are
                // allowed.
                string[] pair = args[i].Split('=');
                double value;
                CopeVariable variable;
                if (pair.Length != 2 || !double.TryParse(pair[1], NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                    return Fail("cope: not NAME=VALUE: " + args[i]);
                if (!copeParameters.Variables.TryGetValue(pair[0], out variable))
                    return Fail("cope: pattern " + pattern.ID + " has no variable " + pair[0] + " (" + string.Join(", ", copeParameters.Variables.Keys) + ")");
                // Setting Value writes every edge component bound to the variable and mirrors the
                // change onto cut-through opposite faces.
                variable.Value = value;
            }
            Print(copeParameters);
            Console.WriteLine("comment block:");
            foreach (string line in new CopeCommentBlock(cope).CommentLineStrings)
                Console.WriteLine(line);
            return 0;
        }

        static int Read(string path)
        {
            var block = new CopeCommentBlock(File.ReadAllLines(path).ToList());
            // A block that is valid but holds no cope lines is also refused. The message gives the
            // 1-based number of the first invalid line, or says none were found.
            if (!block.Valid || block.ParsedCommentLines.Count == 0)
            {
                int bad = block.ParsedCommentLines.FindIndex(l => !l.Valid);
                return Fail(bad < 0 ? "cope: no cope lines between BRIVORIX_BEGIN_CUTS and BRIVORIX_END_CUTS in " + path
                    : "cope: cope line " + (bad + 1) + " of " + path + " is not valid");
            }
            // The beam's shape comes from the first line's pattern only. A later line whose
            // pattern does not list that shape makes AddCope throw, and Run reports it.
            Cope cope = Beam(CopeLibrary.Instance.GetPattern(block.ParsedCommentLines[0].CopePatternID));
            foreach (CopeParameters copeParameters in cope.AddCopes(block))
                Print(copeParameters);
            return 0;
        }

        static Cope Beam(CopePattern pattern)
        {
            // The section is fixed for every run: 300 deep, 150 wide, flange 10, web 8.
            var section = new Section { Depth = 300, Width = 150, FlangeThickness = 10, WebThickness = 8 };
            return new Cope(new PieceView(new Piece(section), pattern.Profiles[0]), BeamLength);
        }

        static void Print(CopeParameters copeParameters)
        {
            CopePattern pattern = copeParameters.Pattern;
            Console.WriteLine("{0} ({1}) on side {2} (macro side code {3}) of a {4} 300x150, length {5}", pattern.ID, pattern.Name,
                copeParameters.CopeSide, FeniceUtil.GetMacroSideCode(copeParameters.CopeSide), copeParameters.Cope.Piece.ShapeType, BeamLength);
            Console.WriteLine("variables: " + string.Join(" ", copeParameters.Variables.Values.Select(v =>
                v.Name + "=" + v.Value.ToString("0.###", CultureInfo.InvariantCulture))));
            foreach (FaceType face in Cope.AllFaces)
            {
                var edges = copeParameters.Cope.EdgesForFace(face, copeParameters.CopeSide);
                // A null outline means no cope on this side cuts the face, so the face is left out
                // of the printout.
                if (edges == null)
                    continue;
                Console.WriteLine("  {0}:", face);
                for (int i = 0; i < edges.Count; i++)
                    Console.WriteLine("    {0,2} {1}", i, edges[i]);
            }
            Console.WriteLine("pattern checks: " + (pattern.Matches(copeParameters) ? "pass" : "fail"));
        }
    }
}
