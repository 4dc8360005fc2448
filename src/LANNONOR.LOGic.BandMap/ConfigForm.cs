/*
 * Dialog that edits the parent form's always-on-top flag and the spot retention time, and can
 * clear all spots. callingControl must be set before the form loads, because Load reads its config
 * and its parent form; only OK writes the settings back and saves them, so Cancel leaves both
 * unchanged.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using LANNONOR.Config;
using LANNONOR.LOGic.WorldMap;
using Microsoft.Win32;

namespace LANNONOR.LOGic.BandMap
{
  public partial class ConfigForm : Form
  {
    private WindowConfig myWinConfig;
    private LANNONOR.LOGic.BandMap.Config c;
    public LANNONOR.LOGic.BandMap.BandMap callingControl;
    private bool oldTopMost;

    public ConfigForm()
    {
      InitializeComponent();
      this.Font = SystemFonts.MessageBoxFont;
      // SystemEvents is static and keeps a reference to this handler, so FormClosing removes it
      // again.
      SystemEvents.UserPreferenceChanged += new UserPreferenceChangedEventHandler(SystemEvents_UserPreferenceChanged);
    }

    private void ConfigForm_Load(object sender, EventArgs e)
    {
      myWinConfig = new WindowConfig("BandMap.config", this);
      c = callingControl.MyConfig;

      oldTopMost = callingControl.ParentForm.TopMost;
      chkTopMost.Checked = callingControl.ParentForm.TopMost;
      // 600 seconds shows as 10.0 minutes; a stored value below 60 or above 5940 seconds lies
      // outside the spinner's 1 to 99 range, and NumericUpDown throws on it.
      spnRetention.Value = (decimal)c.SpotRetentionSeconds / 60;
    }

    private void btnOK_Click(object sender, EventArgs e)
    {
      callingControl.ParentForm.TopMost = chkTopMost.Checked;
      // Converts back to whole seconds, e.g. 2.5 minutes gives 150.
      c.SpotRetentionSeconds = (int)(spnRetention.Value * 60);
      c.WriteKeysToConfig("BandMap.config");
    }
    
    private void tabPage2_Enter(object sender, EventArgs e)
    {
    }
    
    private void SystemEvents_UserPreferenceChanged(object sender, UserPreferenceChangedEventArgs e)
    {
      if (e.Category == UserPreferenceCategory.Window)
        this.Font = SystemFonts.MessageBoxFont;
    }

    private void ConfigForm_FormClosing(object sender, FormClosingEventArgs e)
    {
      SystemEvents.UserPreferenceChanged -= SystemEvents_UserPreferenceChanged;
      myWinConfig.Save();
    }

    private void btnCancel_Click(object sender, EventArgs e)
    {
    }

    private void chkTopMost_CheckedChanged(object sender, EventArgs e)
    {
    }

    private void btnClear_Click(object sender, EventArgs e)
    {
      if (MessageBox.Show("Are you sure you want to delete all spots?", "Band Map", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
      {
        //clear all spots
        callingControl.spots.Clear();

        //add the fake spot
        callingControl.spots.Add(callingControl.rigRecord);
        // Row 0 is taken to be the re-added rig record, the only entry left, so it gets the rig
        // style.
        callingControl.dgv.Rows[0].DefaultCellStyle = callingControl.Tuner.rigCellStyle;
      
      }
    }

    private void spn_Enter(object sender, EventArgs e)
    {
      NumericUpDown sp = (NumericUpDown) sender;
      // Selects the first four characters, e.g. all of "10.0", so typing replaces the value.
      sp.Select(0, 4);
    }
  
  }


}
