/*
 * Declares, as a late-bound IDispatch COM interface, the events that MapCallback raises to COM
 * clients: rig tuning, rotor turning and stopping, going to or logging a spot, and showing a
 * station's info.
 */
using System;
using System.Runtime.InteropServices;

namespace LANNONOR.LOGic.WorldMap
{
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  public interface IwwMapCallback
  {
    void SetRig(double Freq, double FreqTX,  string Mode);
    void SetRotor(double Direction);
    void SetRotorLong(double Direction);
    void StopRotor();
    void GoToSpot(Byte[] spotGUID);
    void LogSpot(string Call, string Mode, double Freq, double Freq_tx, string IOTA, string Grid, string RDA, string POTA);
    void ShowInfo(string call, byte[] spotGUID);

  }
}
