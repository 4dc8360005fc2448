namespace LANNONOR.ComPort
{
    /// <summary>
    /// The control line a user keys. The callers spell "none" three ways; all are the one value.
    /// </summary>
    public enum SerialLines
    {
        none = 0,
        DTR = 1,
        RTS = 2
    }
}
