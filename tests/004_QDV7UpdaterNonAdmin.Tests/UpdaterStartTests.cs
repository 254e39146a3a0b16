/*
 * Each test writes a WebDownloaderSettings.inf beside copies of QDV7_Updater_NonAdmin.exe and
 * QdvHost.exe, then starts the updater with the arguments under test. It answers the single window
 * it expects, and only after the process has ended checks the .inf files under "QDV 7" and the
 * lines the process printed. Settings must come before Start and Answer, because the updater reads
 * the file at start. Inf and Shown come last, because Answer returns only after the process has
 * exited and its output has been read.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using Xunit;

namespace QDV7_Updater_NonAdmin.Tests
{
    // Runs the built exe under Mono (the display comes from xvfb-run) in a temporary copy of its folder,
    // finds its windows with xdotool, answers them and ends the process in every case.
    public class UpdaterStartTests : IDisposable
    {
        /// <summary>
        /// The install target "QDV 7" lies under this folder too, so the recursive delete in
        /// Dispose also removes what the updater wrote.
        /// </summary>
        readonly string folder = Path.Combine(Path.GetTempPath(), "upd" + Guid.NewGuid().ToString("N"));
        readonly StringBuilder output = new StringBuilder();
        string ExeDir => Path.Combine(folder, "bin");
        string QdvDir => Path.Combine(folder, "QDV 7");
        Process process;

        public UpdaterStartTests()
        {
            Directory.CreateDirectory(ExeDir);
            // Both executables must be built into the test's own output folder.
            foreach (var exe in new[] { "QDV7_Updater_NonAdmin.exe", "QdvHost.exe" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe), Path.Combine(ExeDir, exe));
        }

        public void Dispose()
        {
            // The process is killed only when a test failed before it ended. The wait of up to 5 s
            // lets it end before its folder is deleted.
            if (process != null && !process.HasExited) { process.Kill(); process.WaitForExit(5000); }
            Directory.Delete(folder, true);
        }

        // The settings file as the web installer writes it; the install path is joined with "\" as it does.
        void Settings(string installWhat, string officialOrBeta, bool withPath = true) =>
            File.WriteAllText(Path.Combine(ExeDir, "WebDownloaderSettings.inf"),
                "ROOT ADDRESS=http://127.0.0.1:8080/Updates/" + officialOrBeta + "_V4/\r\nINSTALL WHAT=" + installWhat +
                "\r\nLANGUAGE=EN\r\nOFFICIAL OR BETA=" + officialOrBeta.ToUpper() + "\r\n" +
                (withPath ? "INSTALL PATH=" + folder + "\\QDV 7\r\n" : "") + "AVOID ELEVATING RIGHTS=TRUE\r\n");

        void Start(string args)
        {
            // The path is quoted so that it reaches mono as a single argument.
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(ExeDir, "QDV7_Updater_NonAdmin.exe") + "\" " + args)
            { UseShellExecute = false, RedirectStandardOutput = true };
            // MONO_IOMAP=all lets Mono resolve paths written with "\", such as the INSTALL PATH
            // that Settings writes.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            process = Process.Start(info);
            // Output lines arrive on a pool thread, so each append holds the same lock that Shown
            // takes. The null that ends the stream adds one empty line.
            process.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
            process.BeginOutputReadLine();
        }

        static string Xdotool(string args)
        {
            using (var p = Process.Start(new ProcessStartInfo("xdotool", args) { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                // Reading all output before WaitForExit keeps a full pipe from stalling xdotool.
                var text = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return text.Trim();
            }
        }

        // Waits for the window with exactly this title, presses Enter in it (its default button) and waits for the exit.
        void Answer(string title)
        {
            string id = "";
            // Up to 150 tries 200 ms apart, about 30 s in all. The loop stops early once a window
            // is found or the process has ended.
            for (int i = 0; i < 150 && id == "" && !process.HasExited; i++)
            {
                // xdotool treats the name as a regular expression. ^ and $ demand the exact title,
                // and parentheses are escaped so titles containing them match literally. When
                // several windows match, the first id is used.
                id = Xdotool("search --name \"^" + title.Replace("(", "\\(").Replace(")", "\\)") + "$\"").Split('\n')[0];
                if (id == "") Thread.Sleep(200);
            }
            Assert.True(id != "", "no window " + title);
            Thread.Sleep(500);
            Xdotool("windowfocus --sync " + id);
            Xdotool("key Return");
            // The timed wait bounds the test at 20 s. The following untimed WaitForExit also waits
            // until the redirected output has been fully delivered to the handler.
            Assert.True(process.WaitForExit(20000), "still running after " + title + " was answered");
            process.WaitForExit();
        }

        string Shown() { lock (output) return output.ToString(); }
        /// <summary>
        /// Trimming makes a trailing line break in the file irrelevant.
        /// </summary>
        string Inf(string name) => File.ReadAllText(Path.Combine(QdvDir, name)).Trim();

        [Fact]
        public void KeywordAndSettingsWriteTheThreeFilesThenShowTheUpdater()
        {
            Settings("SMALLBUSINESS", "Official");
            Start("- CREATEUNIQUEIFFROMCLICKONCESMALLBUSINESS");
            Answer("Updater (stand-in)");
            Assert.Equal("SMALL BUSINESS EDITION", Inf("QDVVersionNew.inf"));
            Assert.Equal("AUTOMATIC_OFFICIAL_ONLY", Inf("QDVUpdateOptions.inf"));
            Assert.Equal("http://127.0.0.1:8080/Updates/", Inf("QDVUpdateAddress.inf"));
            // The updater's write test file must not be left in the install folder.
            Assert.False(File.Exists(Path.Combine(QdvDir, "TestWrite2QDVWeb.txt")));
            var shown = Shown();
            Assert.Contains("createUnique: True", shown);
            Assert.Contains("edition: SMALLBUSINESS", shown);
            Assert.Contains("QDVUpdateAddress.inf: http://127.0.0.1:8080/Updates/", shown);
        }

        [Fact]
        public void SwitchFileGivesTheAddressAndIsDeleted()
        {
            Settings("ENTERPRISE", "Beta");
            var switchFile = Path.Combine(ExeDir, "MustSwitchServerAddress.inf");
            // Only the first line is used, with its spaces trimmed. The file must be gone
            // afterwards. BETA gives AUTOMATIC_OFFICIAL_AND_BETA.
            File.WriteAllText(switchFile, " http://127.0.0.1:9090/Mirror/ \r\nhttp://ignored/\r\n");
            // The keyword is quoted and in mixed case here, and is still expected to be recognised
            // as ENTERPRISE.
            Start("- \"CreateUniqueIfFromClickOnceEnterprise\"");
            Answer("Updater (stand-in)");
            Assert.Equal("http://127.0.0.1:9090/Mirror/", Inf("QDVUpdateAddress.inf"));
            Assert.False(File.Exists(switchFile));
            Assert.Equal("AUTOMATIC_OFFICIAL_AND_BETA", Inf("QDVUpdateOptions.inf"));
            Assert.Contains("edition: ENTERPRISE", Shown());
        }

        [Fact]
        public void WithoutArgumentsTheUpdaterIsShownDirectly()
        {
            Settings("FREE", "Official");
            // With no arguments the updater opens straight away: nothing is unique, the edition is
            // empty, and no "QDV 7" folder is created.
            Start("");
            Answer("Updater (stand-in)");
            var shown = Shown();
            Assert.Contains("createUnique: False", shown);
            Assert.Contains("edition: " + Environment.NewLine, shown);
            Assert.False(Directory.Exists(QdvDir));
        }

        [Fact]
        public void SettingsWithoutInstallPathStopWithAMessage()
        {
            // Without INSTALL PATH the run stops at a message and the updater window never
            // appears.
            Settings("FREE", "Official", withPath: false);
            Start("- CREATEUNIQUEIFFROMCLICKONCEFREE");
            // "No target path found!" is the one message box without a title of its own: it takes the program's name.
            Answer("QDV7_Updater_NonAdmin");
            Assert.DoesNotContain("Updater (stand-in)", Shown());
        }
    }
}
