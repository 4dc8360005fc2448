namespace LANNONOR.LOGic.RotorIfc
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Simulated rotor that needs no hardware: each read moves the current heading 5 degrees toward
    /// the target, so polling shows a gradual turn.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [Guid("7F6C2DC0-5DD1-4A90-A30E-7ECA19B2F7A8")]
    [ComVisible(true)]
    public class Dummy_Test : RotorBase
    {
        private double current;        
        private double target;

        public Dummy_Test() 
        {
            this.IsReadable = true;
        }

        /// <summary>
        /// Turn to the bearing <paramref name="deg"/> passed in
        /// </summary>
        internal override void Aim(double deg)
        {
            // Kept in the rotor frame, as _Read's result is, which the base turns back with the
            // reverse and offset.
            this.target = deg;            
        }

        /// <summary>
        /// Stop rotation
        /// </summary>
        public override void Stop()
        {
            // Setting the target to the last read heading ends the simulated motion at the next
            // read.
            this.target = Last_Set_Dir;
        }

        protected override double? _Read()
        {
            // Exact equality is enough here because every step below is clamped onto the target.
            if (this.current == this.target)
                return this.target;

            if (this.current < this.target)
            {
                // Clamping stops the 5-degree step from overshooting and oscillating around the
                // target.
                this.current += 5;
                if (this.current > this.target)
                    this.current = this.target;
            }
            else
            {
                this.current -= 5;
                if (this.current < this.target)
                    this.current = this.target;
            }

            return this.current;
        }

    }
}
