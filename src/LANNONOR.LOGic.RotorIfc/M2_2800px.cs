namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Runtime.InteropServices;
    using System.Threading;

    /// <summary>
    /// Same protocol as the M2 2800, but stopping is done in two stages.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("7B09EC2F-5910-4368-A3A0-02C2A89AD0C7")]
    [ComVisible(true)]
    public class M2_2800px : M2_2800
    {
        /// <summary>
        /// A control character A &lt;cr&gt; causes the rotator to immediately
        /// start decelerating to a stop. Once that is done a rotation
        /// stop character &lt;cr&gt; dead-stops the unit.
        /// </summary>
        public override void Stop()
        {
            // 'A' followed by CR starts the deceleration, and 167 ms later 'S' followed by CR
            // dead-stops the rotor.
            pooledPort.Library.WriteBinary(new byte[] { 0x41, 13 });
            Thread.Sleep(167);
            pooledPort.Library.WriteBinary(new byte[] { 0x53, 13 });
        }
    }
}
