/*
 * Shows one of four overlapping labels for an award status.
 */
using System.Windows.Forms;
using LANNONOR.LOGic.WorldMap;

namespace LANNONOR.LOGic.BandMap
{
  public partial class progressStatus : UserControl
  {
    public progressStatus()
    {
      InitializeComponent();
    }
    
    private AwardStatus _status;
    public AwardStatus Status
    {
      get { return _status; }
      set {
        _status = value;
        
        // Each label shows only for its own status, so any other value hides all four.
        lblFulfilled.Visible = (_status == AwardStatus.Fulfilled);
        lblRequested.Visible = (_status == AwardStatus.Requested);
        lblWorked.Visible = (_status == AwardStatus.Worked);
        lblUnworked.Visible = (_status == AwardStatus.Unworked);
      }
    }

  }
}
