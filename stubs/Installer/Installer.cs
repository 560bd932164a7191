// Stand-in for the practice programs' update installers (setup programs of the vendor, not
// available). Downloaded as "<Program>_Update_<Version>.exe" into
// <CFServerRoot>\### CF Programm Updates ###\<Folder>\, it "installs" the update by writing
// <Version> where the program's detection reads the installed version: the key of CFConfig\CFAppCfg.ini
// under CFServerRoot that belongs to <Folder>.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

static class Installer
{
    static readonly Dictionary<string, string[]> Keys = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase)
    {
        { "Express", new[] { "EX", "UpdateVersion" } },
        { "Dentvis", new[] { "DV", "ProductVersion" } },
        { "eArchiv", new[] { "eArchiv", "UpdateVersion" } },
        { "Timer", new[] { "ET", "UpdateVersion" } },
        { "Organizer", new[] { "EO", "UpdateVersion" } },
    };

    static int Main()
    {
        var self = new FileInfo(typeof(Installer).Assembly.Location);
        var version = Path.GetFileNameWithoutExtension(self.Name).Split('_').Last();
        var key = Keys[self.Directory.Name];
        var ini = Path.Combine(self.Directory.Parent.Parent.FullName, "CFConfig", "CFAppCfg.ini");
        var lines = File.ReadAllLines(ini).ToList();
        int section = lines.FindIndex(l => l.Trim().Equals("[" + key[0] + "]", StringComparison.OrdinalIgnoreCase));
        if (section < 0)
        {
            lines.Add("[" + key[0] + "]");
            section = lines.Count - 1;
        }
        int end = lines.FindIndex(section + 1, l => l.TrimStart().StartsWith("["));
        if (end < 0) end = lines.Count;
        int line = lines.FindIndex(section + 1, end - section - 1, l => l.Split('=')[0].Trim().Equals(key[1], StringComparison.OrdinalIgnoreCase));
        if (line < 0) lines.Insert(end, key[1] + "=" + version);
        else lines[line] = key[1] + "=" + version;
        File.WriteAllLines(ini, lines);
        Console.WriteLine(key[0] + " " + key[1] + " = " + version);
        return 0;
    }
}
