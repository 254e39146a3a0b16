/*
 * Runs clCustomConnection.GetUserProfileName against an Authorizations.CSV written into a
 * temporary folder made for each test instance and deleted with it. Any message box the host shows
 * is read and closed by a WinForms timer, so a test never blocks on it. The tests tell three
 * outcomes apart: a listed login returns its profiles with no message, an unlisted login returns
 * an empty list with a message, and a missing file returns null with a message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Custom_Connection;
using Xunit;

namespace CustomConnection.Tests
{
    public class ProfileTests : IDisposable
    {
        readonly string folder = Path.Combine(Path.GetTempPath(), "auth" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// These are the profile names handed to the host. The first test expects the host to
        /// return them in this casing, so "manager" in the file comes back as "Manager".
        /// </summary>
        readonly Dictionary<string, string> profiles = new Dictionary<string, string> { { "Manager", "" }, { "Viewer", "" }, { "Admin", "" } };

        public ProfileTests() { Directory.CreateDirectory(folder); }
        public void Dispose() { Directory.Delete(folder, true); }

        // Calls the host's entry point; any message box it shows is read and closed by a timer.
        List<string> Ask(string login, List<string> shown)
        {
            // A WinForms timer ticks on this thread even while a modal message box runs its own
            // loop, so it can reach the box before the call below returns.
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    // Mono's message box draws its text itself and keeps it in a private field.
                    var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    // On a form without that field, the null-conditional records only the title
                    // followed by an empty text.
                    shown.Add(f.Text + ": " + text?.GetValue(f));
                    f.Close();
                }
            };
            timer.Start();
            // The job path sits in the same folder as the Authorizations.CSV the tests write, and
            // the job file itself is never created.
            try { return clCustomConnection.GetUserProfileName(login, new Dictionary<string, object>(), profiles, Path.Combine(folder, "job.qdv")); }
            finally { timer.Dispose(); }
        }

        [Fact]
        public void ListedLoginGetsItsProfilesIgnoringCaseAndBlanks()
        {
            // "ALICE" matches the first two rows despite the case and the spaces around the
            // fields. The result keeps file order, Manager then Viewer, and bob's row is left out.
            File.WriteAllText(Path.Combine(folder, "Authorizations.CSV"), "Alice;manager\r\n alice ; VIEWER \r\nbob;Admin\r\n");
            var shown = new List<string>();
            Assert.Equal(new[] { "Manager", "Viewer" }, Ask("ALICE", shown));
            Assert.Empty(shown);
        }

        [Fact]
        public void LoginNotListedGetsNoProfileAndAMessage()
        {
            File.WriteAllText(Path.Combine(folder, "Authorizations.CSV"), "bob;Admin\r\n");
            var shown = new List<string>();
            Assert.Empty(Ask("alice", shown));
            Assert.Contains(shown, m => m.Contains("not listed in Authorizations.CSV"));
        }

        [Fact]
        public void MissingFileRefusesTheLogin()
        {
            var shown = new List<string>();
            // Null, not an empty list, is what sets a missing file apart from an unlisted login.
            Assert.Null(Ask("alice", shown));
            Assert.Contains(shown, m => m.Contains("Authorizations.CSV is missing"));
        }
    }
}
