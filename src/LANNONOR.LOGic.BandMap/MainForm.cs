using System;
using System.Windows.Forms;
using LANNONOR.Config;

namespace LANNONOR.LOGic.BandMap
{
  /// <summary>
  /// The band map window: the BandMap control, with the window's place kept in BandMap.config.
  /// </summary>
  public partial class MainForm : Form
  {
    private WindowConfig myWinConfig;

    public MainForm()
    {
      InitializeComponent();
    }

    private void MainForm_Load(object sender, EventArgs e)
    {
      myWinConfig = new WindowConfig("BandMap.config", this);
    }

    private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
    {
      myWinConfig.Save();
    }
  }
}
