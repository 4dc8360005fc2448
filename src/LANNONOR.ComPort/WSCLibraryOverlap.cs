using System.Runtime.InteropServices;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// The WSC library with its port marked for overlapped I/O; Pool creates it when
    /// UseOverlappedIO is true. Reading, writing and the receive events are those of
    /// WSCLibraryNoOverlap.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComSourceInterfaces(typeof(IwwCOMEvents))]
    [Guid("5C7E2A90-3D41-4F6B-8E2C-9A1B7D6F0E53")]
    public class WSCLibraryOverlap : WSCLibraryNoOverlap
    {
        public WSCLibraryOverlap()
        {
            _port.OverlappedIO = true;
        }
    }
}
