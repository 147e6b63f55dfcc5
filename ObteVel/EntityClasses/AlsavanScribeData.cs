/*
 * Holds one scribe path on a face and writes it as text lines. The first point becomes a [LEAD]
 * line carrying the tool code, diameter and depth, and each later point becomes a [CUT] line on
 * the same face.
 */
using System.Collections.Generic;
using System.IO;
using ObteVel.Enums;
using ObteVel.Interfaces;
using ObteVel.Tools;

namespace ObteVel.EntityClasses
{
    public class AlsavanScribeData : IOutput
    {
        public AlsavanFace Face { get; set; }
        public List<AlsavanScribePoints> ScribePoints { get; set; }

        public ScribingTool ScribingTool { get; set; }

        public AlsavanScribeData()
        {
            ScribePoints = new List<AlsavanScribePoints>();
            ScribingTool = new ScribingTool();
        }

        public void Write(StreamWriter streamOutput, int numberOfDecimalPlaces)
        {
            // One point makes no path, so a list of zero or one point writes nothing at all.
            if (ScribePoints.Count > 1)
            {
                // Coordinates are printed through DblToString using the caller's count of decimal
                // places.
                string xStr = AC.StruCam.Format.DblToString(ScribePoints[0].X, 0, ' ', numberOfDecimalPlaces);
                string yStr = AC.StruCam.Format.DblToString(ScribePoints[0].Y, 0, ' ', numberOfDecimalPlaces);

                var lineData = string.Format("[LEAD]   {0} D{1}  X{2} Y{3} DN{4}  EC-{5}", ScribingTool.ToolCode,
                                             Face.ToString(), xStr, yStr, ScribingTool.Diameter, ScribingTool.Depth);
                streamOutput.WriteLine(lineData);

                // The loop starts at 1 because point 0 was already written as the lead, so three
                // points give one [LEAD] and two [CUT] lines.
                for (int index = 1; index < ScribePoints.Count; index++)
                {
                    xStr = AC.StruCam.Format.DblToString(ScribePoints[index].X, 0, ' ', numberOfDecimalPlaces);
                    yStr = AC.StruCam.Format.DblToString(ScribePoints[index].Y, 0, ' ', numberOfDecimalPlaces);

                    var scribeLineData = string.Format("[CUT]   D{0} X{1} Y{2}", Face.ToString(), xStr, yStr);
                    streamOutput.WriteLine(scribeLineData);
                }
            }
        }
    }
}
