/*
 * Tests IniFile reading, editing, saving, section and key lookup with and without case, where
 * SetValue places a line, and GetSection's handling of duplicates.
 */
using System.IO;
using System.Linq;
using QuaroZo.Commons.Config;
using Xunit;

namespace QuaroZo.Commons.Tests
{
  public class IniFileTests
  {
    private static IniFile Ini(params string[] lines)
    {
      return new IniFile(lines);
    }

    [Fact]
    public void ReadsChangesAndSavesAFile()
    {
      string name = Path.GetTempFileName();
      File.WriteAllLines(name, new[] { "[Server]", "Host = alpha", "Port=80", "User=guest" });
      var ini = new IniFile(name);
      Assert.Equal("alpha", ini.GetValue("Server", "Host"));
      ini.SetValue("Server", "Port", "8080");
      Assert.True(ini.CommentKey("Server", "User", true));
      Assert.True(ini.DeleteKey("Server", "Host", true));
      Assert.False(ini.DeleteKey("Server", "Host", true));
      ini.Save();
      // Port was uncommented, so it is rewritten in place. Host is gone, so the second DeleteKey
      // gave false. User is commented with '#'.
      Assert.Equal(new[] { "[Server]", "Port=8080", "#User=guest" }, File.ReadAllLines(name));
      Assert.Equal("8080", new IniFile(name).GetSection("Server")["Port"]);
      File.Delete(name);
    }

    [Theory]
    [InlineData("Server", "Host", true, "alpha")]
    [InlineData("server", "Host", true, null)]
    [InlineData("Server", "HOST", true, null)]
    [InlineData("server", "HOST", false, "alpha")]
    [InlineData("Other", "Host", false, null)]
    public void LooksUpWithOrWithoutCase(string section, string key, bool caseSensitive, string expected)
    {
      // Leading spaces before the key are allowed and the value is trimmed. Case-sensitive lookups
      // fail for "server" or "HOST". The Other section exists but has no Host, so it gives null.
      Assert.Equal(expected, Ini("[Server]", "  Host = alpha ", "[Other]").GetValue(section, key, caseSensitive));
    }

    [Theory]
    [InlineData("S", "80", new[] { "[S]", "a=1", "Port=80", "b=2" })]
    [InlineData("S", "81", new[] { "[S]", "a=1", ";Port=80", "Port=81", "b=2" })]
    [InlineData("T", "81", new[] { "[S]", "a=1", ";Port=80", "b=2", "[T]", "Port=81", "" })]
    public void SetValueUncommentsInsertsAfterOrAppendsTheSection(string section, string value, string[] expected)
    {
      // A same-value SetValue uncomments ";Port=80". A new value goes after it. A missing section
      // T is appended with a trailing blank line.
      var ini = Ini("[S]", "a=1", ";Port=80", "b=2");
      ini.SetValue(section, "Port", value);
      Assert.Equal(expected, ini.ToArray());
    }

    [Fact]
    public void GetSectionKeepsTheFirstDuplicate()
    {
      // "s" matches the first [S] without case. Reading stops at [T], the comment is skipped and
      // the duplicate k=2 is dropped, leaving only k=1.
      var section = Ini("[S]", "k=1", ";c=3", "k=2", "[T]", "x=9", "[S]", "y=5").GetSection("s");
      Assert.Equal("1", section.Single().Value);
    }
  }
}
