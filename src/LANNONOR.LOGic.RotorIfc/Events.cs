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
    /// This class exposes a dual class interface and the source interface <see cref="IwwRotorEvents"/>.
    /// </remarks>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("448BDC62-CD7A-464F-B220-15BF99600DFA")]
    [ComSourceInterfaces(typeof(IwwRotorEvents))]
    [ComVisible(true)]
    public class Events
    {
        /// <summary>
        /// Handler for a change of heading
        /// </summary>
        public delegate void delHeadingChanged(double Heading);
        /// <summary>
        /// Raised when a new heading is sent
        /// </summary>
        public event delHeadingChanged HeadingChanged;

        #region public entry points to initiate the event

        /// <summary>
        /// This is a public method that initiates the event.
        /// </summary>
        public void SendHeading(double dir)
        {
            // we don't necessarily want to respond to no clients.
            if (HeadingChanged != null)
                HeadingChanged(dir);
        }
        #endregion
    }
}
