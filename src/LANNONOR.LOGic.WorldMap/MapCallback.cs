/*
 * Relays map actions to listeners: each lowercase method raises the matching event. Because the
 * class names IwwMapCallback as its COM source interface, COM clients that sink that interface
 * receive the same events by name. Calling a method when nothing has subscribed does nothing.
 */
using System.Runtime.InteropServices;

namespace LANNONOR.LOGic.WorldMap
{
  /// <summary>
  /// AutoDual exposes the public methods to both early-bound and late-bound COM callers, and the
  /// Guid fixes the COM class identity.
  /// </summary>
  [ClassInterface(ClassInterfaceType.AutoDual)]
  [ComSourceInterfaces(typeof(IwwMapCallback))]
  [Guid("EF2B92DD-E6F6-403E-97F5-F97461C76A21")]
  public class MapCallback
  {
    // dialogs or forms have to subscribe to these events in order to provide data to any apps 
    //    that might be using the map object over COM.  

    public event delSetRig SetRig;
    public event delSetRotor SetRotor;
    /// <summary>
    /// Long-path rotor requests reuse the delSetRotor delegate type, so they carry a single double
    /// direction just like SetRotor.
    /// </summary>
    public event delSetRotor SetRotorLong;
    public event delStopRotor StopRotor;
    public event delGoToSpot GoToSpot;
    public event delLogSpot LogSpot;
    public event delShowInfo ShowInfo;


    public void setRig(double Freq, double FreqTX, string Mode)
    {
      // The null check is needed because invoking an event that has no handlers throws
      // NullReferenceException; every raiser below uses the same guard.
      if (SetRig != null) SetRig(Freq, FreqTX, Mode);
    }

    public void setRotor(double Dir)
    {
      if (SetRotor != null) SetRotor(Dir);
    }
    
    public void setRotorLong(double Dir)
    {
      if (SetRotorLong != null) SetRotorLong(Dir);
    }
        
    public void stopRotor()
    {
      if (StopRotor != null) StopRotor();
    }

    public void goToSpot (byte[] spotGUID)
    {
      if (GoToSpot != null) GoToSpot(spotGUID);
    }

    public void logSpot(string Call, string Mode, double Freq, double Freq_tx, string IOTA, string Grid, string RDA, string POTA)
    {
      if (LogSpot != null) LogSpot(Call,  Mode,  Freq,  Freq_tx,  IOTA,  Grid, RDA, POTA);
    }

    public void showInfo(string call, byte[] spotGUID)
    {
      if (ShowInfo != null) ShowInfo(call, spotGUID);
    }

    /// <summary>
    /// These signatures mirror IwwMapCallback's methods, and each event name must match the
    /// interface's method name for COM connection points to route it.
    /// </summary>
    public delegate void delSetRig(double Freq, double FreqTX, string Mode);

    public delegate void delSetRotor(double Dir);
    public delegate void delSetRotorLong(double Dir);
    public delegate void delStopRotor();
    public delegate void delGoToSpot(byte[] spotGUID);
    public delegate void delLogSpot(string Call, string Mode, double Freq, double Freq_tx, string IOTA, string Grid, string RDA, string POTA);
    public delegate void delClosing();
    public delegate void delShowInfo(string call, byte[] spotGUID);
  }
}
