/*
 * Calls each Commons helper once and prints what it returns, working only inside a fresh folder
 * under the system temp path. The INI part reads a file into memory, edits the lines there and
 * writes them back with Save. The Express part builds an install folder, a data folder and an
 * encrypted connection file, then points the InstallPath registry value at the install folder
 * before the two lookups and restores the earlier value after them. The report part redirects
 * output through the CFTLSBOX_DIR environment variable and then lists what reaches the outbox
 * folder.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using QuaroZo.Commons;
using QuaroZo.Commons.Config;

namespace QuaroZo.Commons.Example
{
  public class Point : SimpleDataClass
  {
    public int X { get; set; }
    public string Name { get; set; }
  }

  public static class Program
  {
    public static void Main()
    {
      string dir = Path.Combine(Path.GetTempPath(), "QuaroZoExample");
      // Output from an earlier run is removed first, so the printed INI lines and the outbox
      // listing show only this run's files.
      if (Directory.Exists(dir)) Directory.Delete(dir, true);
      Directory.CreateDirectory(dir);

      // IniFile
      string iniName = Path.Combine(dir, "example.ini");
      File.WriteAllLines(iniName, new[] { "[Server]", "Host = alpha", ";Port=80", "User=guest" });
      var ini = new IniFile(iniName);
      Console.WriteLine("IniFile GetValue(Server, host): " + ini.GetValue("Server", "host", false));
      // No uncommented Port line exists, because ";Port" does not equal "Port". The commented
      // ";Port=80" has another value, so "Port=8080" is inserted after it. After the comment and
      // delete calls, the saved lines are "[Server]", ";Port=80", "Port=8080" and "#User=guest".
      ini.SetValue("Server", "Port", "8080");
      Console.WriteLine("IniFile CommentKey(Server, User): " + ini.CommentKey("Server", "User", true));
      Console.WriteLine("IniFile DeleteKey(Server, Host): " + ini.DeleteKey("Server", "Host", true));
      Console.WriteLine("IniFile GetSection(Server): " + string.Join(", ", ini.GetSection("Server").Select(p => p.Key + "=" + p.Value)));
      ini.Save();
      Console.WriteLine("IniFile Save wrote: " + string.Join(" | ", File.ReadAllLines(iniName)));

      // Cryptography
      byte[] secret = Cryptography.Encrypt("Grüße");
      Console.WriteLine("Cryptography Encrypt: " + secret.Length + " bytes, Decrypt: " + Cryptography.Decrypt(secret));
      string hex = Cryptography.EncryptHex("Grüße");
      Console.WriteLine("Cryptography EncryptHex: " + hex + ", DecryptHex: " + Cryptography.DecryptHex(hex));

      // ExpressUtilities: registry value, CFEX.INI, CFEXSQL.INI and the encrypted connection file
      string install = Path.Combine(dir, "Express"), data = Path.Combine(dir, "Data"), daten = Path.Combine(data, "Daten");
      Directory.CreateDirectory(Path.Combine(install, "bin"));
      Directory.CreateDirectory(daten);
      File.WriteAllLines(Path.Combine(install, "bin", "CFEX.INI"), new[] { "[CFEX]", "datendir=" + data });
      File.WriteAllLines(Path.Combine(daten, "CFEXSQL.INI"), new[] { "[SQLConnect]", "EncryptedConnection=connect.dat" });
      File.WriteAllBytes(Path.Combine(daten, "connect.dat"),
        Cryptography.Encrypt("Server=localhost;Port=5432;User Id=CF;Password=example;Database=cfdata"));
      // Writing under HKEY_LOCAL_MACHINE needs write access to that hive, so this line throws for
      // a process without it.
      RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\QuaroZo\Express");
      object oldPath = key.GetValue("InstallPath");
      key.SetValue("InstallPath", install);
      string dataPath, server, database;
      bool found = ExpressUtilities.ExpressDataPath(out dataPath);
      Console.WriteLine("ExpressUtilities ExpressDataPath: " + found + ", " + dataPath);
      found = ExpressUtilities.ExpressPostgresData(out server, out database);
      Console.WriteLine("ExpressUtilities ExpressPostgresData: " + found + ", " + server + ", " + database);
      // Putting back the earlier value, or deleting it if none existed, leaves the registry as it
      // was before the run.
      if (oldPath == null) key.DeleteValue("InstallPath"); else key.SetValue("InstallPath", oldPath);
      key.Close();

      // SimpleDataClass
      var a = new Point { X = 1, Name = "a" };
      var b = new Point { X = 2, Name = "a" };
      // The two points differ only in X, so Equals prints False and the difference list is "X".
      // ToString prints "X: 1\tName: a".
      Console.WriteLine("SimpleDataClass Equals: " + a.Equals(b) + ", ToString: " + a + ", FindDiffernetProperties: " + string.Join(",", a.FindDiffernetProperties(b)));

      // Time
      var time = new Time(7, 36);
      time.TimeChanged += (s, e) => Console.WriteLine("Time TimeChanged: " + ((Time.TimeChangedEventArgs)e).OldTime + " -> " + ((Time.TimeChangedEventArgs)e).NewTime);
      // Neither call changes time: 7:36 plus 322 minutes prints 12:58, and 7:36 minus 22 minutes
      // prints 07:14. Difference is 14:36 minus 7:36, which is 420.
      Console.WriteLine("Time AddMinutes(322): " + time.AddMinutes(322) + ", SubtractMinutes(22): " + time.SubtractMinutes(22) + ", Difference(14:36): " + time.Difference(new Time(14, 36)));
      // This is the only change, so the handler prints once: 07:36 -> 08:36.
      time.Hour = 8;

      // ComparableExtensions, Expect, Option
      Console.WriteLine("ComparableExtensions 5.Between(1, 10): " + 5.Between(1, 10) + ", 10.IsInRange(1, 10): " + 10.IsInRange(1, 10));
      try { Expect.That(1 > 2, "1 is not greater than 2"); }
      catch (ArgumentException e) { Console.WriteLine("Expect That(false): " + e.GetType().Name + ": " + e.Message); }
      var option = new Option("o|output=", "Output file", v => Console.WriteLine("Option action: " + v));
      Console.WriteLine("Option: " + option + ", " + option.Description);
      option.Action("result.txt");

      // CFStandardReport (through the native stand-in, writing under dir/report)
      Environment.SetEnvironmentVariable("CFTLSBOX_DIR", Path.Combine(dir, "report"));
      CFStandardReport.Write(CFStandardReport.ReportLevel.INFO, "Example", "Hallo Welt");
      Console.WriteLine("CFStandardReport GetModuleLogLevel(Example): " + CFStandardReport.GetModuleLogLevel("Example"));
      CFStandardReport.PushCFReportFiles(true);
      foreach (string file in Directory.GetFiles(Path.Combine(dir, "report", "outbox")))
        Console.WriteLine("CFStandardReport pushed " + Path.GetFileName(file) + ": " + File.ReadAllText(file).Trim());
    }
  }
}
