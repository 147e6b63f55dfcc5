namespace AC.DSTV.DstvUtility
{
    /// <summary>
    /// Section type of a piece, from the DSTV profile code. The names of one section type
    /// (DSTV, section and shape names) stand for the same value.
    /// </summary>
    public enum Shape
    {
        /// <summary>Code SO or any other code.</summary>
        DSTV_OTHER = 0,

        /// <summary>Code I.</summary>
        DSTV_I,
        UB = DSTV_I,

        /// <summary>Code U.</summary>
        DSTV_U,
        PFC = DSTV_U,
        Channel = DSTV_U,

        /// <summary>Code L.</summary>
        DSTV_L,
        RSA = DSTV_L,
        SAngle = DSTV_L,

        /// <summary>Code B.</summary>
        DSTV_FLAT,
        PL = DSTV_FLAT,
        Plate = DSTV_FLAT,

        /// <summary>Code M.</summary>
        DSTV_RHS,
        RHS = DSTV_RHS,

        DSTV_SHS,

        /// <summary>Code RO.</summary>
        DSTV_TUBE,

        /// <summary>Code C.</summary>
        DSTV_UL,

        DSTV_FASL,

        Beam,
        IBeam,
        FlatBar,
        Sigma,
        PolyLine,
        UserDefinedProfile
    }
}
