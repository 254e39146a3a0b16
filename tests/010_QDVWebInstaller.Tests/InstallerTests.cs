/*
 * Files are published before StartServer because the server builds its list only when it starts.
 * The test that needs a broken file deletes it after the start, so the file is still listed. The
 * server's stdout lines double as a request log, which FilePages filters to count file-page
 * fetches. Results are read from the Temp folder, where the installer puts its downloads and its
 * WebDownloaderSettings.inf.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Threading;
using Xunit;

namespace QDVWebInstaller.Tests
{
    // Each test publishes a folder of generated files with the update-server stand-in on the port of the installer's
    // RootAddress, then runs the installer as a user does (its CloseApp ends the process) with TMPDIR pointing at the
    // test's own folder, so the installer's temp folder is the test's and goes with it.
    public class InstallerTests : IDisposable
    {
        /// <summary>
        /// Four folders up from the test's output folder is taken as the root; the installer and
        /// the other programs' build outputs are found under it.
        /// </summary>
        static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."));
        static readonly string Installer = Path.Combine(Root, "010_QDVWebInstaller/src/bin/Debug/QDVWebInstaller.exe");
        readonly string dir = Path.Combine(Path.GetTempPath(), "qdvweb" + Guid.NewGuid().ToString("N"));
        readonly List<Process> started = new List<Process>();
        /// <summary>
        /// Every stdout line of the server: its "Serving" line, then one "METHOD path status" line
        /// for each request.
        /// </summary>
        readonly List<string> requests = new List<string>();
        string Site => Path.Combine(dir, "site");
        string Temp => Path.Combine(dir, "QDVWebInstallerTemp");

        public InstallerTests() { Directory.CreateDirectory(Site); Directory.CreateDirectory(Temp); }

        public void Dispose()
        {
            foreach (var p in started)
            {
                if (!p.HasExited) p.Kill();
                p.WaitForExit(5000);
            }
            Directory.Delete(dir, true);
        }

        byte[] Publish(string path, int size, int seed = 1)
        {
            var bytes = new byte[size];
            // The seed makes the content repeatable, and different seeds keep the published files
            // from being identical.
            new Random(seed).NextBytes(bytes);
            string file = Path.Combine(Site, path);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllBytes(file, bytes);
            return bytes;
        }

        Process Run(string exe, string args, Action<string> line)
        {
            // Standard error is drained but not kept.
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // Mono's temporary path follows TMPDIR, so the installer's QDVWebInstallerTemp lands
            // inside dir.
            psi.EnvironmentVariables["TMPDIR"] = dir;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            var p = new Process { StartInfo = psi };
            p.OutputDataReceived += (s, e) => { if (e.Data != null) line(e.Data); };
            p.Start();
            // Every started process is recorded so that Dispose ends it.
            started.Add(p);
            p.BeginOutputReadLine();
            p.BeginErrorReadLine();
            return p;
        }

        void StartServer()
        {
            // The port comes from the installer's own RootAddress resource, so server and
            // installer agree without any setting.
            var rm = new ResourceManager("QDV_Web_Installer.Resources", Assembly.LoadFrom(Installer));
            int port = new Uri(rm.GetString("RootAddress")).Port;
            var serving = new ManualResetEventSlim();
            Run(Path.Combine(Root, "stubs/UpdateServer/bin/Debug/UpdateServer.exe"), port + " \"" + Site + "\"", l =>
            {
                lock (requests) requests.Add(l);
                // The server prints this line only after its list is built and it is listening;
                // waiting for it keeps the installer from starting too early.
                if (l.StartsWith("Serving")) serving.Set();
            });
            Assert.True(serving.Wait(20000), "the update server did not start");
        }

        /// <summary>
        /// Only GETs of file pages count; the list page is left out.
        /// </summary>
        string[] FilePages() { lock (requests) return requests.Where(r => r.StartsWith("GET ") && r.Contains("/File")).ToArray(); }

        Process RunInstaller() => Run(Installer, "", l => { });

        [Fact]
        public void DownloadsOnePageAndChunkedFilesForThisBitnessThenWritesTheSettings()
        {
            // 3000 bytes fit one page (chunks 0). 2*512000+1234 = 1025234 bytes gives
            // (1025234+511999)/512000 = 3 chunk pages, the last holding 1234 bytes.
            byte[] small = Publish("Bin/small.dll", 3000), big = Publish("Data/big.bin", 2 * 512000 + 1234, 2);
            byte[] lib32 = Publish("Bin/32 bits/lib32.dll", 100, 3), lib64 = Publish("Bin/64 bits/lib64.dll", 100, 4);
            // The bitness decides which of the "32 bits" and "64 bits" files must arrive and which
            // must not.
            bool x64 = Environment.Is64BitProcess; // the installer runs under the same Mono
            // The updater is published at the site root, so the installer downloads it with the
            // other files.
            File.Copy(Path.Combine(Root, "stubs/CheckUpdates/bin/Debug/CheckUpdates.exe"), Path.Combine(Site, "CheckUpdates.exe"));
            StartServer();
            var installer = RunInstaller();
            Assert.True(installer.WaitForExit(90000), "the installer did not end");

            // Downloads land flat in Temp: "Bin/small.dll" becomes Temp/small.dll.
            Assert.Equal(small, File.ReadAllBytes(Path.Combine(Temp, "small.dll")));
            Assert.Equal(big, File.ReadAllBytes(Path.Combine(Temp, "big.bin")));
            Assert.Equal(x64 ? lib64 : lib32, File.ReadAllBytes(Path.Combine(Temp, x64 ? "lib64.dll" : "lib32.dll")));
            Assert.False(File.Exists(Path.Combine(Temp, x64 ? "lib32.dll" : "lib64.dll")));
            string[] inf = File.ReadAllLines(Path.Combine(Temp, "WebDownloaderSettings.inf"));
            // The settings lines other than ROOT ADDRESS and INSTALL PATH, in file order.
            Assert.Equal("INSTALL WHAT=ULTIMATE|LANGUAGE=EN|OFFICIAL OR BETA=OFFICIAL|AVOID ELEVATING RIGHTS=TRUE",
                string.Join("|", inf.Where(l => !l.StartsWith("ROOT") && !l.StartsWith("INSTALL PATH"))));
            Assert.EndsWith("/Official_V4/", inf[0]);
            // The install path is joined with "\".
            Assert.EndsWith(@"\Apps\QDV 7", inf.Single(l => l.StartsWith("INSTALL PATH=")));

            // Last, the downloaded updater runs in the download folder with the edition's arguments and finds the settings there.
            string log = Path.Combine(Temp, "CheckUpdates.log");
            string[] ran = { };
            // Up to 60 checks 500 ms apart; three lines are the start line, the arguments and at
            // least one settings line.
            for (int i = 0; i < 60 && ran.Length < 3; i++)
            {
                Thread.Sleep(500);
                if (File.Exists(log)) ran = File.ReadAllLines(log);
            }
            Assert.True(ran.Length > 2, "the updater did not run in the download folder");
            Assert.Equal("CheckUpdates started in " + Temp, ran[0]);
            Assert.Equal("Arguments: /4 /EN /FORINSTALL", ran[1]);
            Assert.Equal(inf.Select(l => "Settings: " + l), ran.Skip(2));
        }

        [Fact]
        public void FileAlreadyThereWithTheRightChecksumIsNotFetchedAgain()
        {
            byte[] kept = Publish("a.dll", 500), stale = Publish("b.dll", 600, 2);
            StartServer();
            string keptCopy = Path.Combine(Temp, "a.dll"), staleCopy = Path.Combine(Temp, "b.dll");
            File.WriteAllBytes(keptCopy, kept);
            // The old timestamp shows whether a.dll was rewritten. b.dll holds zeros, so its
            // checksum differs and it must be fetched again.
            File.SetLastWriteTimeUtc(keptCopy, new DateTime(2000, 1, 1));
            File.WriteAllBytes(staleCopy, new byte[600]);
            var installer = RunInstaller();
            Assert.True(installer.WaitForExit(60000), "the installer did not end");

            // One file-page request: b.dll only.
            Assert.Single(FilePages());
            Assert.Equal(new DateTime(2000, 1, 1), File.GetLastWriteTimeUtc(keptCopy));
            Assert.Equal(stale, File.ReadAllBytes(staleCopy));
        }

        [Fact]
        public void FilePageWithTheWrongTitleIsRetriedThenReported()
        {
            Publish("gone.dll", 500);
            StartServer();
            // The list still names the file, but its page now answers 404 Not Found.
            File.Delete(Path.Combine(Site, "gone.dll")); // listed, but its page now answers 404 Not Found
            var installer = RunInstaller();
            string box = null;
            for (int i = 0; i < 120 && box == null && !installer.HasExited; i++)
            {
                Thread.Sleep(500);
                box = Xdotool("search --name ^QDVWebInstaller$").Trim();
                if (box == "") box = null;
            }
            Assert.NotNull(box); // the message box, titled with the program's name
            // Seven requests: the first try and six retries.
            Assert.Equal(7, FilePages().Length); // the first try and six retries
            Xdotool("key --window " + box + " Return");
            Assert.True(installer.WaitForExit(20000), "the installer did not end after its message");
            // A failed download leaves no settings file.
            Assert.False(File.Exists(Path.Combine(Temp, "WebDownloaderSettings.inf")));
        }

        static string Xdotool(string args)
        {
            using (var p = Process.Start(new ProcessStartInfo("xdotool", args) { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                // The output is read before WaitForExit so that a full pipe cannot stall xdotool;
                // it is returned untrimmed, and callers trim it.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }
    }
}
