/*
 * Prepares an install directory from a settings file when started with a recognized edition token,
 * then opens the updater dialog. If the second user argument is one of five tokens and
 * WebDownloaderSettings.inf sits next to the executable, it reads the root address, install
 * content, release channel and install path from that file. It then creates the install directory,
 * checks that it can be written, and writes QDVVersionNew.inf, QDVUpdateOptions.inf and
 * QDVUpdateAddress.inf there. Any failure in these steps shows a message box and ends the process.
 * Finally it builds UpgradeQDV7 with the edition, directory and flag, and shows it modally.
 */
using System.IO;
using System;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace QDV7_Updater_NonAdmin
{
	/// <summary>
	/// Holds only the static entry point, with the shared semantics of a VB module.
	/// </summary>
	[Microsoft.VisualBasic.CompilerServices.StandardModule()]
	sealed class Updater_Admin
	{
		/// <summary>
		/// The Windows Forms dialog shown at the end needs a single-threaded apartment.
		/// </summary>
		[STAThread()]
		[MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
		public static void Main()
		{
			bool bCreateUnique = false;
			bool bCreateUniqueSettingsOK = false;
			string[] strArgs = Environment.GetCommandLineArgs();
			string strQDVDir = "";
			string strEdition = "";

			// GetCommandLineArgs puts the executable path at index 0, so index 2 is the second
			// user argument and needs at least three entries.
			if (strArgs.Length >= 3) {
				// Quotes become spaces and the text is trimmed and upper-cased, so an argument
				// written as "createuniqueiffromclickoncefree" in quotes still matches the first
				// case.
				string argval = Microsoft.VisualBasic.Strings.Trim(strArgs[2].Replace("\"", " ")).ToUpper().Trim();
				// An unknown token leaves bCreateUniqueSettingsOK false, which skips all file
				// preparation and leaves bCreateUnique false.
				switch (argval) {
					case "CREATEUNIQUEIFFROMCLICKONCEFREE": 
						strEdition = "FREE";
						bCreateUniqueSettingsOK = true;
						break;
                    case "CREATEUNIQUEIFFROMCLICKONCESMALLBUSINESS":
                        strEdition = "SMALLBUSINESS";
                        bCreateUniqueSettingsOK = true;
                        break;
                    case "CREATEUNIQUEIFFROMCLICKONCEENTERPRISE":
                        strEdition = "ENTERPRISE";
						bCreateUniqueSettingsOK = true;
						break;
					case "CREATEUNIQUEIFFROMCLICKONCEULTIMATE": 
						strEdition = "ULTIMATE";
						bCreateUniqueSettingsOK = true;
						break;
                    case "CREATEUNIQUEIFFROMCLICKONCEPROMOPLUS":
                        strEdition = "PROMOPLUS";
                        bCreateUniqueSettingsOK = true;
                        break;
				}
				if (bCreateUniqueSettingsOK) {
					if (File.Exists(Application.StartupPath + "\\WebDownloaderSettings.inf")) {
						// Read WebDownloaderSettings.inf and create settings files as per that and set bCreateUnique
						string strWebAddressRoot = "";
						string strInstallWhat = "";
						string strOfficialBeta = "";
						try {
							var sr = new StreamReader(Application.StartupPath + "\\WebDownloaderSettings.inf");
							int i = 0;
							while (!sr.EndOfStream) {
								string aline = sr.ReadLine();
								if (aline.StartsWith("ROOT ADDRESS")) {
									strWebAddressRoot = Microsoft.VisualBasic.Strings.Mid(aline + Microsoft.VisualBasic.Strings.Space(2), 14).Trim();
								} else if (aline.StartsWith("INSTALL WHAT")) {
									strInstallWhat = Microsoft.VisualBasic.Strings.Mid(aline + Microsoft.VisualBasic.Strings.Space(2), 14).Trim();
								} else if (aline.StartsWith("OFFICIAL OR BETA")) {
									// "OFFICIAL OR BETA" has 16 characters, so the value starts at
									// position 18.
									strOfficialBeta = Microsoft.VisualBasic.Strings.Mid(aline + Microsoft.VisualBasic.Strings.Space(2), 18).Trim();
								} else if (aline.StartsWith("INSTALL PATH")) {
									strQDVDir = Microsoft.VisualBasic.Strings.Mid(aline + Microsoft.VisualBasic.Strings.Space(2), 14).Trim();
								}
								// At most 101 lines are examined, and keys that appear after that
								// are ignored.
								i++;
								if (i > 100) {
									break;
								}
							}
							sr.Close();
						} catch (Exception ex) {
							Interaction.MsgBox("Cannot read: " + Application.StartupPath + "\\WebDownloaderSettings.inf" + Constants.vbNewLine + Constants.vbNewLine + ex.Message, MsgBoxStyle.Critical, "Installation Aborted!");
							Environment.Exit(0);
						}
						
						// An empty INSTALL PATH goes to the else branch, which reports "No target
						// path found!" and exits.
						if (strQDVDir != "") {

							bool bOK = true;
							// Check that directory exists; if not, create it, and TEST THAT IT CAN BE WRITTEN!
							try {
								// The trailing backslash is needed because the test file, and the
								// directory checks that follow, are built by plain concatenation
								// onto this path.
								if (!strQDVDir.EndsWith("\\")) {
									strQDVDir = strQDVDir + "\\";
								}
						        // The path is split into segments and rebuilt one level at a time,
						        // creating each level that is missing; "C:\QDV\7\" splits into
						        // "C:", "QDV", "7" and empty segments, which are skipped, so
						        // C:\QDV and then C:\QDV\7 are checked.
						        string[] s = Microsoft.VisualBasic.Strings.Split(strQDVDir + "\\", "\\", -1, Microsoft.VisualBasic.Constants.vbBinaryCompare);
						        string sNewPath = s[0].Trim();
						        
						        for (int i = 1; i <= Information.UBound(s, 1); i++) {
                                    if (!s[i].Trim().Equals("")) {
                                        if (!Directory.Exists(sNewPath + "\\" + s[i].Trim())) {
                                            try {
                                                Directory.CreateDirectory(sNewPath + "\\" + s[i].Trim());
                                            } catch (Exception ex) {
                                                Interaction.MsgBox("Cannot create target directory: " + strQDVDir + "!" + Constants.vbNewLine + Constants.vbNewLine + ex.Message, MsgBoxStyle.Critical, "Installation Aborted!");
                                                Environment.Exit(0);
                                            }
                                        }
                                        sNewPath = sNewPath + "\\" + s[i].Trim();
                                    }
                                }
								
							} catch (Exception ex) {
								// An error outside the per-directory catch marks the directory
								// unusable, and this leads to the permissions message below.
								bOK = false;
							}
							if (bOK) {
								// Directory exists, now let's see if it can be written
								try {
									// A throwaway file is written and then deleted, to prove that
									// the process can write here before any settings file is
									// created.
									StreamWriter aswriter = new StreamWriter(strQDVDir + "TestWrite2QDVWeb.txt");
									aswriter.WriteLine("Test");
									aswriter.Close();
									File.Delete(strQDVDir + "TestWrite2QDVWeb.txt");
								} catch (Exception ex) {
									bOK = false;
								}
							}
							if (!bOK) {
								Interaction.MsgBox(String.Format("Insufficient permissions for directory {0}!", strQDVDir), MsgBoxStyle.Critical, "Permissions required!");
                                Environment.Exit(0);
                            }

							// The edition text written comes from INSTALL WHAT in the settings
							// file, not from the command-line token. The switch is exact and
							// case-sensitive, so any value other than FREE, SMALLBUSINESS or
							// ENTERPRISE, including PROMOPLUS, writes "ULTIMATE EDITION".
							if (!strInstallWhat.Trim().ToUpper().Equals("")) {
								StreamWriter swVersionFile = null;
								try {
									// Write QDVVersionNew.inf
									swVersionFile = new StreamWriter(strQDVDir + "\\QDVVersionNew.inf", false);
									switch (strInstallWhat) {
										case "FREE": {
												swVersionFile.WriteLine("FREE EDITION");
												break;
											}
										case "SMALLBUSINESS": {
												swVersionFile.WriteLine("SMALL BUSINESS EDITION");
												break;
											}
										case "ENTERPRISE": {
												swVersionFile.WriteLine("ENTERPRISE EDITION");
												break;
											}
										default: {
												swVersionFile.WriteLine("ULTIMATE EDITION");
												break;
											}
									}
									swVersionFile.Close();
									swVersionFile.Dispose();
								} catch (Exception ex) {
									Interaction.MsgBox("Cannot write to: " + strQDVDir + "\\QDVVersionNew.inf", MsgBoxStyle.Critical, "");
                                    Environment.Exit(0);
                                } finally {
									if (!(swVersionFile == null)) {
										try {
											swVersionFile.Close();
										} catch (Exception ex) {
										}
									}
								}
							}

							if (!strOfficialBeta.Trim().Equals("")) {
								
								StreamWriter swOptionsFile = null;
								try {
									// Write QDVUpdateOptions.inf
									swOptionsFile = new StreamWriter(strQDVDir + "\\QDVUpdateOptions.inf", false);
									// Only "BETA", in any case and with surrounding spaces,
									// selects official and beta updates; any other non-empty value
									// writes official only.
									switch (strOfficialBeta.Trim().ToUpper()) {
										case "BETA": {
												swOptionsFile.WriteLine("AUTOMATIC_OFFICIAL_AND_BETA");
												break;
											}
										default: {
												swOptionsFile.WriteLine("AUTOMATIC_OFFICIAL_ONLY");
												break;
											}
									}
									swOptionsFile.Close();
									swOptionsFile.Dispose();
								} catch (Exception ex) {
                                    Interaction.MsgBox("Cannot write to: " + strQDVDir + "\\QDVUpdateOptions.inf", MsgBoxStyle.Critical, "");
                                    Environment.Exit(0);
                                } finally {
									if (!(swOptionsFile == null)) {
										try {
											swOptionsFile.Close();
										} catch (Exception ex) {
										}
									}
								}
							}
                            // Create QDVUpdateAddress.inf

                            string mustSwitchServerAddress = "";
                            //   Is it possible that we need to switch server address
                            if (File.Exists(Application.StartupPath + "\\MustSwitchServerAddress.inf"))
                            {
                                // Only the first line is used. An empty file, where ReadLine gives
                                // null, or a file that cannot be read leaves the override empty
                                // and raises no error.
                                try
                                {
                                    StreamReader sr = new StreamReader(Application.StartupPath + "\\MustSwitchServerAddress.inf");
                                    mustSwitchServerAddress = sr.ReadLine() ?? "";
                                    sr.Close();
                                }
                                catch (Exception ex)
                                {
                                }
                            }

                            // QDVUpdateAddress.inf is written when either source has text, and the
                            // override from MustSwitchServerAddress.inf takes precedence over the
                            // root address.
                            if ((!strWebAddressRoot.Trim().Equals("")) | (!mustSwitchServerAddress.Trim().Equals("")))
                            {
                            	StreamWriter swAddressFile = null;
								try {
									swAddressFile = new StreamWriter(strQDVDir + "\\QDVUpdateAddress.inf", false);
                                    if (!mustSwitchServerAddress.Equals(""))
                                    {
                                        swAddressFile.WriteLine(mustSwitchServerAddress.Trim());
                                    }
                                    else
                                    {
                                        int j = 0;
                                        // Find the second last froward slash "/" in strWebAddressRoot 
                                        for (int i = Strings.Len(strWebAddressRoot); i >= 1; i += -1)
                                        {
                                            if (Strings.Mid(strWebAddressRoot, i, 1) == "/")
                                            {
                                                j += 1;
                                                if (j == 2)
                                                {
                                                    strWebAddressRoot = Strings.Left(strWebAddressRoot, i).Trim();
                                                    break;
                                                }
                                            }
                                        }
                                        // Write the address withouth that small zipper at the end and without padding that may exist in the ClickOnce version (mustSwitchServerAddress should be already trimmed)
                                        swAddressFile.WriteLine(strWebAddressRoot.Trim());
                                    }
									swAddressFile.Close();
									swAddressFile.Dispose();
								} catch (Exception ex) {
                                    Interaction.MsgBox("Cannot write to: " + strQDVDir + "\\QDVUpdateAddress.inf", MsgBoxStyle.Critical, "");
                                    Environment.Exit(0);
                                } finally {
									if (!(swAddressFile == null)) {
										try {
											swAddressFile.Close();
										} catch (Exception ex) {
										}
									}
								}

                                //   So that we don't bother with this in the future, delete the original MustSwitchServerAddress.inf
                                if (!mustSwitchServerAddress.Equals(""))
                                {
                                    try
                                    {
                                        File.Delete(Application.StartupPath + "\\MustSwitchServerAddress.inf");
                                    }
                                    catch (Exception ex) {
                                        Interaction.MsgBox("Cannot delete file: " + Application.StartupPath + "\\MustSwitchServerAddress.inf", MsgBoxStyle.Critical, "");
                                        Environment.Exit(0);
                                    }
                                }
                            }

						} else {
                            Interaction.MsgBox("No target path found!", MsgBoxStyle.Critical, null);
                            Environment.Exit(0);
                        }
					}
                    // This is set for any recognized token, even when WebDownloaderSettings.inf is
                    // absent, in which case strQDVDir stays empty.
                    bCreateUnique = true;
                }
            }

            bool ismanualupdate = false;
            // bCreateUnique is passed in two argument positions, and the manual-update flag is
            // false.
            var f_QDVUpdater = new qdv7_updater.UpgradeQDV7("", ismanualupdate, bCreateUnique, strQDVDir, bCreateUnique, strEdition, false, false);
            try {
                // Any exception from the dialog is swallowed. Every path, including the error
                // paths above, ends the process with exit code 0.
                f_QDVUpdater.ShowDialog();
            } catch (Exception ex) {
            }

            Environment.Exit(0);
        }
     }
}
