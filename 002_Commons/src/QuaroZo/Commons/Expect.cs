/*
 * Argument guards that throw ArgumentNullException on null, or ArgumentException with the message
 * when a condition is false.
 */
using System;

namespace QuaroZo.Commons
{
  public static class Expect
  {
    public static void NotNull(object obj, string parametername)
    {
      if (obj == null) { throw new ArgumentNullException(parametername); }
    }

    public static void That(bool condition, string message)
    {
      if (!condition) { throw new ArgumentException(message); }
    }
  }
}
