/*
 * Writes an AlsavanData object to a text file in a fixed order. The profile and material of the
 * first piece come first, then each piece under a [[PCS]] marker, then the bar header and its
 * pieces under [PCS]. Output creates the folder, opens the file and calls the private steps in
 * that order. Every element writes itself, given the stream and the decimal-place count from the
 * options, and the option flags decide whether popmarks, scribe data and macros are written.
 */
using System;
using System.IO;

using ObteVel.EntityClasses;
using ObteVel.Interfaces;

namespace FeniceWriter
{
    /// <summary>
    /// Used to export a Fenice Data object to a Fenice File.
    /// </summary>
    public class FeniceWriter
    {
        public string Mark { get; set; }

        public string Contract { get; set; }

        /// <summary>
        /// Gives the decimal-place count passed to every Write call and the flags that filter
        /// holes, scribe data and macros.
        /// </summary>
        private readonly IAlsavanParameters outputOptions;

        private readonly AlsavanData data;

        public FeniceWriter(AlsavanData data, string contract, string mark, IAlsavanParameters outputParameters)
        {
            Contract = contract;
            Mark = mark;
            this.outputOptions = outputParameters;
            this.data = data;
        }

        /// <summary>
        /// Nothing is written past the file creation when there are no pieces, so an empty file
        /// results. Any exception is caught and reported to the console, never rethrown; the result
        /// is false then, and when no folder can be found for the file.
        /// </summary>
        public bool Output(string outputFileName)
        {
            try
            {
                // GetDirectoryName returns null for a root path and an empty string for a bare
                // file name, so SetUpOutputDirectory fails on the first and uses the working
                // directory for the second.
                string strDirectoryPath = Path.GetDirectoryName(outputFileName);

                if (!SetUpOutputDirectory(strDirectoryPath))
                {
                    return false;
                }

                // StreamWriter creates or overwrites the file, and the using block closes it even
                // when a write throws, before the catch reports the error.
                using (StreamWriter streamOutputFile = new StreamWriter(outputFileName))
                {
                    // The profile block reads Pieces[0], so this check also guards that index.
                    if (data.Pieces.Count > 0)
                    {
                        ProcessProfile(streamOutputFile);
                        ProcessPieces(streamOutputFile);
                        // Bar data comes after all pieces and only when the bar holds at least one
                        // piece.
                        if (data.Bar.Pieces.Count > 0)
                        {
                            ProcessBar(streamOutputFile);
                        }
                    }
                }
            }

            catch (Exception e)
            {
                Console.WriteLine(Properties.Resources.ErrorOutputtingFile, e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Make sure the folder exists where we want to save the result fnc file.
        /// </summary>
        private static bool SetUpOutputDirectory(string strDirectoryPath)
        {
            if (strDirectoryPath == null)
            {
                return false;
            }

            // An empty path means the working directory, so nothing is created; CreateDirectory
            // also builds any missing parent folders.
            if (strDirectoryPath.Length > 0 && !Directory.Exists(strDirectoryPath))
            {
                Directory.CreateDirectory(strDirectoryPath);
            }

            return true;
        }

        private void ProcessProfile(StreamWriter streamOutputFile)
        {
            // Profile and material come from the first piece only and are written once for the
            // whole file.
            AlsavanPiece piece = data.Pieces[0];

            piece.Profile.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);

            piece.Material.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
        }

        private void ProcessBar(StreamWriter streamOutputFile)
        {
            data.Bar.BarHeader.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);

            // This single [PCS] marker separates the bar header from the bar's piece records and
            // differs from the [[PCS]] that opens each piece.
            streamOutputFile.WriteLine("[PCS]");

            foreach (var pieceBarData in data.Bar.Pieces)
            {
                pieceBarData.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
            }
        }

        private void ProcessPieces(StreamWriter streamOutputFile)
        {
            foreach (AlsavanPiece piece in data.Pieces)
            {
                OutputPiece(piece, streamOutputFile);
            }
        }

        private void OutputPiece(AlsavanPiece piece, StreamWriter streamOutputFile)
        {
            // Each piece block keeps this order: marker, header, holes, mark, then the optional
            // scribe data and macros.
            streamOutputFile.WriteLine("[[PCS]]");

            piece.Header.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);

            OutputHoleData(streamOutputFile, piece);
            OutputMarkData(streamOutputFile, piece);
            if (this.outputOptions.OutputScribeData)
            {
                OutputScribeData(streamOutputFile, piece);
            }       
            if (this.outputOptions.OutputMacros)
            {
                OutputMacros(streamOutputFile, piece);
            }
        }

        private void OutputHoleData(StreamWriter streamOutputFile, AlsavanPiece piece)
        {
            foreach (FeniceHole hole in piece.HoleList)
            {
                // Popmarks are written only when OutputPopMarks is set, and all other holes are
                // always written.
                if (hole.IsAPopmark())
                {
                    if (this.outputOptions.OutputPopMarks)
                    {
                        hole.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
                    }
                }
                else
                {
                    hole.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
                }
            }
        }

        private void OutputMacros(StreamWriter streamOutputFile, AlsavanPiece piece)
        {
            foreach (AlsavanMacro macro in piece.Macros)
            {
                macro.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
            }
        }

        private void OutputMarkData(StreamWriter streamOutputFile, AlsavanPiece piece)
        {
            // The mark is written for every piece without any flag, unlike scribe data and macros.
            piece.Mark.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
        }

        private void OutputScribeData(StreamWriter streamOutputFile, AlsavanPiece piece)
        {
            foreach (AlsavanScribeData scribeData in piece.ScribeData)
            {
                scribeData.Write(streamOutputFile, outputOptions.NumberOfDecimalPlaces);
            }

        }
    }
}
