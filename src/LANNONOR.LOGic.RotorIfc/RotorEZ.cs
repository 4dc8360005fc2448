namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Runtime.InteropServices;

    /// <summary>
    /// An EZ rotor has two commands, and does not reply to commands.
    /// </summary>    
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("015359A3-F330-4BD2-A57F-0B3A0B90FA30")]
    [ComVisible(true)]
    public class RotorEZ : RotorBase
    {
        /// <summary>
        /// An EZ rotor steers to direction specified in its syntax not very logically.
        /// </summary>
        internal override void Aim(double deg)
        {
            // Both commands go in one write, with no pause between them and no reply read back.
            this.pooledPort.Library.Write(string.Format("AP1{0:D3};AM1;", 
                (int) Math.Round(deg, 0)));
        }


        /// <summary>
        /// Stop rotation immediately
        /// </summary>
        public override void Stop()
        {
            this.pooledPort.Library.Write(";");
        }
    }
}
