using System.Runtime;
using System.Runtime.InteropServices;

namespace LANNONOR.AsyncSocketClient
{
	#region COM Events
	/// <summary>
	/// Passive interface for the AsyncSocketClient COM object to aid in spawning events through Visual Basic classes.
	/// </summary>
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
	[Guid("4195D7CE-6BFC-40FA-95E5-B83DB662F625")]
    public interface IwwCOMEvents
	{
		void DataReceived (string ReceivedString);
        /// <summary>
        /// Raised with a fresh copy of only the received bytes, except when Echo raises it.
        /// </summary>
        void DataReceivedBinary(byte[] ReceivedData);
        /// <summary>
        /// The same event marks both connect and disconnect, and also a failed connect, so a
        /// handler must read Connected to tell them apart.
        /// </summary>
        void OnConnectOrDisconnect();
        void OnErrorDisconnect();
        void OnPowerModeResume();

        void OnSendError(string ErrorMessage);
	}
	#endregion
}
