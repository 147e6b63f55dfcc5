/*
 * Holds the start and end mitre angles of a piece; ConvertFromDstvToFeniceSystem overwrites both
 * with the negated angles of another instance, so a DSTV start of 30 becomes -30.
 */
namespace FeniceWriter
{
    internal class Mitres
    {
        internal Mitres() { }

        internal Mitres(double startMitre, double endMitre)
        {
            this.Start = startMitre;
            this.End = endMitre;
        }

        internal double Start { get; set; }

        internal double End { get; set; }

        internal void ConvertFromDstvToFeniceSystem(Mitres dstvMitres)
        {
            this.Start = -dstvMitres.Start;
            this.End = -dstvMitres.End;
        }
    }
}
