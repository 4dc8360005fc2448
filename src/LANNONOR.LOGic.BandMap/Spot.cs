/*
 * Wraps one spotRec as a bindable grid row, exposing its fields as display properties and raising
 * change events when frequency or call is set. Each spot takes an ID from a process-wide static
 * counter, and that ID alone decides equality between spots. spotKey instead groups spots by call,
 * band, mode, award and subaward, ignoring frequency and time.
 */
using System;
using System.ComponentModel;
using LANNONOR.LOGic.WorldMap;
using System.Threading;

namespace LANNONOR.LOGic.BandMap
{
  public class Spot : SortableSpots, INotifyPropertyChanged, IEquatable<Spot>
  {
    /// <summary>
    /// Spot Constructor
    /// </summary>
    /// <param name="spotRecParm"></param>
    public Spot(spotRec spotRecParm)
    {
      _spotRec = spotRecParm;
      // A time in year 1, as in a default DateTime, counts as unset and is stamped with the
      // current UTC time.
      if (_spotRec.time.Year < 2)
        _spotRec.time = DateTime.UtcNow;
      // The first spot created gets ID 0, which Age treats specially.
      spotID = nextSpotID++;
    }

    private static int nextSpotID = 0;
    public int spotID;

    private spotRec _spotRec;
    public spotRec SpotRec { get { return _spotRec; } }

    public event PropertyChangedEventHandler PropertyChanged;

    #region Properties
    public double Freq
    {
      get { return this._spotRec.Freq; }
      set 
      {
        this._spotRec.Freq = value;
        NotifyPropertyChanged("Freq");
      }
    }

    public string PrettyFreq
    {
      get
      {
        string freqText;
        int length;
        int last;
        // Trims trailing zeros after five-decimal formatting, then pads with spaces twice the
        // count of removed characters plus two: 14.02500 becomes "14.025" plus 8 spaces, and
        // 10.00000 keeps its point as "10." plus 14 spaces.
        freqText = this._spotRec.Freq.ToString("0.00000");
        length = freqText.Length;
        last = length - 1;
        for (; last > -1; last--)
        {
          if (freqText.Substring(last, 1) != "0")
            break;
        }
        return freqText.Substring(0, last + 1) + new string(' ', (length - last + 1) * 2);
        
      }
    }

    public string Call
    {
      get { return _spotRec.Call; }
      set
      {
         _spotRec.Call = value;
         NotifyPropertyChanged("Call");
      }
    }
    
    public int Age
    {
      get { 
        // Seconds since the spot time; the spot with ID 0 always reports 0.
        if (spotID != 0)
          return (int)(DateTime.UtcNow.Subtract(_spotRec.time).TotalSeconds);
        else
          return 0;
      }
    }
    
    public string Award { get { return _spotRec.Award; } }
    public string SubAward { get { return _spotRec.SubAward; } }
    public string AwardValue { get { return _spotRec.AwardValue; } }

    public string Band { get { return _spotRec.Band; } }
    public string ActualMode { get { return _spotRec.ActualMode; } }
    
    public string Comment
    {
      get
      {
        // A missing comment shows as empty; any other comment is lowercased.
        if (_spotRec.Comment != null)
          return _spotRec.Comment.ToLower();
        else
          return "";
      }
    }

    public AwardStatus AwardMixedStatus { get { return _spotRec.AwardMixedStatus; }}
    public AwardStatus AwardBandStatus { get { return _spotRec.AwardBandStatus; }}
    public AwardStatus AwardModeStatus { get { return _spotRec.AwardModeStatus; }}
    public AwardStatus AwardBandModeStatus { get { return _spotRec.AwardBandModeStatus; }}
    public string SpotByCall { get { return _spotRec.SpotByCall; } }
    
    public string Time
    {
      get { return _spotRec.time.ToString("HH:mm Z"); }
    }

    public string DaysAgoText
    {
      get { 
        if (_spotRec.DaysAgo > 0)
          return "Worked on this band and mode " + _spotRec.DaysAgo + " days ago";
        else
          return "";
      }
    } 
    
    public string Location
    {
      get { return toProper(_spotRec.Location); }     
    }
  
    public spotKey Key
    {
      get {
        spotKey sk;
        sk.Call = Call;
        sk.Band = _spotRec.Band;
        sk.ActualMode = _spotRec.ActualMode;
        sk.Award = _spotRec.Award;
        sk.SubAward = _spotRec.SubAward;
        return sk;
      }
    }
    #endregion

    public void NotifyPropertyChanged(String name)
    {
      if (PropertyChanged != null)
        PropertyChanged(this, new PropertyChangedEventArgs(name));
    }
    
    /// <summary>
    /// Compares IDs only, so two spots with identical data are still different.
    /// </summary>
    public bool Equals(Spot other)
    {
      return spotID == other.spotID;
    }

    /// <summary>
    /// Title-cases with the current culture, e.g. "NEW YORK" becomes "New York"; if that throws, as
    /// on null input, the text is returned as given.
    /// </summary>
    public static string toProper(string strText)
    {
      string t = "";
      try
      {
        t = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(strText.ToLower());
      }
      catch
      {
        t = strText;
      }
      return t;
    }


  }

  public struct spotKey
  {
    public string Call;
    public string Band;
    public string ActualMode;
    public string Award;
    public string SubAward;
    /// <summary>
    /// XOR of the five field hashes, consistent with Equals, which compares the same five fields.
    /// </summary>
    public override int GetHashCode()
    {
      return Call.GetHashCode() ^
        Band.GetHashCode() ^
        ActualMode.GetHashCode() ^
        Award.GetHashCode() ^
        SubAward.GetHashCode();
    }

    public override bool Equals(object obj)
    {
      if (obj is spotKey)
      {
        spotKey sk = (spotKey)obj;
        return (this.Call == sk.Call && this.Band == sk.Band && this.ActualMode == sk.ActualMode && this.Award == sk.Award && this.SubAward == sk.SubAward);
      }
      else
        return false;
    }
  }
}
