namespace LANNONOR.LOGic.WorldMap
{
  /// <summary>
  /// Ordered Fulfilled=0, Requested, Worked, Unworked; NotApplicable is -1.
  /// </summary>
  public enum AwardStatus { NotApplicable = -1, Fulfilled, Requested, Worked, Unworked  }
  public static class Constants
  {
    #region public fields
    /// <summary>
    /// Largest great-circle distance in miles, half the circumference.
    /// </summary>
    public const double MAX_RADIUS = 12437.565315561991d;
    public const int mapPixelWidth = 1280;
    public const int mapPixelHeight = 1280;
    #endregion
  }

}
