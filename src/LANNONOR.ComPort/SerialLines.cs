namespace LANNONOR.ComPort
{
    /// <summary>
    /// The control line a user keys.
    /// </summary>
    public enum SerialLines
    {
        none = 0,
        DTR = 1,
        RTS = 2
    }
}
