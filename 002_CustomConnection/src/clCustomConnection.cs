/*
 * Decides which profile names a user may open an estimate with by matching the login against an
 * Authorizations.CSV file in the estimate's folder. GetUserProfileName hands its arguments
 * straight to the CSV reader, whose list of matching AvailableProfileNames keys becomes the
 * result. That list is empty when nothing matches and null when the file is absent, and each of
 * these outcomes shows a message box. A second routine instead asks a web service for one profile
 * name, keyed by the template ID global variable, and returns "{CANCEL}" on any failure.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Custom_Connection
{
	public class clCustomConnection
	{
		public static int GetVersion()
		{
			return 0;
		}

		// Defines which identity to take into account depending on the login name entered.
		public static List<string> GetUserProfileName(string UserLogin, Dictionary<string, object> GlobalVariables, Dictionary<string, string> AvailableProfileNames, string FullPathToEstimate)
		{
			return GetIDFromCSV(UserLogin, GlobalVariables, AvailableProfileNames, FullPathToEstimate);
		}


		private static List<string> GetIDFromCSV(string UserLogin, Dictionary<string, object> GlobalVariables, Dictionary<string, string> AvailableProfileNames, string FullPathToEstimate)
		{
			StreamReader sr = null;
			List<string> ids = new List<string>();
			try
			{
				string CSVLocation = Path.GetDirectoryName(FullPathToEstimate);
				if (File.Exists(CSVLocation + "\\Authorizations.CSV"))
				{
					sr = new StreamReader(CSVLocation + "\\Authorizations.CSV");
					while (!sr.EndOfStream)
					{
						// The whole line is lowercased and trimmed, and lines without ';' are
						// skipped. For example, "User1 ; Estimator" splits into "user1 " and "
						// estimator". Each field is trimmed again before comparing, and fields
						// after the second are ignored.
						string line = sr.ReadLine().ToLower().Trim();
						if (line.Contains(";"))
						{
							string[] fields = line.Split(';');

							if (fields[0].ToLower().Trim().Equals(UserLogin.ToLower().Trim()))
							{
								foreach (string s in AvailableProfileNames.Keys)
								{
									// Every matching key is added, so the same profile listed on
									// two lines appears twice.
									if (s.ToLower().Trim().Equals(fields[1].ToLower().Trim()))
									{
										ids.Add(s);
									}
								}
							}
						}
					}

					// An empty list is still returned after the warning.
					if (ids.Count == 0)
					{
						Interaction.MsgBox(string.Format("You login name is not listed in Authorizations.CSV file attached to estimate's folder!") + "\r\n\r\nPlease ask your administrator.", MsgBoxStyle.Exclamation, "Not authorized!");
					}

					return ids;
				}
				else
				{
					Interaction.MsgBox(string.Format("The file Authorizations.CSV is missing in estimate's folder!") + "\r\n\r\nPlease ask your administrator.", MsgBoxStyle.Exclamation, "Not authorized!");
					return null;
				}
			}
			catch (Exception ex)
			{
				// Any read error returns whatever ids were collected before it, possibly a partial
				// list.
				Interaction.MsgBox(string.Format("Wrong structure in Authorizations.CSV!") + "\r\n\r\n" + ex.Message, MsgBoxStyle.Exclamation, "Not authorized!");
				return ids;
			}
			finally
			{
				// Runs on every path, including the early returns, so the file handle is released.
				if (!Information.IsNothing(sr))
				{
					sr.Close();
				}
			}
		}

		private static string GetIDFromWebService(string UserLogin, Dictionary<string, object> GlobalVariables, Dictionary<string, string> AvailableProfileNames, string FullPathToEstimate)
		{
			String WebServiceAnswer;

			string TemplateID = "";
			// Finds the global variable by name regardless of case, and the first match wins.
			foreach (string key in GlobalVariables.Keys)
			{
				if (Operators.CompareString(key.ToLower(), "GLV_TemplateID".ToLower(), false) == 0)
				{
					TemplateID = Conversions.ToString(GlobalVariables[key]);
					break;
				}
			}
			if (Operators.CompareString(TemplateID, "", false) == 0)
			{
				Interaction.MsgBox("GLV_TemplateID is missing in this estimate!\r\nCannot open estimate in this context.", MsgBoxStyle.Exclamation, "");
				return "{CANCEL}";
			}
			else
			{

				string login = "YOUR_SERVICE_LOGIN";
				string pass = "YOUR_SERVICE_PASSWORD";

				using WebClient webClient = new WebClient();

				webClient.Headers["Content-type"] = "application/json";
				webClient.Credentials = new NetworkCredential(login, pass);

				string url = "http://myhostforwebservice.com/";

				try
				{
					WebServiceAnswer = webClient.DownloadString(url + "rest/getthemuserprofile?templatetype=" + TemplateID + "&userlogin=" + UserLogin);

					// Strips the JSON braces and quotes, so {"Estimator"} becomes Estimator.
					WebServiceAnswer = WebServiceAnswer.Replace("{\"", "").Replace("\"}", "").Trim();

					foreach (string key in AvailableProfileNames.Keys)
					{
						// Returns the key with its own casing, not the casing of the service's
						// answer.
						if (Operators.CompareString(key.ToLower(), WebServiceAnswer.ToLower(), false) == 0)
						{
							return key;
						}
					}
					Interaction.MsgBox(string.Format("Cannot open profile {0} because it doesn't exist in the estimate!", WebServiceAnswer) + "\r\n\r\nAsk your administrator please", MsgBoxStyle.Exclamation, "");
					return "{CANCEL}";


				}
				catch (Exception ex)
				{
					Interaction.MsgBox("Cannot reach identification service!\r\n\r\n" + ex.Message, MsgBoxStyle.Exclamation, "");
					return "{CANCEL}";
				}


			}
		}

	}
}
