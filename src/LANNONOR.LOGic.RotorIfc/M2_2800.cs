namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.IO.Ports;
    using System.Runtime.InteropServices;
    using System.Threading;


    /// <summary>
    /// An M2 has two commands, and replies to commands.
    /// Direction commands are of the form:
    /// A aaaa &lt;cr&gt; -- where aaaa is in the range 0 - 360. 
    ///                For instance, A 0180 &lt;cr&gt; would cause
    ///                the rotator to go to 180 degrees, providing
    ///                that the range of the rotator was square with North
    ///                and had not been altered.
    ///                The command will immediately reply with this string:
    ///                "A=&lt;actual_direction&gt; &lt;angle_to_rotate_in_degrees&gt;&lt;linefeed&gt;" 
    /// S &lt;cr&gt;        -- The M2 Rotor dead stops on receipt of this command. The reply
    ///                "A=&lt;actual_direction&gt; 0&lt;linefeed&gt;" is sent fairly promptly on
    ///                receiving this message.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("52071F61-ECB0-4233-A9B4-5E0D869E48EE")]
    [ComVisible(true)]
    public class M2_2800 : RotorBase
    {
        /// <summary>
        /// Readable because the rotator reports its heading in replies to every command.
        /// </summary>
        public M2_2800()
            : base()
        {
            this.IsReadable = true;
        }

        ~M2_2800()
        {
            if (pooledPort != null && pooledPort.Library != null)
                pooledPort.Library.DataReceived -= Library_DataReceived;
        }

        /// <summary>
        /// Aim to a heading in degrees, 000 - 359
        /// </summary>
        /// <param name="deg">The direction in degrees to turn to, 
        /// in the range 0-359, compass increasing in a clockwise direction. 
        /// North is zero degrees.
        /// </param>
        internal override void Aim(double deg)
        {
            // The number is not zero-padded, so 5 degrees is sent as "A5".
            pooledPort.Library.Write(string.Format(@"A{0}", 
                (int) Math.Round(deg, 0)));
            // The carriage return is sent separately, after a pause of 167 ms.
            Thread.Sleep(167);

            pooledPort.Library.WriteByte(13);
            
            return;
        }

        /// <summary>
        /// Stop rotation immediately and dead-stop
        /// </summary>
        public override void Stop()
        {
            // 'S' followed by CR gives the dead-stop command.
            pooledPort.Library.WriteBinary(new byte[] { 0x53, 13 });
        }

        /// <summary>
        /// Raise a data event for each linefeed-terminated reply from the rotator
        /// </summary>
        protected override void OnSetup()
        {
            // Replies end in a linefeed, so each complete reply raises one DataReceived call.
            pooledPort.Library.DataReceivedEventPacketTerminator = "\n";
            pooledPort.Library.DataReceived += 
                new LANNONOR.ComPort.Library.delDataReceived(Library_DataReceived);
            
            // The handler goes first: the receive loop RThreshold starts ends at once without one.
            pooledPort.Library.RThreshold = 1;

            return;
        }

        /// <summary>
        /// Update last set direction from
        /// responses from the rotator
        /// </summary>
        /// <param name="Data"></param>
        public void Library_DataReceived(string Data)
        {
            // Expects "A=<heading> <angle>"; the heading is the text before the first space.
            if (Data.Length >= 4 && Data.Substring(0, 2) == "A=")
            {
                string dir =
                    Data.Substring(2).TrimStart();
                // A heading that is not a number is skipped: thrown here, it would end the program
                // from the receive loop's thread.
                if (dir.IndexOf(' ') > 0 &&
                    double.TryParse(dir.Substring(0, dir.IndexOf(' ')), out double heading))
                {
                    Last_Set_Dir = heading;
                }
            }

            return;
        }

        /// <summary>
        /// Get last direction according to rotator reported to PC
        /// </summary>
        /// <returns>Last reported heading</returns>
        protected override double? _Read()
        {
            // Returns the heading taken from the last reply. If nothing has been received since
            // the last aim, this is the target heading set in Aim_Short or Aim_Long.
            return Last_Set_Dir;
        }
    }
}
