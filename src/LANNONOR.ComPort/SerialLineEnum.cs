/*
 * Gives integer codes for serial control lines, readable only through an instance.
 */
namespace LANNONOR.ComPort
{
    public class SerialLineEnum
    {
        public int NONE = 0;
        public int DTR = 1;
        public int RTS = 2;
    }
}
