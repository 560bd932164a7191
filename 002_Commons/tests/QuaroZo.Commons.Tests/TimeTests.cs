/*
 * Tests Time arithmetic, comparison, "HH:mm" printing, null-safe equality operators, range checks,
 * limits at midnight, the sign of Difference, and that TimeChanged is raised only when a value
 * really changes.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace QuaroZo.Commons.Tests
{
  public class TimeTests
  {
    [Fact]
    public void AddsSubtractsComparesAndPrints()
    {
      var time = new Time(7, 36);
      // 7:36 is 456 minutes, and 456 plus 322 is 778, which is 12:58.
      Assert.Equal("12:58", time.AddMinutes(322).ToString());
      // The result is 7:14, not 12:36, so AddMinutes left time unchanged.
      Assert.Equal(new Time(7, 14), time.SubtractMinutes(22));
      Assert.True(time < new Time(7, 37) && time == new Time(7, 36));
      Assert.Equal("07:05", new Time(7, 5).ToString());
    }

    [Fact]
    public void EqualityOperatorsTakeNull()
    {
      Time none = null;
      Assert.True(none == null && !(none != null));
      Assert.True(new Time(7, 36) != none && !(new Time(7, 36) == none));
    }

    [Theory]
    [InlineData(-1, 0)]
    [InlineData(24, 0)]
    [InlineData(0, -1)]
    [InlineData(0, 60)]
    public void RejectsHourOrMinuteOutOfRange(int hour, int minute)
    {
      Assert.Throws<ArgumentOutOfRangeException>(() => new Time(hour, minute));
    }

    [Fact]
    public void AddAndSubtractMinutesDoNotWrapAroundMidnight()
    {
      // Adding 29 minutes to 23:30 reaches 23:59, but adding 30 would reach 24:00 and throws
      // instead of wrapping. The same holds below 00:00.
      Assert.Equal("23:59", new Time(23, 30).AddMinutes(29).ToString());
      Assert.Throws<InvalidOperationException>(() => new Time(23, 30).AddMinutes(30));
      Assert.Equal("00:00", new Time(0, 10).SubtractMinutes(10).ToString());
      Assert.Throws<InvalidOperationException>(() => new Time(0, 10).SubtractMinutes(11));
    }

    [Theory]
    [InlineData(7, 36, 14, 36, 420)]
    [InlineData(14, 36, 7, 36, -420)]
    [InlineData(23, 0, 1, 0, -1320)]
    public void DifferenceIsOtherMinusThis(int hour, int minute, int otherHour, int otherMinute, int expected)
    {
      // 23:00 to 1:00 gives 60 minus 1380, which is -1320, not a forward span across midnight.
      Assert.Equal(expected, new Time(hour, minute).Difference(new Time(otherHour, otherMinute)));
    }

    [Fact]
    public void TimeChangedIsRaisedOnRealChangesOnly()
    {
      var time = new Time(7, 36);
      var seen = new List<string>();
      time.TimeChanged += (s, e) => seen.Add(((Time.TimeChangedEventArgs)e).OldTime + ">" + ((Time.TimeChangedEventArgs)e).NewTime);
      // Setting the same hour raises nothing.
      time.Hour = 7;
      time.Hour = 8;
      time.Minute = 0;
      Assert.Equal(new[] { "07:36>08:36", "08:36>08:00" }, seen);
    }
  }
}
