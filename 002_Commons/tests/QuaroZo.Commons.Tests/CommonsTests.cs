/*
 * Unit tests for SimpleDataClass equality, printing and difference listing, the range extensions,
 * Expect, Option prototype parsing and CFStandardReport writing and pushing, each run on fixed
 * inputs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using QuaroZo.Commons.Config;
using Xunit;

namespace QuaroZo.Commons.Tests
{
  public class Point : SimpleDataClass
  {
    public int X { get; set; }
    public string Name { get; set; }
  }

  public class CommonsTests
  {
    [Fact]
    public void SimpleDataClassComparesPrintsAndListsDifferences()
    {
      var a = new Point { X = 1, Name = "a" };
      Assert.True(a.Equals(new Point { X = 1, Name = "a" }));
      // Only property names whose values differ are listed, so X is listed (2 against 1) and the
      // equal Name is not.
      Assert.Equal(new[] { "X" }, new Point { X = 2, Name = "a" }.FindDiffernetProperties(a));
      Assert.Equal("X: 1\tName: a", a.ToString());
    }

    [Fact]
    public void SimpleDataClassIsUnequalToAnotherTypeAndTakesNullProperties()
    {
      Assert.False(new Point { X = 1, Name = "a" }.Equals("a"));
      var a = new Point { X = 1 };
      Assert.True(a.Equals(a) && a.Equals(new Point { X = 1 }));
      // The set lookup succeeds only if GetHashCode agrees for equal instances, here with a null
      // Name.
      Assert.Contains(a, new HashSet<Point> { new Point { X = 1 } });
      // A null property prints as "Name:" with no trailing space.
      Assert.Equal("X: 1\tName:", a.ToString());
      Assert.Equal(new[] { "Name" }, a.FindDiffernetProperties(new Point { X = 1, Name = "a" }));
    }

    /// <summary>
    /// Between leaves out both limits and IsInRange takes them in, so 1 and 10 differ between the
    /// two and 11 fails both.
    /// </summary>
    [Theory]
    [InlineData(1, false, true)]
    [InlineData(5, true, true)]
    [InlineData(10, false, true)]
    [InlineData(11, false, false)]
    public void BetweenLeavesOutAndIsInRangeTakesInTheLimits(int value, bool between, bool inRange)
    {
      Assert.Equal(between, value.Between(1, 10));
      Assert.Equal(inRange, value.IsInRange(1, 10));
    }

    [Fact]
    public void ExpectThrowsOnNullOrFalse()
    {
      Expect.NotNull(1, "p");
      Expect.That(true, "m");
      Assert.Equal("p", Assert.Throws<ArgumentNullException>(() => Expect.NotNull(null, "p")).ParamName);
      Assert.Equal("m", Assert.Throws<ArgumentException>(() => Expect.That(false, "m")).Message);
    }

    /// <summary>
    /// "x:=|y" is Required because '=' is checked before ':' within the first alias. "x:|y=" is
    /// Optional because its first alias already decides.
    /// </summary>
    [Theory]
    [InlineData("h|help", OptionValue.None)]
    [InlineData("o|output=", OptionValue.Required)]
    [InlineData("v:", OptionValue.Optional)]
    [InlineData("x:=|y", OptionValue.Required)]
    [InlineData("x:|y=", OptionValue.Optional)]
    public void OptionValueKindComesFromThePrototype(string prototype, OptionValue expected)
    {
      var option = new Option(prototype, "d", null);
      Assert.Equal(expected, option.OptionValue);
      Assert.Equal(prototype.Split('|'), option.Prototypes);
      Assert.Equal(prototype, option.ToString());
    }

    [Fact]
    public void CFStandardReportWritesAndPushesAReportLine()
    {
      // A new folder per run keeps older report files out of the outbox, which Single relies on.
      string dir = Path.Combine(Path.GetTempPath(), "QuaroZoTests", Guid.NewGuid().ToString("N"));
      Directory.CreateDirectory(dir);
      Environment.SetEnvironmentVariable("CFTLSBOX_DIR", dir);
      CFStandardReport.Write(CFStandardReport.ReportLevel.ERROR, "Tests", "Fehlgeschlagen");
      Assert.Equal(CFStandardReport.ReportLevel.INFO, CFStandardReport.GetModuleLogLevel("Tests"));
      CFStandardReport.PushCFReportFiles(false);
      // Pushing empties the top folder and puts exactly one file in outbox, ending in level,
      // module and message separated by tabs.
      Assert.Empty(Directory.GetFiles(dir));
      Assert.EndsWith("\tERROR\tTests\tFehlgeschlagen\n", File.ReadAllText(Directory.GetFiles(Path.Combine(dir, "outbox")).Single()));
    }
  }
}
