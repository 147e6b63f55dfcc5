namespace FeniceWriter
{
    /// <summary>
    /// Fenice has a fixed mitre holder top and bottom
    /// and you can place a steel MQC either top, bottom or in the centre. If you require
    /// to work with web outwards, you need to rotate the MQC. 
    /// This is set in the Fenice Software
    /// </summary>
    internal enum StationaryViceLocation
    {
        Top,
        Bottom
    }
}
