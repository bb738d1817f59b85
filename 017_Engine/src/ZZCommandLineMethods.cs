using System;


using System.Diagnostics;
using System.Security.Permissions;
/// <summary>
/// Static helpers only; the private constructor keeps the class from being instantiated.
/// </summary>
internal class ZZCommandLineMethods {
	private ZZCommandLineMethods() {
	}

	/// <summary>
	/// Calls to this method are removed from builds that do not define DEBUG, so the asserts cost
	/// nothing in release.
	/// </summary>
	[Conditional("DEBUG")]
	public static void RunUnitTests() {
		Debug.Assert((ParseCmdLineArgString(null, "/id") == null), "ZZ-0001");
		Debug.Assert((ParseCmdLineArgString("", "/id") == null), "ZZ-0002");

		Debug.Assert((ParseCmdLineArgString("/id", "/id") == ""),       "ZZ-0003");
		Debug.Assert((ParseCmdLineArgString("/id=", "/id=") == null),   "ZZ-0004");
		Debug.Assert((ParseCmdLineArgString("/id=abc", "/id=") == "abc"), "ZZ-0005");
		Debug.Assert((ParseCmdLineArgString("/id=abc def", "/id=") == "abc def"), "ZZ-0006");
		Debug.Assert((ParseCmdLineArgString("/id=abc def /qqq", "/id=") == "abc def"), "ZZ-0007");
		Debug.Assert((ParseCmdLineArgString("/id=\"abc\"", "/id=") == "abc"), "ZZ-0008");
		Debug.Assert((ParseCmdLineArgString("/id=\"abc def\"", "/id=") == "abc def"), "ZZ-0009");
		Debug.Assert((ParseCmdLineArgString("/dahsid=3 /id=abc /other", "/id=") == "abc"), "ZZ-0010");
		Debug.Assert((ParseCmdLineArgString("/dahsid=3 /id=\"abc def\" /other", "/id=") == "abc def"), "ZZ-0011");
		Debug.Assert((ParseCmdLineArgString("/dahsid=3 /id=\"abc def\" /other", "/id=") == "abc def"), "ZZ-0012");
		Debug.Assert((ParseCmdLineArgString("/dahsid=3 /id=\"abc def\" /other", "/id=", false) == "\"abc def\""), "ZZ-0013");
		Debug.Assert((ParseCmdLineArgString("/id=3 /id=abc", "/id=") == "3"), "ZZ-0014");

		Debug.Assert((ParseCmdLineArgDate(null, "/date=")) == null, "ZZ-0015");
		Debug.Assert((ParseCmdLineArgDate("", "/date=")) == null, "ZZ-0016");
		Debug.Assert((ParseCmdLineArgDate("/id", "/date=")) == null, "ZZ-0017");
		Debug.Assert((ParseCmdLineArgDate("/id /date", "/date=")) == null, "ZZ-0018");

		Debug.Assert((ParseCmdLineArgInteger(null, "/id=")) == null, "ZZ-0023");
		Debug.Assert((ParseCmdLineArgInteger("", "/id=")) == null, "ZZ-0024");
		Debug.Assert((ParseCmdLineArgInteger("/id", "/id=")) == null, "ZZ-0025");
		Debug.Assert((ParseCmdLineArgInteger("/id=", "/id=")) == null, "ZZ-0026");
		Debug.Assert((ParseCmdLineArgInteger("/id=44", "/id=")) == 44, "ZZ-0027");
		Debug.Assert((ParseCmdLineArgInteger("/id=\"3\"", "/id=")) == null, "ZZ-0028");

		Debug.Assert((GetDAHSIDFromCommandLine(null)) == 0, "ZZ-0029");
		Debug.Assert((GetDAHSIDFromCommandLine("")) == 0, "ZZ-0030");
		Debug.Assert((GetDAHSIDFromCommandLine("/DAHSID=3")) == 3, "ZZ-0031");
		Debug.Assert((GetDAHSIDFromCommandLine(" \"other stuff\" /DAHSID=88  /otherstuff")) == 88, "ZZ-0032");
	}

	[DebuggerStepThrough]
	public static int GetDAHSIDFromCommandLine(string cmdLine) {
		try {
			// A missing, empty or non-integer /DAHSID= value yields 0, so 0 stands for "not
			// given". Matching ignores case, so "/dahsid=3" also gives 3.
			return ParseCmdLineArgInteger(cmdLine, "/DAHSID=") ?? 0;
		} catch {
			return 0;
		}
	}

	/// <summary>
	/// An item without a trailing "=" is a flag: it returns "" when present and null when absent.
	/// An item ending in "=" returns the text up to the next " /", trimmed, or null if nothing is
	/// left. For example, "/dahsid=3 /id=abc /other" with "/id=" gives "abc".
	/// </summary>
	public static string ParseCmdLineArgString(string cmdLine, string cmdLineItem, bool allowQuotes = true) {
		// ex:   "/autodah /id=2014-06-04 ##### &I (Autostart) /otherstuff"

		//  Look for string in command line: e.g. "/autodah"
		if ((string.IsNullOrEmpty(cmdLine)))
			return null;

		// Only the first match is used, so "/id=3 /id=abc" gives "3".
		int lngPos = cmdLine.IndexOf(cmdLineItem, StringComparison.OrdinalIgnoreCase);
		if (lngPos < 0)
			return null;    //  Command line item not found...

		//  There's no arg
		if (!(cmdLineItem.EndsWith("=")))
			return "";

		string sResult = null;
		int lngNextSlashPos = lngPos;
		while ((true)) {
			// The search starts one past the item, so the item's own leading "/" never ends its
			// value. A "/" with no space before it stays inside the value.
			lngNextSlashPos = cmdLine.IndexOf('/', lngNextSlashPos + 1);
			if ((lngNextSlashPos >= 0)) {
				if ((lngNextSlashPos == 0)) {
					//  A "/" is at the beginning or the command line: bad, treat this "/" as part of the filename
				} else if ((cmdLine[lngNextSlashPos - 1] == ' ')) {
					//  found the next command line arg: copy as much as we can before it...
					sResult = cmdLine.Substring(lngPos + cmdLineItem.Length, lngNextSlashPos - (lngPos + cmdLineItem.Length));
					break;
				} else {
					//  A "/" without a space in front of it: not a command line arg, probably part of an expected filename ("/" is an invalid filename char)
				}
			} else {
				//  Didn't find any more command line args...
				sResult = cmdLine.Substring(lngPos + cmdLineItem.Length);
				break;
			}
		}

		if (allowQuotes) {
			// Trimming first puts any quotes at the very ends before StripQuotes sees them; the
			// tests expect "\"abc def\"" to come out as "abc def".
			sResult = sResult.Trim();                   //  Normalize so that we always have quotes on the ends, if at all
			sResult = ZZStringMethods.StripQuotes(sResult);
		}

		//  Strip spaces from begin and end (even if inside quotes)
		sResult = sResult.Trim();

		// An empty value maps to null, so "/id=" with nothing after it reads as absent, not as "".
		if (sResult.Length == 0)
			return null;
		else
			return sResult;
	}

	public static int? ParseCmdLineArgInteger(string cmdLine, string cmdLineItem) {
		// Quotes are kept here, so "/id=\"3\"" fails TryParse and yields null.
		string strValue = ParseCmdLineArgString(cmdLine, cmdLineItem, false);
		if (strValue != null) {
			int lngResult = 0;
			if (int.TryParse(strValue, out lngResult))
				return lngResult;
		}

		return null;
	}

	public static DateTime? ParseCmdLineArgDate(string cmdLine, string cmdLineItem) {
		string strValue = ParseCmdLineArgString(cmdLine, cmdLineItem);
		if (strValue != null) {
			//  If enclosed in "#"s, strip them...
			strValue = strValue.Trim();
			// A value may be wrapped as #value#. The rest goes to DateTime.TryParse, which follows
			// the current culture.
			if (strValue.StartsWith("#") && strValue.EndsWith("#"))
				strValue = strValue.Substring(1, strValue.Length - 2);

			DateTime dtmResult;
			if (DateTime.TryParse(strValue, out dtmResult))
				return dtmResult;
		}

		return null;
	}
}
