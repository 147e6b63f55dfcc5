/*
 * Covers the whole path from DSTV text to a machine file. A piece's text is written to a temp file
 * and read by DstvFileReader. It is then mapped with the machine parameters from Default.par and
 * written by FeniceWriter, and the output lines are checked. The rules tests reuse the Piece and
 * DefaultMachine helpers.
 */
using System;
using System.IO;
using AC.DSTV;
using ObteVel;
using ObteVel.EntityClasses;
using TALLENEX.DstvReader;
using Xunit;

namespace Fenice.Tests
{
    public class FeniceJobTests
    {
        /// <summary>
        /// Default.par is looked up in the test run's base directory, so it has to sit next to the
        /// test assembly.
        /// </summary>
        internal static readonly string DefaultPar = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Default.par");

        /// <summary>
        /// Builds the ST header with order C100, drawing D12, phase 1, piece B1, steel S355J2,
        /// quantity 2 and profile SECTION. It then adds the given section code, length 4000, height
        /// and width, flange 10, web 6.5, root radius 18 and weight 42.3. The body goes before EN,
        /// so it must end in a newline.
        /// </summary>
        internal static string Piece(string code, string height, string width, string body)
        {
            return "ST\n  C100\n  D12\n  1\n  B1\n  S355J2\n  2\n  SECTION\n  " + code + "\n  4000.00\n  " + height +
                   "\n  " + width + "\n  10.00\n  6.50\n  18.00\n  42.30\n  1.14\n  0.00\n  0.00\n  0.00\n  0.00\n" + body + "EN\n";
        }

        /// <summary>
        /// Each call gives a freshly loaded parser, and the test fails at once if Default.par can't
        /// be loaded.
        /// </summary>
        internal static ParseXMLFile DefaultMachine()
        {
            var machine = new ParseXMLFile();
            Assert.True(machine.Load(DefaultPar));
            return machine;
        }

        // Reads the piece, maps it with the default machine and gives the machine file's lines.
        static string[] MachineFile(string piece)
        {
            string nc1 = Path.GetTempFileName();
            // A new GUID keeps the output name from clashing with other runs in the shared temp
            // folder.
            string fnc = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".fnc");
            File.WriteAllText(nc1, piece);
            try
            {
                DstvData dstv = DstvFileReader.Read(nc1);
                ParseXMLFile machine = DefaultMachine();
                var data = new AlsavanData();
                data.Pieces.Add(new MapDstvPieceToFenicePiece(dstv, "C100", "B1", machine).Map());
                // Output returns true once the file is written, and its lines are read back before
                // the finally block deletes it.
                Assert.True(new FeniceWriter.FeniceWriter(data, "C100", "B1", machine).Output(fnc));
                return File.ReadAllLines(fnc);
            }
            finally
            {
                // Both files are removed even when an assertion throws, so temp files don't pile
                // up.
                File.Delete(nc1);
                File.Delete(fnc);
            }
        }

        [Fact]
        public void DstvPieceBecomesMachineFile()
        {
            string[] lines = MachineFile(Piece("I", "190.00", "200.00",
                "BO\n  v   100.00s    50.00   22.00\n  o   200.00s    40.00   18.00\n  u   300.00s   160.00   14.00\n" +
                "SI\n  v   500.00o    95.00  0.00  10r B1\n" +
                "KO\n  o   1000.00   100.00   0.00\n  o   3000.00   100.00   0.00\n"));
            Assert.Equal("[PRF]  CP:I P:SECTION SA200.00 TA6.50 SB190.00 TB10.00 WL42.30", lines[1].TrimEnd());
            Assert.Contains("[HOL]   TS22   DD22.00 X100.00 Y50.00", lines);
            Assert.Contains("[HOL]   TS18   DB18.00 X200.00 Y40.00", lines);
            Assert.Contains("[HOL]   TS14   DA14.00 X300.00 Y160.00", lines);
            Assert.Contains("[MARK] X500  N:B1", lines);
            // The first point of the KO line becomes a LEAD with tool TS68 and the second becomes
            // a CUT.
            Assert.Contains("[LEAD]   TS68 DB  X1000.00 Y100.00 DN65  EC-1.5", lines);
            Assert.Contains("[CUT]   DB X3000.00 Y100.00", lines);

            // GetTempFileName creates a real file, so a path under it can't be written and Output
            // must return false instead of throwing.
            string notAFolder = Path.GetTempFileName();
            Assert.False(new FeniceWriter.FeniceWriter(new AlsavanData(), "C100", "B1", DefaultMachine()).Output(Path.Combine(notAFolder, "B1.fnc")));
            File.Delete(notAFolder);
        }

        [Fact]
        public void MarkingLineStartingOnTheEdgeLimitIsKeptWhole()
        {
            // The scribe area starts 5 from the piece's start, where this line begins.
            string[] lines = MachineFile(Piece("I", "190.00", "200.00", "KO\n  o   5.00   100.00   0.00\n  o   3000.00   100.00   0.00\n"));
            // The start at X 5.00 lies exactly on the limit, so it is neither moved nor dropped.
            Assert.Contains("[LEAD]   TS68 DB  X5.00 Y100.00 DN65  EC-1.5", lines);
            Assert.Contains("[CUT]   DB X3000.00 Y100.00", lines);
        }
    }
}
