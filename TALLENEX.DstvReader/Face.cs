namespace AC.DSTV
{
    /// <summary>
    /// The face of a piece a DSTV entry lies on. The four names of each face (DSTV, section part,
    /// channel letter and hollow-section names) stand for the same value.
    /// </summary>
    public enum Face
    {
        Undefined = 0,

        /// <summary>DSTV face v: front of the web.</summary>
        Fv = 1,
        Web = Fv,
        A = Fv,
        Ov = Fv,

        /// <summary>DSTV face o: top flange.</summary>
        Fo = 2,
        TopFlange = Fo,
        B = Fo,
        Bo = Fo,

        /// <summary>DSTV face u: bottom flange.</summary>
        FU = 3,
        BottomFlange = FU,
        D = FU,
        Bu = FU,

        /// <summary>DSTV face h: rear of the web.</summary>
        FI = 4,
        RearWeb = FI,
        C = FI,
        Un = FI
    }
}
