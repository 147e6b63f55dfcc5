/*
 * Holds one hole for output and writes it as a [HOL] line with tool, face letter, diameter and
 * X/Y. A diameter within 0.001 of zero is treated as a popmark and written with a fixed tool code
 * and diameter 0. Any other hole is written only when a tool code is set.
 */
using System;
using System.IO;
using AC.StruCam;
using ObteVel.Enums;
using ObteVel.Interfaces;

namespace ObteVel.EntityClasses
{
    public class FeniceHole : IOutput
    {
        private const double TOLD3 = .001; 
        public string Tool { get; set; }
        public AlsavanFace Face { get; set; }
        public double Diameter { get; set; }
        public double X { get; set; }
        public double Y { get; set; }

        public void Write(StreamWriter streamOutputFile, int numberOfDecimalPlaces)
        {
            string xCoord = Format.DblToString(X, 0, ' ', numberOfDecimalPlaces);
            string yCoord = Format.DblToString(Y, 0, ' ', numberOfDecimalPlaces);
            string diameter = Format.DblToString(Diameter, 0, ' ', numberOfDecimalPlaces);

            // Popmarks ignore Tool, so they are written even when no tool code was assigned.
            if (IsAPopmark())
            {
                string macroleadinString = String.Format("[HOL]   {0}   D{1}{2} X{3} Y{4}", "TS37", Face.ToString(), 0, xCoord, yCoord);
                streamOutputFile.WriteLine(macroleadinString);
            }
            else
            {
                // A non-popmark hole with a null or empty tool code writes nothing at all.
                if (!String.IsNullOrEmpty(Tool))
                {
                    string macroleadinString = String.Format("[HOL]   {0}   D{1}{2} X{3} Y{4}", Tool, Face.ToString(), diameter,
                                                         xCoord, yCoord);

                    streamOutputFile.WriteLine(macroleadinString);
                }
            }
        }

        public bool IsAPopmark()
        {
            return Math.Abs(Diameter) < TOLD3;
        }
    }
}
