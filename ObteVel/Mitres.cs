/*
 * Holds a start and an end mitre angle. ConvertFromDstvToAlsavanSystem copies a DSTV pair with
 * both signs flipped. A DSTV start of 30 becomes -30, which changes whether AlsavanPieceProperties
 * counts it as a front cut.
 */
namespace ObteVel
{
    class Mitres
    {
        #region Constructors

        public Mitres(double startMitre, double endMitre)
        {
            Start = startMitre;
            End = endMitre;
        }

        public Mitres()
        {
        }

        #endregion Constructors

        #region Properties

        public double Start { get; set; }

        public double End { get; set; }

        #endregion Properties
        internal void ConvertFromDstvToAlsavanSystem(Mitres dstvMitres)
        {
            Start = -dstvMitres.Start;
            End = -dstvMitres.End;
        }
    }
}
