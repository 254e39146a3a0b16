/*
 * A borderless, topmost form that installs one of two product variants in steps, chosen by the
 * QDVorPromoPlus resource setting. It reads its settings from resources and picks an install
 * folder. It then loads an index page in a hidden WebBrowser and queues every listed file whose
 * local copy in the temp folder is missing or fails its SHA-1 check. Each queued file is fetched
 * as a page whose body carries base64 text, either whole or as numbered chunks that are joined at
 * the end. Control loops between DownloadDocument, WebControl_DocumentCompleted and
 * DownloadAFileIfAny, sharing FilesToBeDownloaded, DownloadingIndex, the chunk counters and
 * CounterFailure. When the queue is empty it writes a settings file, starts the downloader
 * executable from the temp folder and ends the application.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;
using System.Diagnostics;
using System;
using System.Security.Cryptography;
using Microsoft.VisualBasic;
using System.ComponentModel;
namespace QDV_Web_Installer
{
    public partial class WebInstaller : System.Windows.Forms.Form
    {
        [DllImport("kernel32.dll", EntryPoint = "GetWindowsDirectoryA", SetLastError = true, CharSet = System.Runtime.InteropServices.CharSet.Ansi, ExactSpelling = true)]
        private static extern long GetWindowsDirectory([MarshalAs(UnmanagedType.VBByRefStr)] ref string lpBuffer, long nSize);

        private System.Windows.Forms.Timer _UpgradeTimer;

        /// <summary>
        /// Watchdog timer. The setter moves the Tick handler from the old timer to the new one, so
        /// any timer assigned here is wired to UpgradeTimer_Tick exactly once.
        /// </summary>
        private System.Windows.Forms.Timer UpgradeTimer
        {
            get
            {
                return _UpgradeTimer;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value_Tick = new EventHandler(UpgradeTimer_Tick);
                System.Windows.Forms.Timer tempUpgradeTimer = _UpgradeTimer;
                if (tempUpgradeTimer != null)
                {
                    tempUpgradeTimer.Tick -= value_Tick;
                }
                _UpgradeTimer = value;
                tempUpgradeTimer = _UpgradeTimer;
                if (tempUpgradeTimer != null)
                {
                    tempUpgradeTimer.Tick += value_Tick;
                }
            }
        }

        private WebBrowser _webcontrol;

        /// <summary>
        /// Hidden browser used for every fetch. Each "webcontrol = new WebBrowser()" in the retry
        /// paths depends on this setter to attach WebControl_DocumentCompleted to the new instance.
        /// Assigning null detaches the handler from the old one.
        /// </summary>
        private WebBrowser webcontrol
        {
            get
            {
                return _webcontrol;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                WebBrowserDocumentCompletedEventHandler value_DocumentCompleted = new WebBrowserDocumentCompletedEventHandler(WebControl_DocumentCompleted);
                WebBrowser tempwebcontrol = _webcontrol;
                if (tempwebcontrol != null)
                {
                    tempwebcontrol.DocumentCompleted -= value_DocumentCompleted;
                }
                _webcontrol = value;
                tempwebcontrol = _webcontrol;
                if (tempwebcontrol != null)
                {
                    tempwebcontrol.DocumentCompleted += value_DocumentCompleted;
                }
            }
        }

        /// <summary>
        /// Checked at the start of most steps, which call CloseApp when it is set.
        /// </summary>
        private bool MustCancel;
        /// <summary>
        /// Queue of raw pipe-separated index lines still to fetch, grown by AppendToDownload.
        /// Appending "|DOWNLOADED" adds a seventh field, and DownloadAFileIfAny only handles
        /// records with exactly six fields, so the extra field marks a record as done.
        /// </summary>
        private string[] FilesToBeDownloaded;
        /// <summary>
        /// Title the next page must carry. It starts as the index title; ProceedWithSplitFile
        /// replaces it with a chunk title, after which the index branch of
        /// WebControl_DocumentCompleted can no longer match.
        /// </summary>
        private string TitleShouldBe;
        /// <summary>
        /// Lines of the index page body, one record per line.
        /// </summary>
        private string[] RemoteFileList;
        private string ApplicationInstallPath;
        private string ApplicationTempPath;
        /// <summary>
        /// Set once every queued record has been handled, so CheckFilesToBeDownloaded does not
        /// start another download pass.
        /// </summary>
        private bool ProcessingEnd;
        /// <summary>
        /// Position in FilesToBeDownloaded of the record being fetched.
        /// WebControl_DocumentCompleted uses it to find which record the arriving page belongs to.
        /// </summary>
        private int DownloadingIndex;
        /// <summary>
        /// Chunk being fetched, where 0 means an unsplit file. Together with MaxNumberOfChunks it
        /// tells WebControl_DocumentCompleted whether the arriving chunk is the last one.
        /// </summary>
        private int ChunkNumberIndex;
        private int MaxNumberOfChunks;
        private string RootAddress, InstallWhere, InstallWhat, OfficialOrBeta, QDVorPromoPlus;
        private string TitleToDisplay;
        /// <summary>
        /// Number of retries used. A retry is allowed while the value is 5 or less, so values 0
        /// through 5 give six retries before the fatal message. It is reset to 0 after each page is
        /// saved successfully.
        /// </summary>
        private int CounterFailure;
        /// <summary>
        /// True only for the default per-user install location. It is written to the settings file
        /// read by the downloader.
        /// </summary>
        private bool AvoidElevatingRights = false;
        /// <summary>
        /// Sets field defaults from the trimmed resource strings before the designer controls
        /// exist. Load later replaces the temp path according to the variant.
        /// </summary>
        public WebInstaller()
        {
            Load += WebInstaller_Load;
            // This call is required by the Windows Form Designer.
            UpgradeTimer = new System.Windows.Forms.Timer();
            webcontrol = null;
            MustCancel = false;
            FilesToBeDownloaded = null;
            TitleShouldBe = "";
            ApplicationInstallPath = "";
            ApplicationTempPath = Path.GetTempPath() + "QDVWebInstallerTemp\\";
            ProcessingEnd = false;
            DownloadingIndex = 0;
            ChunkNumberIndex = 0;
            MaxNumberOfChunks = 0;
            RootAddress = QDV_Web_Installer.My.Resources.Resources.RootAddress.Trim();
            InstallWhere = QDV_Web_Installer.My.Resources.Resources.InstallWhere.Trim();
            InstallWhat = QDV_Web_Installer.My.Resources.Resources.InstallWhat.Trim();
            OfficialOrBeta = QDV_Web_Installer.My.Resources.Resources.OfficialOrBeta.Trim();
            QDVorPromoPlus = QDV_Web_Installer.My.Resources.Resources.QDVorProMoPlus.Trim();
            TitleToDisplay = "";
            CounterFailure = 0;

            InitializeComponent();
        }

        /// <summary>
        /// Enables the watchdog before navigating, so a page that never completes ends the
        /// application once the interval set in Timer1_Tick has passed. The result arrives later,
        /// asynchronously, in WebControl_DocumentCompleted.
        /// </summary>
        internal void DownloadDocument(string Root, string Address)
        {
            if (MustCancel)
            {
                CloseApp();
            }

            UpgradeTimer.Enabled = true;
            webcontrol.Navigate(Root + Address);
        }

        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]

        internal static void CloseApp()
        {
            try
            {
                ProjectData.EndApp();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Watchdog expiry: no page finished within the interval. It disables itself first so it
        /// cannot fire again, then stops and disposes the browser and ends the application.
        /// </summary>
        private void UpgradeTimer_Tick(object sender, EventArgs e)
        {
            UpgradeTimer.Enabled = false;
            if (MustCancel)
            {
                CloseApp();
            }

            if (!Information.IsNothing(webcontrol))
            {
                webcontrol.Stop();
                webcontrol.Dispose();
            }

            webcontrol = null;
            CloseApp();
        }

        /// <summary>
        /// Handles every finished page, either the index or a file page. It saves the page and
        /// advances the queue, or retries, or gives up with a message.
        /// </summary>
        private void WebControl_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            if (MustCancel)
            {
                CloseApp();
            }

            // Ignores completion events that arrive while the browser is still busy or loading, so
            // each page is handled only once it is fully loaded.
            if (!(webcontrol.IsBusy | webcontrol.ReadyState == WebBrowserReadyState.Loading))
            {
                UpgradeTimer.Enabled = false;
                string documentTitle = webcontrol.Document.Title;
                string[] remoteTable = null;
                // remoteTable stays null while the index is being fetched, because nothing is
                // queued yet. The failure path below relies on this to tell an index retry from a
                // file retry.
                if (!Information.IsNothing(FilesToBeDownloaded))
                {
                    remoteTable = Strings.Split(FilesToBeDownloaded[DownloadingIndex], "|");
                }

                // Accepts the index only when the page title equals TitleShouldBe and
                // TitleShouldBe is the index title for the configured variant.
                if (Operators.CompareString(documentTitle, TitleShouldBe, false) == 0 & (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0 & Operators.CompareString(TitleShouldBe, "Installer_QDV7", false) == 0 |
 Operators.CompareString(QDVorPromoPlus, "PROMO+", false) == 0 & Operators.CompareString(TitleShouldBe, "Installer_PROMOPLUS", false) == 0))
                {
                    // Each line of the body text becomes one index record.
                    // CheckFilesToBeDownloaded then filters these records and queues them.
                    RemoteFileList = Strings.Split(webcontrol.Document.Body.InnerText, "\n");
                    Label1.Text = QDV_Web_Installer.My.Resources.Resources.ConnectionDone;
                    CheckFilesToBeDownloaded();
                }
                else
                {
                    string partName="";
                    try
                    {
                        // Probe: this throws when remoteTable is null (the index arrived with the
                        // wrong title) or the record has fewer than two fields. The catch treats
                        // both cases as a failed fetch.
                        var test = remoteTable[1];
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        Label1.Text = QDV_Web_Installer.My.Resources.Resources.FailWhileClosing;
                        // Up to six retries. Each retry waits 2 seconds while still pumping
                        // messages and then uses a fresh browser.
                        if (CounterFailure <= 5)
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Retrying + " " + CounterFailure.ToString();
                            CounterFailure += 1;
                            waitms(2000);
                            // A non-null remoteTable means a file page failed, so the queue is
                            // resumed. Otherwise the index page itself is requested again.
                            if (!Information.IsNothing(remoteTable))
                            {
                                if (!Information.IsNothing(webcontrol))
                                {
                                    webcontrol.Dispose();
                                }
                                webcontrol = new WebBrowser();
                                DownloadAFileIfAny();
                                ProjectData.ClearProjectError();
                                return;

                            }
                            else
                            {
                                // The list page itself: it is asked for again.
                                if (!Information.IsNothing(webcontrol))
                                {
                                    webcontrol.Dispose();
                                }
                                webcontrol = new WebBrowser();
                                DownloadDocument(RootAddress, "updateWebInstaller.htm");
                                ProjectData.ClearProjectError();
                                return;
                            }
                        }
                        // Retries are used up: the user is told and the application ends.
                        Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ConnectionTimeOut, MsgBoxStyle.Critical, null);
                        if (!Information.IsNothing(webcontrol))
                        {
                            webcontrol.Dispose();
                        }

                        CloseApp();
                        ProjectData.ClearProjectError();
                    }


                    partName = "";
                    // Suffix shared by the page title and the temp file names. For example, chunk
                    // 3 gives "_3", and an unsplit file gives an empty suffix.
                    if (ChunkNumberIndex <= 0)
                    {
                        partName = "";
                    }
                    else
                    {
                        partName = "_" + Strings.Format(ChunkNumberIndex, "0");
                    }

                    // The expected title is the file-page prefix followed by remoteTable[1] and
                    // the suffix. For example, a remote path P at chunk 2 must arrive titled with
                    // P followed by "_2".
                    if (Operators.CompareString(webcontrol.Document.Title, "Update_QDV7_File:" + remoteTable[1] + partName, false) == 0)
                    {
                        // The chunk counters are saved and then cleared, so the next
                        // DownloadAFileIfAny pass starts fresh. The saved values decide below
                        // whether this was the last chunk.
                        int savedChunkNumberIndex = ChunkNumberIndex;
                        ChunkNumberIndex = 0;
                        int savedMaxNumberOfChunks = MaxNumberOfChunks;
                        MaxNumberOfChunks = 0;
                        string content = "";
                        // Reads the whole raw page stream and decodes it as ASCII text.
                        MemoryStream strmDocument = (MemoryStream)webcontrol.DocumentStream;
                        byte[] documentBytes = new byte[strmDocument.Length];
                        strmDocument.Read(documentBytes, 0, (int)strmDocument.Length);
                        content = System.Text.Encoding.ASCII.GetString(documentBytes);
                        // InStr is 1-based, so starting at the match position plus 8 skips the
                        // 6-character "<body>" tag and the two characters after it. For example, a
                        // tag at position 10 makes the text start at position 18.
                        content = Strings.Mid(content, checked(Strings.InStr(content, "<body>") + 8));
                        // Drops the last 33 characters of the page, leaving only the base64
                        // payload text.
                        content = Strings.Left(content, Strings.Len(content) - 33);

                        // Makes sure the temp folder exists. A failure here goes through the same
                        // retry-or-abort pattern as the other steps.
                        string folderRoot = "";
                        try
                        {
                            folderRoot = ApplicationTempPath;
                            if (!Directory.Exists(ApplicationTempPath))
                            {
                                Directory.CreateDirectory(ApplicationTempPath);
                            }
                        }
                        catch (Exception ex)
                        {
                            ProjectData.SetProjectError(ex);
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.CannotCreateTempDir;
                            if (CounterFailure <= 5)
                            {
                                Label1.Text = QDV_Web_Installer.My.Resources.Resources.Retrying + " " + CounterFailure.ToString();
                                CounterFailure += 1;
                                if (!Information.IsNothing(webcontrol))
                                {
                                    webcontrol.Dispose();
                                }
                                waitms(2000);
                                webcontrol = new WebBrowser();
                                DownloadAFileIfAny();
                                ProjectData.ClearProjectError();
                                return;
                            }

                            Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.CannotCreateDir + folderRoot, MsgBoxStyle.Critical, null);
                            if (!Information.IsNothing(webcontrol))
                            {
                                webcontrol.Dispose();
                            }

                            CloseApp();
                            ProjectData.ClearProjectError();
                        }

                        // Stores the payload text as <field0><suffix>.e64 in the temp folder,
                        // overwriting any earlier copy.
                        StreamWriter sw = new StreamWriter(ApplicationTempPath + remoteTable[0] + partName + ".e64", false);
                        sw.Write(content);
                        sw.Close();
                        // Chunk branch: the text is decoded into <field0>_N.chunk instead of the
                        // final file.
                        if (Operators.CompareString(partName, "", false) != 0)
                        {
                            try
                            {
                                CreateFileFromHTML(ApplicationTempPath + remoteTable[0] + partName + ".e64", ApplicationTempPath + remoteTable[0] + partName + ".chunk");
                            }
                            catch (Exception ex)
                            {
                                ProjectData.SetProjectError(ex);
                                Label1.Text = QDV_Web_Installer.My.Resources.Resources.CannotCreatePage;
                                if (CounterFailure <= 5)
                                {
                                    Label1.Text = QDV_Web_Installer.My.Resources.Resources.Retrying + " " + CounterFailure.ToString();
                                    CounterFailure += 1;
                                    if (!Information.IsNothing(webcontrol))
                                    {
                                        webcontrol.Dispose();
                                    }
                                    waitms(2000);
                                    webcontrol = new WebBrowser();
                                    DownloadAFileIfAny();
                                    ProjectData.ClearProjectError();
                                    return;
                                }

                                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.CannotCreatePage + " " + remoteTable[0] + partName + ".e64.e64!", MsgBoxStyle.Critical, null);
                                if (!Information.IsNothing(webcontrol))
                                {
                                    webcontrol.Dispose();
                                }

                                CloseApp();
                                ProjectData.ClearProjectError();
                            }

                            // When the arriving chunk number equals the chunk count, all chunks
                            // 1..N are concatenated into the file named by the last segment of
                            // remoteTable[1]. The record is then marked done, unless it already
                            // has more than six fields.
                            if (savedMaxNumberOfChunks == savedChunkNumberIndex)
                            {
                                ReassembleFiles(ApplicationTempPath + GetFilePart(remoteTable[1]), ApplicationTempPath + remoteTable[0], savedChunkNumberIndex);
                                if (remoteTable.Length <= 6)
                                {
                                    FilesToBeDownloaded[DownloadingIndex] = FilesToBeDownloaded[DownloadingIndex] + "|DOWNLOADED";
                                }
                            }
                        }
                        else
                        {
                            // Unsplit branch: the text is decoded straight into the final file
                            // name in the temp folder.
                            try
                            {
                                CreateFileFromHTML(ApplicationTempPath + remoteTable[0] + ".e64", ApplicationTempPath + GetFilePart(remoteTable[1]));
                            }
                            catch (Exception ex)
                            {
                                ProjectData.SetProjectError(ex);
                                Label1.Text = QDV_Web_Installer.My.Resources.Resources.CannotCreatePage;
                                if (CounterFailure <= 5)
                                {
                                    Label1.Text = QDV_Web_Installer.My.Resources.Resources.Retrying + " " + CounterFailure.ToString();
                                    CounterFailure += 1;
                                    if (!Information.IsNothing(webcontrol))
                                    {
                                        webcontrol.Dispose();
                                    }
                                    waitms(2000);
                                    webcontrol = new WebBrowser();
                                    DownloadAFileIfAny();
                                    ProjectData.ClearProjectError();
                                    return;
                                }

                                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.CannotCreatePage + " " + remoteTable[0] + ".e64", MsgBoxStyle.Critical, null);
                                if (!Information.IsNothing(webcontrol))
                                {
                                    webcontrol.Dispose();
                                }

                                CloseApp();
                                ProjectData.ClearProjectError();
                            }

                            if (remoteTable.Length <= 6)
                            {
                                FilesToBeDownloaded[DownloadingIndex] = FilesToBeDownloaded[DownloadingIndex] + "|DOWNLOADED";
                            }
                        }

                        // A page was saved, so the retry budget is restored and the next queued
                        // record is started.
                        CounterFailure = 0;
                        DownloadAFileIfAny();
                    }
                    else
                    {
                        // The page title did not match the expected file title, so the same record
                        // is fetched again, up to the retry limit.
                        Label1.Text = QDV_Web_Installer.My.Resources.Resources.DownloadFailTitle;
                        if (CounterFailure <= 5)
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Retrying + " " + CounterFailure.ToString();
                            CounterFailure += 1;
                            if (!Information.IsNothing(webcontrol))
                            {
                                webcontrol.Dispose();
                            }
                            waitms(2000);
                            webcontrol = new WebBrowser();
                            DownloadAFileIfAny();
                            return;
                        }

                        Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.CannotFindRemoteFile + " " + webcontrol.Url.ToString(), MsgBoxStyle.Critical, null);
                        if (!Information.IsNothing(webcontrol))
                        {
                            webcontrol.Dispose();
                        }

                        CloseApp();
                    }
                }
            }
        }

        /// <summary>
        /// Returns the parent of the system directory, keeping its trailing backslash. For example,
        /// C:\Windows\System32 gives "C:\Windows\". It returns an empty string when the path has no
        /// backslash.
        /// </summary>
        public string GetTheWindowsDirectory()
        {
            string sWDir = Environment.SystemDirectory;
            for (int intI = Strings.Len(sWDir); intI >= 1; intI += -1)
            {
                if (Operators.CompareString(Strings.Mid(sWDir, intI, 1), @"\", false) == 0)
                {
                    return Strings.Left(sWDir, intI);
                }
            }

            return "";
        }

        /// <summary>
        /// Startup sequence, run once after the form loads (it disables its own timer first). It
        /// validates settings, chooses the install path, builds the server root and requests the
        /// index page.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
        private void Timer1_Tick(object sender, EventArgs e)
        {
            Timer1.Enabled = false;
            if (Debugger.IsAttached)
            {
                //Use under visual studio to debug
                OfficialOrBeta = "BETA";
                InstallWhat = "ULTIMATE";
                RootAddress =       "http://localhost/PublishProMoPlus/";
                InstallWhere = "USER_PROFILE";
                QDVorPromoPlus = "PROMO+";
            }

            // Ends up to ten running downloader processes with the variant's name, pausing 2
            // seconds after each. Any exception, such as one from a process that has already
            // exited, stops the loop and is ignored.
            string InstallerName = "CheckUpdates";
            if (Operators.CompareString(QDVorPromoPlus, "PROMO+", false) == 0)
            {
                InstallerName = "CheckUpdatesPM";
            }

            Process[] Localp = Process.GetProcessesByName(InstallerName);
            try
            {
                int i = 0;
                foreach (Process proc in Localp)
                {
                    i += 1;
                    if (i > 10)
                    {
                        break;
                    }

                    proc.Kill();
                    Thread.Sleep(2000);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }

            Application.DoEvents();
            // Any setting that still holds its template marker text aborts the run with a message.
            if (Strings.InStr(RootAddress, "THIS_IS_THE_ROOT_ADDRESS_TO_BE_CUSTOMIZED") != 0)
            {
                // Shouldn't happen. Should  be customized by QDV 7
                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ApplicationNotCustomized, MsgBoxStyle.Critical, "");
                ProjectData.EndApp();
                return;
            }

            if (Strings.InStr(InstallWhere, "THIS_IS_THE_INSTALL_WHERE") != 0)
            {
                // Shouldn't happen. Should  be customized by QDV 7
                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ApplicationNotCustomized, MsgBoxStyle.Critical, "");
                ProjectData.EndApp();
                return;
            }

            if (Strings.InStr(InstallWhat, "THIS_IS_THE_INSTALL_WHAT") != 0)
            {
                // Shouldn't happen. Should  be customized by QDV 7
                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ApplicationNotCustomized, MsgBoxStyle.Critical, "");
                ProjectData.EndApp();
                return;
            }

            if (Strings.InStr(OfficialOrBeta, "THIS_IS_THE_OFFICIAL_OR_BETA") != 0)
            {
                // Shouldn't happen. Should  be customized by QDV 7
                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ApplicationNotCustomized, MsgBoxStyle.Critical, "");
                ProjectData.EndApp();
                return;
            }

            if (Strings.InStr(QDVorPromoPlus, "QDV_OR_PROMO+") != 0)
            {
                // Shouldn't happen. Should  be customized by QDV 7
                Interaction.MsgBox(QDV_Web_Installer.My.Resources.Resources.ApplicationNotCustomized, MsgBoxStyle.Critical, "");
                ProjectData.EndApp();
                return;
            }

            // Ensures a trailing slash, so the folder and page names appended later form valid
            // paths.
            RootAddress = RootAddress.Trim();
            if (!RootAddress.EndsWith(@"/"))
            {
                RootAddress = RootAddress.Trim() + @"/";
            }

            string SFullName = "";
            if (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0)
            {
                SFullName = "QDV 7";
            }
            else
            {
                SFullName = "ProMoPlus";
            }

            // The install location comes from InstallWhere. A user-picked folder or Program Files
            // keeps rights elevation allowed. Any other value installs under
            // LocalApplicationData\Apps and sets AvoidElevatingRights.
            string where = InstallWhere.Trim();
            switch (where ?? "")
            {
                case "LET_USER_CHOOSE":
                    {
                        var myfolderPicker = new FolderBrowserDialog();
                        myfolderPicker.Description = "Select destination folder";
                        myfolderPicker.RootFolder = Environment.SpecialFolder.ProgramFiles;

                        // two editing features are available: Choose the top location for the dialog.
                        myfolderPicker.ShowNewFolderButton = true;             // Indicate whether the New Folder button appears in the folder browsing dialog box.

                        // Cancelling the folder dialog, or declining the confirmation, ends the
                        // application without installing.
                        DialogResult res = myfolderPicker.ShowDialog();
                        string path = "";
                        if (res == System.Windows.Forms.DialogResult.OK)
                        {
                            path = myfolderPicker.SelectedPath;
                            ApplicationInstallPath = path + @"\" + SFullName;
                            if (Interaction.MsgBox(string.Format("QDV 7 is about to be installed in {0}", ApplicationInstallPath) + "\r\n\r\nPlease confirm.", MsgBoxStyle.Question | MsgBoxStyle.YesNo, "Install QDV 7?") != MsgBoxResult.Yes)
                            {
                                ProjectData.EndApp();
                                return;
                            }
                        }
                        else
                        {
                            ProjectData.EndApp();
                            return;
                        }

                        AvoidElevatingRights = false;
                        break;
                    }
                case "PROGRAM_FILES":
                    {
                        string pf = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles).Trim();
                        ApplicationInstallPath = pf + @"\" + SFullName;
                        AvoidElevatingRights = false;
                        break;
                    }
                default:
                    {
                        string up = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData).Trim();
                        up = up + @"\Apps\" + SFullName;
                        ApplicationInstallPath = up;
                        AvoidElevatingRights = true;
                        break;
                    }
            }

            // Shows which edition is being fetched. An unrecognised InstallWhat falls to the
            // default label, which matches the default /4 argument in RunFullDownloader.
            if (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0)
            {
                string what = InstallWhat.Trim();
                switch (what ?? "")
                {
                    case "FREE":
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Downloading + " QDV 7 FREE EDITION";
                            break;
                        }

                    case "SMALLBUSINESS":
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Downloading + " QDV 7 SMALL BUSINESS EDITION";
                            break;
                        }

                    case "ENTERPRISE":
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Downloading + " QDV 7 ENTERPRISE EDITION";
                            break;
                        }

                    default:
                        {
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.Downloading + " QDV 7 ULTIMATE EDITION";
                            break;
                        }
                }
            }
            else
            {
                Label1.Text = QDV_Web_Installer.My.Resources.Resources.Downloading + " PROMO+";
            }

            // Only the exact value "BETA" selects the beta folder; any other value selects the
            // official folder. The extended RootAddress is used for every later download and is
            // also written to the settings file.
            string Official = OfficialOrBeta.Trim();
            if (Operators.CompareString(Official, "BETA", false) == 0)
            {
                Label1.Text = Label1.Text + " BETA";
                // Beta version
                RootAddress = RootAddress + @"Beta_V4/";
            }
            else
            {
                // Official 
                RootAddress = RootAddress + @"Official_V4/";
            }

            Application.DoEvents();
            Label1.Text = QDV_Web_Installer.My.Resources.Resources.QDV7ContactingServer;
            // Assigned through the property so the completion handler gets attached.
            webcontrol = new WebBrowser();
            if (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0)
            {
                TitleShouldBe = "Installer_QDV7";
            }
            else
            {
                TitleShouldBe = "Installer_PROMOPLUS";
            }

            // Watchdog interval of 120000 ms (2 minutes). DownloadDocument re-enables the timer
            // for each navigation, so the limit applies to each page separately.
            UpgradeTimer.Enabled = false;
            UpgradeTimer.Interval = 120000; // 2 minutes
            DownloadDocument(RootAddress, "updateWebInstaller.htm");
        }

        /// <summary>
        /// Shows the logo and sets the temp folder for the configured variant. Every value other
        /// than "QDV" is treated as the second variant. It then starts Timer1, so the long startup
        /// runs only after the form is shown.
        /// </summary>
        private void WebInstaller_Load(object sender, EventArgs e)
        {
            Label1.Text = QDV_Web_Installer.My.Resources.Resources.InstallerIsCheckingSystem;
            if (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0)
            {
                PictureBox1.Visible = true;
                PictureBox2.Visible = false;
                ApplicationTempPath = Path.GetTempPath() + "QDVWebInstallerTemp\\";
            }
            else
            {
                PictureBox2.Visible = true;
                PictureBox1.Visible = false;
                ApplicationTempPath = Path.GetTempPath() + "ProMoPlusWebInstallerTemp\\";
            }

            Timer1.Enabled = true;
        }

        /// <summary>
        /// Returns the trimmed text after the last backslash. For example, "bin\64 bits\lib.dll"
        /// gives "lib.dll". A path with no backslash is returned whole, trimmed.
        /// </summary>
        private string GetFilePart(string SourceFile)
        {
            string SFileReturn = SourceFile.Trim();
            if (Strings.InStrRev(SFileReturn, @"\") > 0)
            {
                SFileReturn = Strings.Mid(SFileReturn, checked(Strings.InStrRev(SFileReturn, @"\") + 1)).Trim();
            }

            return SFileReturn;
        }

        /// <summary>
        /// Builds the download queue from RemoteFileList. A line is kept when it is not blank and
        /// fits the process bitness. It is queued when its file is missing from the temp folder or
        /// fails the checksum.
        /// </summary>
        private void CheckFilesToBeDownloaded()
        {
            if (MustCancel)
            {
                CloseApp();
            }

            // 32 - 64 bits selector
            bool is64Bits = false;
            // Checks the pointer size of the running process, so a 32-bit process on a 64-bit OS
            // counts as 32-bit.
            if (System.IntPtr.Size == 8)
            {
                is64Bits = true;
            }
            else
            {
                is64Bits = false;
            }

            int loopTo = RemoteFileList.Length - 1;
            for (int i = 0; i <= loopTo; i++)
            {
                if (Operators.CompareString(RemoteFileList[i].Trim(), "", false) != 0)
                {
                    bool OkInstall = true;
                    // детектор версий 32 и 64 бит
                    if (Strings.InStr(RemoteFileList[i], @"\32 bits\") > 0 & is64Bits)
                    {
                        OkInstall = false;
                        // Should be 64
                    }
                    else if (Strings.InStr(RemoteFileList[i], @"\64 bits\") > 0 & !is64Bits)
                    {
                        OkInstall = false;
                        // Should be 32
                    }

                    if (OkInstall)
                    {
                        // Field 1 is the remote path, whose last segment is the local file name.
                        // Field 2 is the expected SHA-1 in hex.
                        string[] firstCut = Strings.Split(RemoteFileList[i], "|");
                        string FullRemoteFile = GetFilePart(firstCut[1]);
                        if (File.Exists(ApplicationTempPath + FullRemoteFile))
                        {
                            // Check if the local copy match the remote copy, and if true, skip
                            string Checksum = firstCut[2].Trim().ToUpper();
                            string Checksumreturn = GetChecksum(ApplicationTempPath + FullRemoteFile);
                            // Case-insensitive comparison, because GetChecksum returns uppercase
                            // hex. On a mismatch the stale file is deleted (errors are ignored)
                            // and the line is queued again.
                            if (Operators.CompareString(Checksumreturn.Trim().ToUpper(), Checksum, false) != 0 | Operators.CompareString(Checksumreturn, "", false) == 0)
                            {
                                try
                                {
                                    File.Delete(ApplicationTempPath + FullRemoteFile);
                                }
                                catch (Exception ex)
                                {
                                    ProjectData.SetProjectError(ex);
                                    ProjectData.ClearProjectError();
                                }

                                AppendToDownload(i);
                            }
                        }
                        else
                        {
                            AppendToDownload(i);
                        }
                    }
                }
            }

            // Stops a new download pass from starting once processing has already finished.
            if (!ProcessingEnd)
                DownloadAFileIfAny();
        }

        /// <summary>
        /// SHA-1 of the whole file as 40 uppercase hex characters without dashes. It throws if the
        /// file cannot be opened; callers check that the file exists first.
        /// </summary>
        private string GetChecksum(string FileName)
        {
            using (var fs = File.OpenRead(FileName))
            {
                var sha = new SHA1Managed();
                return BitConverter.ToString(sha.ComputeHash(fs)).Replace("-", string.Empty);
            }
        }

        /// <summary>
        /// Appends the raw index line to the queue, growing the array by one slot and keeping the
        /// existing entries in order.
        /// </summary>
        private void AppendToDownload(int IndexInRemote)
        {
            if (MustCancel)
                CloseApp();

            if (Information.IsNothing(FilesToBeDownloaded))
            {
                FilesToBeDownloaded = new string[1];
                FilesToBeDownloaded[0] = RemoteFileList[IndexInRemote];
            }
            else
            {
                FilesToBeDownloaded = (string[])Utils.CopyArray(FilesToBeDownloaded, new string[FilesToBeDownloaded.Length + 1]);
                FilesToBeDownloaded[FilesToBeDownloaded.Length - 1] = RemoteFileList[IndexInRemote];
            }
        }

        /// <summary>
        /// Scans the queue from the start on every call and starts the first record that still
        /// needs a fetch. It returns as soon as a navigation is under way; the next call comes from
        /// WebControl_DocumentCompleted.
        /// </summary>
        private void DownloadAFileIfAny()
        {
            if (MustCancel)
                CloseApp();

            // Nothing is queued, so everything is already present locally: the downloader is
            // started and the application ends.
            if (Information.IsNothing(FilesToBeDownloaded))
            {
                RunFullDownloader();
                CloseApp();
            }

            int I;
            int loopTo = FilesToBeDownloaded.Length - 1;
            for (I = 0; I <= loopTo; I++)
            {
                string[] splitRecord = Strings.Split(FilesToBeDownloaded[I], "|");
                // Only six-field records are pending. Records marked with "|DOWNLOADED" have seven
                // fields and are skipped.
                if (splitRecord.Length == 6)
                {
                    bool OkSaved = false;
                    string TempFullName = "";
                    // A <field0>.tmp file whose checksum equals field 5 counts as already saved,
                    // and the record is skipped. The comparison is case-sensitive.
                    if (File.Exists(ApplicationTempPath + splitRecord[0] + ".tmp"))
                    {
                        // Check if the local copy match the remote copy, and if true, skip
                        string checksumLocalFile = GetChecksum(ApplicationTempPath + splitRecord[0] + ".tmp");
                        string CheckSumRemoteFile = splitRecord[5];
                        if (Operators.CompareString(checksumLocalFile, CheckSumRemoteFile, false) == 0)
                        {
                            OkSaved = true;
                        }
                    }

                    if (!OkSaved)
                    {
                        TempFullName = GetFilePart(splitRecord[1]);
                        // A nonzero field 3 gives the chunk count, and the file is fetched as
                        // numbered pages. Zero means a single page.
                        if (Conversions.ToInteger(splitRecord[3]) != 0)
                        {
                            DownloadingIndex = I;
                            // True means a page request was started, so control must return and
                            // wait for the completion event. False moves on to the next record.
                            if (ProceedWithSplitFile(splitRecord, I, Conversions.ToInteger(splitRecord[3]), TempFullName))
                                return;
                        }
                        else
                        {
                            // это файл который находится вне правила о больших файлов
                            Label1.Text = QDV_Web_Installer.My.Resources.Resources.DownloadingComponent + " " + TempFullName;
                            DownloadingIndex = I;
                            ChunkNumberIndex = 0;
                            MaxNumberOfChunks = 0;
                            if (ProceedWithNormalFile(splitRecord, I))
                                return;
                        }
                    }
                }
            }
            // We are done file by file
            ProcessingEnd = true;
            RemoteFileList = null;
            FilesToBeDownloaded = null;
            RunFullDownloader();
            CloseApp();
        }

        /// <summary>
        /// Hands over to the downloader executable in the temp folder. It first ends any running
        /// copies, then passes the edition and language as arguments and the remaining settings
        /// through a file.
        /// </summary>
        private void RunFullDownloader()
        {
            Label1.Text = QDV_Web_Installer.My.Resources.Resources.StartingDownloader;
            Application.DoEvents();
            string InstallerName = "CheckUpdates";
            if (Operators.CompareString(QDVorPromoPlus, "PROMO+", false) == 0)
            {
                InstallerName = "CheckUpdatesPM";
            }

            Process[] Localp = Process.GetProcessesByName(InstallerName);
            try
            {
                int i = 0;
                foreach (Process proc in Localp)
                {
                    i += 1;
                    if (i > 10)
                    {
                        break;
                    }

                    proc.Kill();
                    Thread.Sleep(2000);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }

            var MyProcess = new Process();
            MyProcess.StartInfo.FileName = ApplicationTempPath + InstallerName + @".exe";
            // Parameters
            string para = Thread.CurrentThread.CurrentUICulture.ToString();
            para = Strings.Left(para + "EN", 2);
            para = para.ToUpper().Trim();
            // Edition switch: /1 to /4 for the editions of the "QDV" variant, with unknown values
            // mapped to /4, and /9 for the other variant.
            if (Operators.CompareString(QDVorPromoPlus, "QDV", false) == 0)
            {
                string what = InstallWhat.Trim();
                switch (what ?? "")
                {
                    case "FREE":
                        {
                            MyProcess.StartInfo.Arguments = "/1" + " /" + para + @" /FORINSTALL";
                            break;
                        }

                    case "SMALLBUSINESS":
                        {
                            MyProcess.StartInfo.Arguments = "/2" + " /" + para + @" /FORINSTALL";
                            break;
                        }

                    case "ENTERPRISE":
                        {
                            MyProcess.StartInfo.Arguments = "/3" + " /" + para + @" /FORINSTALL";
                            break;
                        }

                    default:
                        {
                            MyProcess.StartInfo.Arguments = "/4" + " /" + para + @" /FORINSTALL";
                            break;
                        }
                }
            }
            else
            {
                MyProcess.StartInfo.Arguments = "/9" + " /" + para + @" /FORINSTALL";
            }

            // /FORINSTALL is used only to avoid software to ask for confirmation

            // Also write information in a file
            var mysw = new StreamWriter(ApplicationTempPath + "WebDownloaderSettings.inf", false);
            mysw.WriteLine("ROOT ADDRESS=" + RootAddress.Trim());
            mysw.WriteLine("INSTALL WHAT=" + InstallWhat.ToUpper().Trim());
            mysw.WriteLine("LANGUAGE=" + para.ToUpper().Trim());
            mysw.WriteLine("OFFICIAL OR BETA=" + OfficialOrBeta.ToUpper().Trim());
            mysw.WriteLine("INSTALL PATH=" + ApplicationInstallPath.Trim());
            if (!AvoidElevatingRights)
            {
                mysw.WriteLine("AVOID ELEVATING RIGHTS=FALSE");
            }
            else
            {
                mysw.WriteLine("AVOID ELEVATING RIGHTS=TRUE");
            }

            mysw.Close();
            // The working directory is the temp folder without its trailing backslash.
            MyProcess.StartInfo.WorkingDirectory = ApplicationTempPath.TrimEnd('\\');
            MyProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
            MyProcess.Start();
        }

        /// <summary>
        /// Returns true after starting a fetch of &lt;field0&gt;.htm. That happens when the .tmp
        /// file is missing, has a length different from field 3, or fails the field 2 checksum.
        /// Otherwise it returns false, marking the record done when it has fewer than six fields.
        /// </summary>
        private bool ProceedWithNormalFile(string[] SplitTable, int Position)
        {
            // For snormal downloader
            if (File.Exists(ApplicationTempPath + SplitTable[0] + ".tmp"))
            {
                var fi = new System.IO.FileInfo(ApplicationTempPath + SplitTable[0] + ".tmp");
                if (fi.Length == Conversions.ToInteger(SplitTable[3]))
                {
                    string Checksum = SplitTable[2].Trim().ToUpper();
                    string Checksumreturn = GetChecksum(ApplicationTempPath + SplitTable[0] + ".tmp");
                    if (Operators.CompareString(Checksumreturn.Trim().ToUpper(), Checksum, false) != 0 | Operators.CompareString(Checksumreturn, "", false) == 0)
                    {
                        DownloadDocument(RootAddress, SplitTable[0].Trim() + ".htm");
                        return true;
                    }
                    else
                    {
                        if (SplitTable.Length < 6)
                        {
                            FilesToBeDownloaded[Position] = FilesToBeDownloaded[Position] + "|DOWNLOADED";
                        }
                    }
                }
                else
                {
                    DownloadDocument(RootAddress, SplitTable[0].Trim() + ".htm");
                    return true;
                }
            }
            else
            {
                DownloadDocument(RootAddress, SplitTable[0].Trim() + ".htm");
                return true;
            }

            return false;
        }

        /// <summary>
        /// Walks chunks 1..N and requests the first one that is missing or incomplete. It sets
        /// ChunkNumberIndex and MaxNumberOfChunks so the completion handler knows which chunk
        /// arrived.
        /// </summary>
        private bool ProceedWithSplitFile(string[] SplitTable, int Position, int NumberOfChunks, string TheFileName)
        {
            int I;
            for (I = 1; I <= NumberOfChunks; I++)
            {
                Label1.Text = QDV_Web_Installer.My.Resources.Resources.DownloadingComponent + " " + TheFileName + " " + Strings.Format(I, "0") + "/" + Strings.Format(NumberOfChunks, "0");
                MaxNumberOfChunks = NumberOfChunks;
                ChunkNumberIndex = I;
                if (File.Exists(ApplicationTempPath + SplitTable[0] + "_" + I + ".chunk"))
                {
                    var fi = new System.IO.FileInfo(ApplicationTempPath + SplitTable[0] + "_" + I + ".chunk");
                    bool fileOKSize = false;
                    // A chunk before the last one counts as complete only at exactly 512000 bytes.
                    // The last chunk is always fetched again, so with N of at least 1 the loop
                    // starts a navigation by chunk N at the latest. For example, with N=3 and
                    // chunks 1 and 2 present at full size, _3.htm is requested, and its arrival
                    // triggers reassembly.
                    if (I < NumberOfChunks)
                    {
                        if (fi.Length == 512000L)
                        {
                            fileOKSize = true;
                        }
                    }
                    else
                    {
                        fileOKSize = false;
                    }

                    if (fileOKSize)
                        continue;
                    // The chunk title also makes the index branch of the completion handler
                    // unmatchable from now on.
                    TitleShouldBe = "Update_QDV7_File:" + SplitTable[1] + "_" + I;
                    TitleToDisplay = GetFilePart(SplitTable[1]);
                    DownloadDocument(RootAddress, SplitTable[0].Trim() + "_" + I + ".htm");
                    return true;
                }
                else
                {
                    TitleShouldBe = "Update_QDV7_File:" + SplitTable[1] + "_" + I;
                    TitleToDisplay = GetFilePart(SplitTable[1]);
                    DownloadDocument(RootAddress, SplitTable[0].Trim() + "_" + I + ".htm");
                    return true;
                }
            }

            return false;
        }

        private static TripleDES encAlg;
        private static byte[] _salt = new byte[] { 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0, 0x0 };
        private static int _iterNo = 10;
        private static string _pwd = "PASSWORD_PLACEHOLDER";

        /// <summary>
        /// Waits for the given number of milliseconds while pumping messages, so the window stays
        /// responsive. Handlers such as UpgradeTimer_Tick can run during the wait.
        /// </summary>
        private void waitms(int interval)
        {
            var sw = new Stopwatch();
            sw.Start();
            while (sw.ElapsedMilliseconds < interval)
                Application.DoEvents();
            sw.Stop();
        }

        /// <summary>
        /// Removes &lt;p&gt; and &lt;/p&gt; tags from the saved text, base64-decodes the rest and
        /// replaces destFile with the bytes. Invalid base64 throws, which the callers handle with a
        /// retry.
        /// </summary>
        private void CreateFileFromHTML(string srcFile, string destFile)
        {
            if (MustCancel)
            {
                CloseApp();
            }

            var sr = new StreamReader(srcFile);
            string content = sr.ReadToEnd();
            sr.Close();
            byte[] bytec = Convert.FromBase64String(content.Replace("<p>", "").Replace("</p>", ""));
            if (File.Exists(destFile))
            {
                File.Delete(destFile);
            }

            var strm = new FileStream(destFile, FileMode.Create);
            strm.Write(bytec, 0, bytec.Length);
            strm.Close();
        }

        /// <summary>
        /// Replaces outputFile with the concatenation of RootSourceFiles_1.chunk through
        /// RootSourceFiles_&lt;pieces&gt;.chunk, in number order. A missing chunk file makes the
        /// open throw.
        /// </summary>
        internal void ReassembleFiles(String outputFile, string RootSourceFiles, int pieces)
        {
            if (File.Exists(outputFile))
            {
                File.Delete(outputFile);
            }

            // Open the output file
            var fsOutput = new FileStream(outputFile, FileMode.CreateNew);

            // Open each piece in turn and concatenate the contents
            int numBytesRead;
            FileStream fsTempInput;
            // Copies one byte per read. The inner loop ends when Read returns 0 at the end of each
            // chunk.
            int bufferSize = 1;
            byte[] buffer = new byte[checked(bufferSize + 1)];
            for (int k = 1; k <= pieces; k++)
            {
                fsTempInput = new FileStream(RootSourceFiles + "_" + k + ".chunk", FileMode.Open);
                do
                {
                    // Read a chunk of bytes from the input file
                    numBytesRead = fsTempInput.Read(buffer, 0, bufferSize);
                    // Write the chunk to the output file
                    fsOutput.Write(buffer, 0, numBytesRead);
                }
                while (numBytesRead > 0);
                fsTempInput.Close();
            }

            fsOutput.Close();
        }
    }
}
