using System;
using System.Collections.Generic;
using System.Windows.Forms;
using LANNONOR.LOGic.WorldMap;

namespace LANNONOR.LOGic.BandMap
{
  /// <summary>
  /// The spots of one band in frequency order, with a row for the rig. A spot replaces an earlier
  /// one with the same Key, and is dropped when older than the spot retention time. A click on a
  /// spot asks the host, through Callback, to tune the rig to it.
  /// </summary>
  public partial class BandMap : UserControl
  {
    public MapCallback Callback = new MapCallback();
    public Config MyConfig = new Config();
    public SortableSpots spots = new SortableSpots();
    public Spot rigRecord;
    public Tuner Tuner;
    private bool suspended;
    private List<Spot> held = new List<Spot>();

    public BandMap()
    {
      InitializeComponent();
      rigRecord = new Spot(new spotRec { Call = "", Band = "", ActualMode = "", AwardBandModeStatus = AwardStatus.NotApplicable });
      // spotID 0 keeps its Age at 0, in a band map made later in the process too.
      rigRecord.spotID = 0;
      Tuner = new Tuner(MyConfig);
      spots.Add(rigRecord);
      dgv.DataSource = spots;
      colAge.MaxValue = MyConfig.SpotRetentionSeconds;
    }

    public void addSpot(Spot s)
    {
      if (suspended)
      {
        held.Add(s);
        return;
      }
      spotKey key = s.Key;
      for (int i = spots.Count - 1; i >= 0; i--)
        if (spots[i] != rigRecord && spots[i].Key.Equals(key))
          spots.RemoveAt(i);
      spots.Insert(spots.FindFreq(s.Freq), s);
      removeOldSpots();
    }

    /// <summary>
    /// Holds the spots that come until resume, and stops the ageing.
    /// </summary>
    public void suspend()
    {
      suspended = true;
      ageTimer.Stop();
    }

    public void resume()
    {
      suspended = false;
      foreach (Spot s in held)
        addSpot(s);
      held.Clear();
      removeOldSpots();
      ageTimer.Start();
    }

    /// <summary>
    /// Moves the rig's row to frequency F (MHz) and shows it in the middle of the grid.
    /// </summary>
    public void tune(double F)
    {
      spots.Remove(rigRecord);
      rigRecord.Freq = F;
      spots.Insert(spots.FindFreq(F), rigRecord);
      restyle();
      int ix = spots.IndexOf(rigRecord);
      if (dgv.RowCount > 0)
        dgv.FirstDisplayedScrollingRowIndex = Math.Max(0, ix - dgv.VisibleRows / 2);
    }

    private void removeOldSpots()
    {
      colAge.MaxValue = MyConfig.SpotRetentionSeconds;
      for (int i = spots.Count - 1; i >= 0; i--)
        if (spots[i] != rigRecord && spots[i].Age > MyConfig.SpotRetentionSeconds)
          spots.RemoveAt(i);
      restyle();
    }

    private void restyle()
    {
      for (int i = 0; i < dgv.RowCount && i < spots.Count; i++)
        dgv.Rows[i].DefaultCellStyle = Tuner.StyleFor(spots[i], rigRecord);
      dgv.Invalidate();
    }

    private void dgv_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
    {
      if (e.Value is AwardStatus && (AwardStatus)e.Value == AwardStatus.NotApplicable)
        e.Value = "";
    }

    private void ageTimer_Tick(object sender, EventArgs e)
    {
      removeOldSpots();
    }

    private void dgv_CellClick(object sender, DataGridViewCellEventArgs e)
    {
      if (e.RowIndex < 0 || e.RowIndex >= spots.Count || spots[e.RowIndex] == rigRecord)
        return;
      Spot s = spots[e.RowIndex];
      Callback.setRig(s.Freq, s.SpotRec.FreqTX, s.ActualMode);
    }

    private void btnSetup_Click(object sender, EventArgs e)
    {
      using (ConfigForm f = new ConfigForm())
      {
        f.callingControl = this;
        f.ShowDialog(ParentForm);
      }
      removeOldSpots();
    }
  }
}
