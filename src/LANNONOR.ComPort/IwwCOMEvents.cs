using System.Runtime.InteropServices;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// COM source interface of Library and the WSC libraries: their receive events.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("3B0D3C52-6E0A-4B8F-9B61-2F2C5E1D7A41")]
    public interface IwwCOMEvents
    {
        void DataReceived(string Data);
        void DataReceivedBinary(byte[] data);
    }
}
