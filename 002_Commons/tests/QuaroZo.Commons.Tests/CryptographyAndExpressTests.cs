/*
 * Tests that text with umlauts survives byte and hex encryption, and that the Express lookups find
 * the data path and PostgreSQL server and database from the registry, CFEX.INI, CFEXSQL.INI and an
 * encrypted connection file. They give false when any one of these inputs is missing.
 */
using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace QuaroZo.Commons.Tests
{
  public class CryptographyTests
  {
    [Fact]
    public void RoundTripsUmlautsAsBytesAndHex()
    {
      const string text = "Grüße aus Köln: Äpfel, Öl und Übermaß";
      Assert.Equal(text, Cryptography.Decrypt(Cryptography.Encrypt(text)));
      string hex = Cryptography.EncryptHex(text);
      // Hex output has only uppercase digit pairs, so its length is always even.
      Assert.Matches("^([0-9A-F]{2})+$", hex);
      Assert.Equal(text, Cryptography.DecryptHex(hex));
    }
  }

  public class ExpressUtilitiesTests
  {
    /// <summary>
    /// xUnit makes a new instance for each test, so each test gets its own folder.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "QuaroZoTests", Guid.NewGuid().ToString("N"));

    /// <summary>
    /// A null missing writes every input. "key" deletes the registry key, "entry" writes CFEX.INI
    /// without DatenDir and "file" leaves out connect.dat.
    /// </summary>
    private void MakeInputs(string missing)
    {
      string bin = Path.Combine(dir, "bin"), daten = Path.Combine(dir, "Data", "Daten");
      Directory.CreateDirectory(bin);
      Directory.CreateDirectory(daten);
      File.WriteAllLines(Path.Combine(bin, "CFEX.INI"), new[] { "[CFEX]", missing == "entry" ? "other=1" : "DatenDir=" + Path.Combine(dir, "Data") });
      File.WriteAllLines(Path.Combine(daten, "CFEXSQL.INI"), new[] { "[SQLConnect]", "EncryptedConnection=connect.dat" });
      if (missing != "file")
        File.WriteAllBytes(Path.Combine(daten, "connect.dat"), Cryptography.Encrypt("Server=dbhost;Port=5432;User Id=CF;Password=example;Database=cfdata"));
      // Passing false makes DeleteSubKeyTree skip a key that is not there instead of throwing.
      if (missing == "key")
        Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\QuaroZo\Express", false);
      else
        using (var key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\QuaroZo\Express"))
          key.SetValue("InstallPath", dir);
    }

    [Fact]
    public void FindsDataPathAndPostgresData()
    {
      MakeInputs(null);
      string path, server, database;
      Assert.True(ExpressUtilities.ExpressDataPath(out path));
      Assert.Equal(Path.Combine(dir, "Data"), path);
      Assert.True(ExpressUtilities.ExpressPostgresData(out server, out database));
      // Server and database come from the Server and Database parts of the decrypted connection
      // string.
      Assert.Equal("dbhost/cfdata", server + "/" + database);
    }

    [Theory]
    [InlineData("key")]
    [InlineData("entry")]
    [InlineData("file")]
    public void GivesFalseWhenAnInputIsMissing(string missing)
    {
      MakeInputs(missing);
      string server, database;
      Assert.False(ExpressUtilities.ExpressPostgresData(out server, out database));
    }
  }
}
