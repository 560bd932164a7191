using System;

namespace QuaroZo.Commons
{
  public static class ComparableExtensions
  {

    /// <summary>
    /// Betweens the specified lower.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <param name="actual">The actual.</param>
    /// <param name="lower">The lower.</param>
    /// <param name="upper">The upper.</param>
    /// <returns>
    /// 	<c>true</c> if the value is between the interval (not including the limits), <c>false</c>.
    /// </returns> 
    public static bool Between<T>(this T actual, T lower, T upper) where T : IComparable<T>
    {
      return actual.CompareTo(lower) > 0 && actual.CompareTo(upper) < 0;
    }

    /// <summary>
    /// Determines whether the specified minimum is in range.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <param name="actual">The actual.</param>
    /// <param name="min">The minimum.</param>
    /// <param name="max">The maximum</param>
    /// <returns>
    /// 	<c>true</c> if the vale is between the interval (including the limits), <c>false</c>.
    /// </returns>
    public static bool IsInRange<T>(this T actual, T min, T max) where T : IComparable<T>
    {
      return actual.CompareTo(min) >= 0 && actual.CompareTo(max) <= 0;
    }
  }
}
