namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The .NET CLR actually provides no notion of events on the COM side of the wall, 
    /// so we have to make our own connected points infrastructure. Fortunately, most of do, 
    /// not have to bother as the CLR will provide this support when we specify ClassInterfaceType.AutoDual.
    /// </summary>
    /// <remarks>
    /// This is the source interface through which COM clients sink
    /// the events raised by <see cref="Events"/>.
    /// </remarks>
    [Guid("35B26A04-CA3E-4481-B0AE-1BE9A7FF8753")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IwwRotorEvents
    {
        /// <summary>
        /// Event triggers off when the direction of the rotor
        /// is polled.
        /// </summary>
        void HeadingChanged(double Heading);
    }
}
