/*
 * Finds a data directory through a chain of registry and INI lookups, then reads connection
 * details from an encrypted file reached through it. ExpressPostgresData depends on
 * ExpressDataPath, and every failure in either returns false rather than throwing.
 */
using System;
using System.IO;
using Microsoft.Win32;
using QuaroZo.Commons.Config;

namespace QuaroZo.Commons
{
  public static class ExpressUtilities
  {
    // INI-Filename for Express
    private const string EXPRESS_INIFILE = "CFEX.INI";
    // INI-Filename for Express ODBC-Connect
    private const string EXPRESS_SQLINIFILE = "CFEXSQL.INI";

    public static bool ExpressDataPath(out string pExpressDataPath)
    {
      string lValue = string.Empty;
      pExpressDataPath = string.Empty;
      IniFile lExpressIniFile;

      // Expresspath from Registry
      RegistryKey ikey;
      try
      {
        ikey = Registry
          .LocalMachine
          .OpenSubKey(@"SOFTWARE\QuaroZo\Express");
      }
      catch
      {
        return false;
      }
      if (ikey == null)
        return false;

      string ExpressPath;
      try
      {
        // A missing InstallPath value makes GetValue return null, so ToString throws and the catch
        // returns false; the finally block still closes the key.
        ExpressPath = ikey.GetValue("InstallPath").ToString();
      }
      catch
      {
        return false;
      }
      finally
      {
        ikey.Close();
      }
      if (string.IsNullOrEmpty(ExpressPath))
        return false;


      // Express-BIN-Path
      ExpressPath = Path.Combine(ExpressPath, "bin");
      var iniFileName = Path.Combine(ExpressPath, EXPRESS_INIFILE);

      // Read Express-INI
      try
      {
        lExpressIniFile = new IniFile(iniFileName);
      }
      catch
      {
        return false;
      }

      // Daten-Path from Express-INI
      pExpressDataPath = lExpressIniFile.GetValue("CFEX", "datendir", false);
      // A datendir entry in the bin INI wins; only when it is empty is the AppData INI consulted.
      if (!string.IsNullOrEmpty(pExpressDataPath))
        return true;

      // is there an application data dir?
      lValue = lExpressIniFile.GetValue("APPDATA", "AppData", false);
      if (string.IsNullOrEmpty(lValue))
        return false;

      // The fallback INI has the same file name inside the AppData directory, e.g. AppData=D:\X
      // gives D:\X\CFEX.INI.
      var lExpressDataIni = Path.Combine(lValue, EXPRESS_INIFILE);

      // Read Express-INI
      try
      {
        lExpressIniFile = new IniFile(lExpressDataIni);
      }
      catch
      {
        return false;
      }

      // Daten-Path from Express-INI
      pExpressDataPath = lExpressIniFile.GetValue("CFEX", "datendir", false);
      return !string.IsNullOrEmpty(pExpressDataPath);
    }

    public static bool ExpressPostgresData(out string pServer, out string pDatabase)
    {
      pServer = string.Empty;
      pDatabase = string.Empty;
      string lConnectValue;
      string lSqlDataPath;
      string lConnectStr;
      IniFile lSqlIniFile;

      // Datenpath from Registry and Express-INI
      if (!ExpressDataPath(out lSqlDataPath)) { return false; }
      lSqlDataPath = Path.Combine(lSqlDataPath, "Daten");

      var lSqlIniFileName = Path.Combine(lSqlDataPath, EXPRESS_SQLINIFILE);

      // Read SQL-INI
      try
      {
        lSqlIniFile = new IniFile(lSqlIniFileName);
      }
      catch
      {
        return false;
      }

      // Connect-String from SQL-INI
      lConnectValue = lSqlIniFile.GetValue("SQLConnect", "EncryptedConnection", false);
      if (string.IsNullOrEmpty(lConnectValue)) { return false; }

      try
      {
        // The INI value is a file name relative to the Daten folder, and that file's whole content
        // is decrypted.
        lConnectValue = Path.Combine(lSqlDataPath, lConnectValue);
        // Encrypt-String decode and parse
        lConnectStr = Cryptography.Decrypt(File.ReadAllBytes(lConnectValue));
        // The decrypted text is split into semicolon-separated key=value pairs: the server is the
        // value of the first pair, the database that of the fifth. Fewer than five pairs, or a
        // pair without '=', throws and yields false.
        pServer = lConnectStr.Split(';')[0].Split('=')[1];
        pDatabase = lConnectStr.Split(';')[4].Split('=')[1];
      }
      catch
      {
        return false;
      }
      return true;
    }
  }
}
