/*
 * Carries one spot's data (location, frequencies, mode, award status and spotter position) plus
 * references to the spot controls drawn for it, and exposes the record to COM. MyQueue keeps spots
 * in arrival order in a dictionary keyed by a rising counter. Enqueue stamps that key onto the
 * spot controls, and Dequeue takes the oldest remaining key, removes its controls from the main
 * form's picture box and disposes them. mainForm must be set before Dequeue is called.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace LANNONOR.LOGic.WorldMap
{
  [ClassInterface(ClassInterfaceType.AutoDual)]
  [Guid("47550CC7-0FB5-459E-B694-0FBEB86837A0")]
  public class spotRec
  {
    public double Lat;
    public double Lon;
    public double Freq;
    public double FreqTX;
    public string Band;
    public string ActualMode;
    public string AwardMode;
    public string Call;
    public DateTime time;
    public string Comment;
    public string Location;
    public string IOTA;
    public string RDA;
    public string POTA;
    public string Grid;
    public spot spotRef;
    // spotter locations
    public double SpotByLat;
    public double SpotByLon;
    public String SpotByCall;
    public String SpotByLocation;
    public spot spotByRef;
    public bool testSpot;
    public string GUID;
    public byte[] GUIDbyte;
    public int DaysAgo;    // integer value of the number of days ago spot was recorded

    // award-tracking attributes
    public string Award; 
    public string SubAward;
    public string AwardValue;
    public AwardStatus AwardMixedStatus;
    public AwardStatus AwardBandStatus;
    public AwardStatus AwardModeStatus;
    public AwardStatus AwardBandModeStatus;

    public spotRec Copy()
    {
      // MemberwiseClone is shallow: the copy shares spotRef and spotByRef, and it shares the
      // GUIDbyte array when GUID is empty. Otherwise GUIDbyte is decoded fresh from the Base64
      // GUID, which throws FormatException for text that is not Base64.
      spotRec newRec = (spotRec)this.MemberwiseClone();
      if (!string.IsNullOrEmpty(GUID))
      {
        newRec.GUIDbyte = Convert.FromBase64String(GUID);
      }
      return newRec;
    }
  }

  [ClassInterface(ClassInterfaceType.None)]
  public class MyQueue : Dictionary<int, spotRec>
  { 
    int queueKey = 0;
    int deQueueKey = 0;

    public spotRec Dequeue ()
    {
      while ((!ContainsKey(deQueueKey)) && deQueueKey <= queueKey) { deQueueKey++; };
      spotRec _r = this[deQueueKey];
      // remove the pushpin
      mainForm.toolTip1.SetToolTip(_r.spotRef, string.Empty);
      mainForm.picture1.Controls.Remove(_r.spotRef);
      _r.spotRef.Dispose();
      // remove the spotBy pushpin, if it exists.
      if (_r.spotByRef != null)
      {
        mainForm.toolTip1.SetToolTip(_r.spotByRef, string.Empty);
        mainForm.picture1.Controls.Remove(_r.spotByRef);
      _r.spotByRef.Dispose();
      }
      Remove(deQueueKey);
      deQueueKey++;
      return _r;
    }

    public void Enqueue( spotRec r)
    {
      // r.spotRef must be non-null. Both controls get the same key as the dictionary entry, so a
      // control can be traced back to its record.
      r.spotRef.Key = queueKey;
      if (r.spotByRef != null)
      {
        r.spotByRef.Key = queueKey;
      }
      Add(queueKey, r);
      queueKey ++;
    }

    public MainForm mainForm;
  }
}
