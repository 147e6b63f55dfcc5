using System;
using System.IO;
using AC.DSTV;
using ObteVel;
using ObteVel.EntityClasses;
using TALLENEX.DstvReader;

namespace Start
{
    /// <summary>
    /// fenice PIECE.nc1 MACHINE.par OUT.fnc [CONTRACT] [MARK]: reads the DSTV piece, loads the machine
    /// parameters, maps the piece and writes the machine file. CONTRACT and MARK default to the
    /// piece's order and piece numbers.
    /// </summary>
    public static class FeniceCommand
    {
        public static int Run(string[] args)
        {
            if (args.Length < 3)
            {
                Console.Error.WriteLine("usage: Start.exe fenice PIECE.nc1 MACHINE.par OUT.fnc [CONTRACT] [MARK]");
                return 2;
            }

            DstvData piece;
            try
            {
                piece = DstvFileReader.Read(args[0]);
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is FormatException)
            {
                Console.Error.WriteLine("fenice: cannot read {0}: {1}", args[0], e.Message);
                return 1;
            }

            // Load prints its own one-line message when it fails.
            var machine = new ParseXMLFile();
            if (!machine.Load(args[1]))
            {
                return 1;
            }

            string contract = args.Length > 3 ? args[3] : piece.Header.OrderNumber;
            string mark = args.Length > 4 ? args[4] : piece.Header.PieceNumber;
            var data = new AlsavanData();
            data.Pieces.Add(new MapDstvPieceToFenicePiece(piece, contract, mark, machine).Map());
            // Output prints its own message when a write fails.
            return new FeniceWriter.FeniceWriter(data, contract, mark, machine).Output(args[2]) ? 0 : 1;
        }
    }
}
