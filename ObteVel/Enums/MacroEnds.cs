namespace ObteVel.Enums
{
    /// <summary>
    /// Piece end letters in a macro name, matching the codes used by AlsavanMacro.PieceEnd.
    /// </summary>
    public enum MacroEnds
    {
        NotSet,
        I,
        F,
        M
    }
}
