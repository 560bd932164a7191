// Stand-in for the Windows command interpreter cmd.exe (not available here), found on PATH when the program
// runs "cmd.exe /C <command>" (SyncShellCMD, SyncShellCMDHidden), through the launcher path/cmd.exe. Mono
// splits the command line as a POSIX shell would: quotes are removed, and outside double quotes a backslash
// escapes the next character and is dropped (\\PC\forum arrives as \PCforum). One command is carried out:
//   reg add <HKEY_LOCAL_MACHINE|HKLM|HKEY_CURRENT_USER|HKCU>\<key> /v <name> [/t REG_SZ] [/d <data>] [/f]
// writes the string value into the registry the program reads (Mono's, through Microsoft.Win32.Registry).
// Anything else is not run: its command line is appended, after the time and a tab, to cmd.log in %TEMP%
// (else the system temp folder).
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;

namespace Cmd
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string[] command = args;
            if (command.Length > 0 && (command[0].Equals("/C", StringComparison.OrdinalIgnoreCase)
                                       || command[0].Equals("/K", StringComparison.OrdinalIgnoreCase)))
                command = command.Skip(1).ToArray();

            if (!RegAdd(command))
            {
                string temp = Environment.GetEnvironmentVariable("TEMP");
                if (string.IsNullOrEmpty(temp))
                    temp = Path.GetTempPath();
                Directory.CreateDirectory(temp);
                File.AppendAllText(Path.Combine(temp, "cmd.log"),
                    DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "\t"
                    + string.Join(" ", args.Select(a => a.Length == 0 || a.Contains(" ") ? "\"" + a + "\"" : a))
                    + Environment.NewLine);
            }
            return 0;
        }

        // Carries out "reg add" with a string value; false (nothing written) for any other command.
        private static bool RegAdd(string[] command)
        {
            if (command.Length < 3
                || !(command[0].Equals("reg", StringComparison.OrdinalIgnoreCase) || command[0].Equals("reg.exe", StringComparison.OrdinalIgnoreCase))
                || !command[1].Equals("add", StringComparison.OrdinalIgnoreCase))
                return false;

            int slash = command[2].IndexOf('\\');
            string root = (slash < 0 ? command[2] : command[2].Substring(0, slash)).ToUpperInvariant();
            string subKey = slash < 0 ? "" : command[2].Substring(slash + 1);
            RegistryKey hive;
            if (root == "HKEY_LOCAL_MACHINE" || root == "HKLM")
                hive = Registry.LocalMachine;
            else if (root == "HKEY_CURRENT_USER" || root == "HKCU")
                hive = Registry.CurrentUser;
            else
                return false;

            string name = null, type = "REG_SZ", data = "";
            for (int i = 3; i < command.Length; i++)
            {
                string option = command[i].ToLowerInvariant();
                if (option == "/f")
                    continue;
                if (i + 1 >= command.Length)
                    return false;
                if (option == "/v")
                    name = command[++i];
                else if (option == "/t")
                    type = command[++i].ToUpperInvariant();
                else if (option == "/d")
                    data = command[++i];
                else
                    return false;
            }
            if (name == null || type != "REG_SZ")
                return false;

            using (RegistryKey key = hive.CreateSubKey(subKey))
                key.SetValue(name, data, RegistryValueKind.String);
            return true;
        }
    }
}
