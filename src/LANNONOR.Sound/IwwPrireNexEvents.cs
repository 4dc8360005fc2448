/*
 * Declares six parameterless callbacks, exposed to COM as an IDispatch-only interface so callers
 * bind to them late.
 */
using System.Runtime.InteropServices;

namespace LANNONOR.Sound
{
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IwwPrireNexEvents
    {
        void OnAdd();
        void OnQueueStart();
        void OnQueueDone();
        void OnFileStart();
        void OnStartPlaying();
        void OnStopPlaying();
    }
}
