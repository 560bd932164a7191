// Stand-in for the PDF viewer SumatraPDF.exe, which the program starts from its own folder (not available
// here). It shows nothing: it records which file it was asked to open, one line per start (time, then the
// arguments it received, tab-separated) appended to SumatraPDF.log in %APPDATA%\SumatraPDF (the folder the
// program writes SumatraPDF-settings.txt to), and exits.
using System;
using System.IO;

namespace SumatraPDF
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            string appData = Environment.GetEnvironmentVariable("APPDATA");
            if (string.IsNullOrEmpty(appData))
                appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            string folder = Path.Combine(appData, "SumatraPDF");
            Directory.CreateDirectory(folder);
            File.AppendAllText(Path.Combine(folder, "SumatraPDF.log"),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "\t" + string.Join("\t", args) + Environment.NewLine);
            return 0;
        }
    }
}
