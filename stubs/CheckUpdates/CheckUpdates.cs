// Stand-in for the maker's updater (CheckUpdates.exe) that 010_QDVWebInstaller downloads and starts last.
// It does no update: it writes the arguments it was given and the lines of the WebDownloaderSettings.inf in its
// working folder to the console and to CheckUpdates.log beside itself, and ends.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace CheckUpdates
{
    static class Program
    {
        static void Main(string[] args)
        {
            var lines = new List<string> { "CheckUpdates started in " + Environment.CurrentDirectory, "Arguments: " + string.Join(" ", args) };
            string settings = Path.Combine(Environment.CurrentDirectory, "WebDownloaderSettings.inf");
            if (File.Exists(settings))
                foreach (string line in File.ReadAllLines(settings)) lines.Add("Settings: " + line);
            else
                lines.Add("No WebDownloaderSettings.inf in the working folder");
            foreach (string line in lines) Console.WriteLine(line);
            // The installer starts it by a path written with "\", which Mono maps only under MONO_IOMAP: the log goes beside
            // the program itself, in the folder of that path.
            string self = Assembly.GetEntryAssembly().Location.Replace('\\', Path.DirectorySeparatorChar);
            File.WriteAllLines(Path.Combine(Path.GetDirectoryName(self), "CheckUpdates.log"), lines);
        }
    }
}
