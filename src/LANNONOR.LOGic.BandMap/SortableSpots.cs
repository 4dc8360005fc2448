/*
 * Spot list that sorts by frequency, with nulls first, whatever column is chosen.
 */
using System;

namespace LANNONOR.LOGic.BandMap
{
  public class SortableSpots : SortableBindingList<Spot>
  {
   
    protected override Comparison<Spot> GetSortComparer(System.ComponentModel.PropertyDescriptor prop)
    {

      return delegate(Spot x, Spot y) {
        if (x == null)
          return y == null ? 0 : -1;

        else if (y == null)
          return 1;

        else
          return x.SpotRec.Freq.CompareTo(y.SpotRec.Freq);
      };
    }
    
    /// <summary>
    /// Linear scan for the first spot with Freq at least freq, else Count; e.g. 7.001, 7.010, 7.020
    /// with 7.015 gives 2.
    /// </summary>
    public int FindFreq(double freq)
    {
        int ix = 0;
        foreach (Spot s in this)
        {
            if (s.Freq >= freq)
                return ix;
            ix++;
        }
        return base.Count;
    }

  }
}
