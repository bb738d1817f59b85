using System;


using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Security.Permissions;
using System.Text;
using System.Threading;
using Microsoft.VisualBasic;
/// <summary>
/// An instance keeps one append-mode writer open behind a lock. The static WriteToLog overloads
/// instead open, append and close the file on every call.
/// </summary>
internal class ZZLogFile : IDisposable {
	#region " INSTANCE METHODS AND MEMBERS "
	/// <summary>
	/// StartLog, StopLog and the instance WriteToLog overloads all take this lock, so lines from
	/// different threads never interleave within a line.
	/// </summary>
	private object mWriteLockObject = new object();

	private string mFilename;
	private string mErrorMsg;
	private bool mShowMS;
	private bool mShowTStamp;
	private bool mShowThreadID;
	/// <summary>
	/// IsActive is derived from this field: non-null means a log is open.
	/// </summary>
	private StreamWriter mSW;            //  INTENTIONALLY NOT DISPOSED, since multiple threads can write at once

	public ZZLogFile() {
	}

	public bool StartLog(string logFilename, string logTitle = null, LogFileOptions options = LogFileOptions.ShowTimestamp) {
		// The current writer is closed before it is replaced, otherwise its handle would stay
		// open.
		lock (mWriteLockObject) {
			//  If there's an existing log, stop it
			if (IsActive)
				StopLog();

			mFilename = logFilename;
			mErrorMsg = null;
			// Each flag converts to true when its bit is set in options.
			mShowMS = Convert.ToBoolean(options & LogFileOptions.ShowMilliseconds);
			mShowTStamp = Convert.ToBoolean(options & LogFileOptions.ShowTimestamp);
			mShowThreadID = Convert.ToBoolean(options & LogFileOptions.ShowThreadID);

			try {
				// Appends to an existing file. On failure StartLog returns false, the reason goes
				// to LogError, and the instance stays inactive.
				mSW = new StreamWriter(this.FileName, true, Encoding.ASCII);

			} catch (Exception ex) {
				mErrorMsg = string.Format("[ZZ-0098] Can't create log file '{1}'. {0}", ex.Message, this.FileName);
				mSW = null;
				return false;
			}

			// This header uses 12-hour time with AM/PM, unlike the 24-hour line timestamps.
			mSW.WriteLine(String.Format("** START CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now));


			if ((logTitle != null) && (logTitle.Length > 0)) {
				try {
					string strErrorMsg;
					// The title box gets no timestamp prefix and is flushed at once. A failure
					// here goes to LogError, but StartLog still returns true.
					WriteToLogCore(mSW, GetTitleText(logFilename, logTitle), true, false, false, false, out strErrorMsg);
				} catch (Exception ex) {
					mErrorMsg = string.Format("[ZZ-0099] {0}", ex.Message);
				}
			}
		}


		return true;
	}

	public void StopLog() {
		lock (mWriteLockObject) {
			if (!(IsActive))
				return;

			try {
				mSW.WriteLine(string.Format("** END CeDAR log file  {0:yyyy-MM-dd hh:mm:ss tt} **", DateTime.Now));
			} catch (Exception ex) {
				mErrorMsg = string.Format("[ZZ-0100] {0}", ex.Message);
			} finally {
				// Closing and clearing in finally leaves the log inactive even when the END line
				// cannot be written.
				mSW.Close();
				mSW = null;
			}
		}
	}

	public void WriteToLog(string[] strText, bool blnForceFlushToDisk = false) {
		lock (mWriteLockObject) {
			if (!(IsActive))
				return;

			if (strText == null)
				return;

			foreach (string strT in strText) {
				string strErrorMsg;
				if (!(WriteToLogCore(mSW, strT, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, out strErrorMsg))) {
					// Monitor locks are reentrant, so StopLog can take the lock this thread
					// already holds. The first failed line ends the log and the remaining lines
					// are not written.
					StopLog();
					break;
				}
			}
		}
	}

	public void WriteToLog(string strText, bool blnForceFlushToDisk = false) {
		lock (mWriteLockObject) {
			if (!(IsActive))
				return;

			string strErrorMsg;
			if (!(WriteToLogCore(mSW, strText, blnForceFlushToDisk, mShowMS, mShowTStamp, mShowThreadID, out strErrorMsg)))
				StopLog();
		}
	}

	public void WriteToLog(string strText, Exception ex) {
		lock (mWriteLockObject) {
			if (!(IsActive))
				return;

			if (!string.IsNullOrEmpty(strText)) {
				string strErrorMsg;
				if (!(WriteToLogCore(mSW, strText, false, mShowMS, mShowTStamp, mShowThreadID, out strErrorMsg)))
					StopLog();
			}

			if (ex != null)
				WriteToLog_Exception(mSW, ex, mShowMS, mShowTStamp, mShowThreadID);
		}
	}

	private static void WriteToLog_Exception(StreamWriter sw, Exception ex, bool showMS, bool showTStamp, bool showThreadID) {
		string strErrorMsg;
		// Messages go outermost first. Only the innermost one forces a flush, after the whole
		// chain is written.
		WriteToLogCore(sw, ex.Message, (ex.InnerException == null), showMS, showTStamp, showThreadID, out strErrorMsg);
		if (ex.InnerException != null)
			WriteToLog_Exception(sw, ex.InnerException, showMS, showTStamp, showThreadID);
	}

	#endregion

	#region "INSTANCE METHODS AND MEMBERS"
	private bool disposedValue;

	protected virtual void Dispose(bool disposing) {
		if ((!this.disposedValue)) {
			if ((disposing)) {
				//  DISPOSE managed state (managed objects).
				if ((this.IsActive)) {
					// This line is written before StopLog so the file records why it ended.
					this.WriteToLog("Stopping log (log instance is being disposed)");
					this.StopLog();
				}
			}
		}

		this.disposedValue = true;
	}

	// This code added by Visual Basic to correctly implement the disposable pattern.
	public void Dispose() {
		//  Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	#endregion

	#region "ERRORS and PROPERTIES"
	public bool IsActive {
		[DebuggerStepThrough]
		get {
			return (mSW != null);
		}
	}

	public string FileName {
		[DebuggerStepThrough]
		get {
			return (mFilename);
		}
	}

	public string LogError {
		[DebuggerStepThrough]
		get {
			return mErrorMsg;
		}
	}
	#endregion

	#region "UTILITY FUNCTIONS"
	private static string GetTitleText(string logFilename, string logTitle) {

		// There are 15 rows: 0 is the top border, 1-12 hold content, 13 is the bottom border, and
		// 14 stays "" so the joined text ends with a line break.
		string[] strTitle = new string[1 + 13 + 1];
		strTitle[0] = "";
		strTitle[1] = logTitle;
		strTitle[2] = Strings.Format(DateTime.Now, "Long Date") + " " + Strings.Format(DateTime.Now, "Long Time");
		strTitle[3] = "";
		strTitle[4] = "Installed CeDAR Releases:";
		strTitle[5] = "    " + ZZWindowsInstaller.GetProductInfoForUpgradeCode("{F596D504-00A5-4BE7-AFBC-A30830CE503C}", ZZWindowsInstaller.ProductInfoEnum.InstalledProductName, "(not installed)");
		strTitle[6] = "    " + ZZWindowsInstaller.GetProductInfoForUpgradeCode("{735DE8F5-AB0D-11D6-A282-0050DA8379D9}", ZZWindowsInstaller.ProductInfoEnum.InstalledProductName, "(not installed)");
		strTitle[7] = "    " + ZZWindowsInstaller.GetProductInfoForUpgradeCode("{454E039F-D4FF-4006-9A0F-06B1B935DBDF}", ZZWindowsInstaller.ProductInfoEnum.InstalledProductName, "(not installed)");

		strTitle[8] = "Log Filename:       " + logFilename;
		Assembly objAssembly;
		objAssembly = System.Reflection.Assembly.GetExecutingAssembly();
		strTitle[9] = "Assembly Location:  " + objAssembly.Location;
		strTitle[10] = "Assembly Full Name: " + objAssembly.GetName().FullName;
		strTitle[11] = "Machine Name:       " + Environment.MachineName;
		strTitle[12] = "O/S:                " + Environment.OSVersion.ToString();

		strTitle[13] = "";
		strTitle[14] = "";


		// Figure out the width of the box we want to use
		int i;
		int intMaxLen;
		intMaxLen = 0;
		// Rows 0, 13 and 14 are still "" here, so only the content rows set the width.
		for (i = Information.LBound(strTitle, 1); i <= Information.UBound(strTitle, 1); i++) {
			if ((strTitle[i].Length > intMaxLen))
				intMaxLen = strTitle[i].Length;
		}


		// Create a dotted "*" box around the title.
		strTitle[0] = new string('*', intMaxLen + Strings.Len("**  **"));
		// Both border rows are intMaxLen + 6 wide, matching "** " + text + " **". For example, a
		// longest row of 40 gives 46 asterisks.
		strTitle[Information.UBound(strTitle, 1) - 1] = strTitle[0];

		// Each content row is padded to intMaxLen so its closing "**" lines up with the border.
		for (i = Information.LBound(strTitle, 1) + 1; i <= Information.UBound(strTitle, 1) - 2; i++)
			strTitle[i] = string.Format("** {0}{1} **", strTitle[i], new string(' ', intMaxLen - Strings.Len(strTitle[i])));

		return string.Join(Environment.NewLine, strTitle);
	}

	/// <summary>
	/// Uses 24-hour time with milliseconds, e.g. "13:05:09.042".
	/// </summary>
	private const string cDateFormat = "yyyy-MM-dd HH:mm:ss.fff";

	/// <summary>
	/// Reports failure through the return value and errorMsg instead of throwing.
	/// </summary>
	private static bool WriteToLogCore(StreamWriter sw, string strText, bool blnForceFlushToDisk, bool showMS, bool showTStamp, bool showThreadID, out string errorMsg) {
		try {
			errorMsg = null;
			if (showTStamp) {
				sw.Write(Strings.Format(DateTime.Now, cDateFormat));
				sw.Write(' ');
			}


			if (showThreadID) {
				// The thread id is left-aligned in three columns, so thread 7 gives "t7   " with
				// the trailing space.
				sw.Write(string.Format("t{0,-3} ", Thread.CurrentThread.ManagedThreadId));
			}

			// When any prefix option is set, one more space separates the prefix from the text. A
			// timestamped line therefore reads "<timestamp>  text" with two spaces.
			if (showMS | showTStamp | showThreadID) {
				sw.Write(' ');
			}

			sw.WriteLine(strText);
			if (blnForceFlushToDisk)
				sw.Flush();


			return true;
		} catch (Exception ex) {
			errorMsg = string.Format("[ZZ-0101] {0}", ex.Message);
			return false;
		}
	}

	public void Flush() {
		lock (mWriteLockObject) {
			if (!(IsActive))
				return;

			try {
				mSW.Flush();
			} catch (Exception ex) {
				// A failed flush is recorded in LogError and leaves the log open.
				mErrorMsg = string.Format("[ZZ-0161] {0}", ex.Message);
			}
		}
	}


	public static string BuildLogFilename(string folderPath, string baseFilename, string additionalLabel = null) {
		string strResult = null;
		if (!string.IsNullOrEmpty(additionalLabel)) {
			additionalLabel = additionalLabel.Trim();
			if (additionalLabel.Length > 0)
				additionalLabel = "." + additionalLabel;
		}

		// Names follow "<base> yyyy-MM-dd HH.mm.ss[.label].<pid>.log". Dots stand in for colons,
		// which file names cannot contain. The process id, padded to 5 digits, keeps apart
		// processes started in the same second. A blank label adds nothing.
		strResult = string.Format("{0} {1:yyyy-MM-dd HH.mm.ss}{2}.{3:00000}.log", baseFilename, DateTime.Now, additionalLabel, Process.GetCurrentProcess().Id);
		return Path.Combine(folderPath, strResult);
	}

	#region "Static convenience methods for writing to a (rollover) log file"

	/// <summary>
	/// Flags combine, so ShowTimestamp | ShowThreadID = 6.
	/// </summary>
	[Flags()]
	internal enum LogFileOptions
    {
		//  use ZERO with as few flags set as possible

		None = 0,
		ShowMilliseconds = 1,
		ShowTimestamp = 2,
		ShowThreadID = 4        //  NOT DEFAULT
	}

	/// <summary>
	/// Write a message to a (rollover) log file. 
	/// </summary>
	/// <param name="logPathAndFilename">Absolute path to log filename.</param>
	/// <param name="strText">Message to be written to file.</param>
	/// <param name="options">Options to control timestamp.</param>
	/// <param name="maxRetryAttempts">The number of times to retry the write if the log file is temporarily unavailable.</param>
	/// <param name="logTitle">If set, print this title, followed by a timestamp and the installed C6 releases.</param>
	/// <remarks></remarks>
	public static bool WriteToLog(string logPathAndFilename, string strText, LogFileOptions options = LogFileOptions.ShowTimestamp, int maxRetryAttempts = 3, string logTitle = null) {

		// Each call opens, appends and closes the file, so no handle is held between calls.
		StreamWriter sw = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts);
		if (sw == null)
			return false;

		string strErrorMsg;
		// When logTitle is set, only the title box is written and strText is left out.
		if (!string.IsNullOrEmpty(logTitle)) {
			try {
				WriteToLogCore(sw, GetTitleText(logPathAndFilename, logTitle), false, false, false, false, out strErrorMsg);
				sw.Close();
				return true;
			} catch {
				return false;
			}
		} else if (!string.IsNullOrEmpty(strText)) {
			try {
				WriteToLogCore(sw, strText, false, Convert.ToBoolean(options & LogFileOptions.ShowMilliseconds), Convert.ToBoolean(options & LogFileOptions.ShowTimestamp), Convert.ToBoolean(options & LogFileOptions.ShowThreadID), out strErrorMsg);
				sw.Close();
				return true;
			} catch {
				return false;
			}
		} else {
			//  Close the stream
			try {
				sw.Close();
				return true;
			} catch {
				return false;
			}
		}
	}

	/// <summary>
	/// Write a message and an exception (including any inner exceptions) to a (rollover) log file. 
	/// </summary>
	/// <param name="logPathAndFilename">Absolute path to log filename.</param>
	/// <param name="strText">Message to be written to file.</param>
	/// <param name="ex">Exception that needs to be recorded to file.</param>
	/// <param name="options">Options to control timestamp.</param>
	/// <param name="maxRetryAttempts">The number of times to retry the write if the log file is temporarily unavailable.</param>
	/// <remarks></remarks>
	public static bool WriteToLog(string logPathAndFilename, string strText, Exception ex, LogFileOptions options = LogFileOptions.ShowTimestamp, int maxRetryAttempts = 3) {

		StreamWriter sw = WriteToLog_GetStreamWriter(logPathAndFilename, maxRetryAttempts);
		if (sw == null)
			return false;

		if (!string.IsNullOrEmpty(strText)) {
			string strErrorMsg;
			try {
				WriteToLogCore(sw, strText, false, Convert.ToBoolean(options & LogFileOptions.ShowMilliseconds), Convert.ToBoolean(options & LogFileOptions.ShowTimestamp), Convert.ToBoolean(options & LogFileOptions.ShowThreadID), out strErrorMsg);
			} catch {
				sw.Close();
				return false;
			}
		}

		// The exception chain follows the message, outermost first.
		if (ex != null)
			WriteToLog_Exception(sw, ex, Convert.ToBoolean(options & LogFileOptions.ShowMilliseconds), Convert.ToBoolean(options & LogFileOptions.ShowTimestamp), Convert.ToBoolean(options & LogFileOptions.ShowThreadID));

		//  Close the stream
		try {
			sw.Close();
			return true;
		} catch {
			return false;
		}
	}
	#endregion

	#region "Shared Support Routines"

	/// <summary>
	/// Attempt to return a StreamWriter, with retries.
	/// </summary>
	/// <param name="logPathAndFilename"></param>
	/// <param name="maxRetryAttempts"></param>
	/// <returns>Returns a StreamWriter instance or null.</returns>
	/// <remarks></remarks>
	private static StreamWriter WriteToLog_GetStreamWriter(string logPathAndFilename, int maxRetryAttempts) {
		//  Because log file can be blocked by lots of sources including per-thread write locks, we retry on failure
		int intRetryCount = 0;
		StreamWriter sw;
		do {
			//  Try to get a stream writer handle.  Note: always make static log files be ASCII.  Unicode CDF files are ok,
			//  but not the static ones.
			try {
				sw = new StreamWriter(logPathAndFilename, true, System.Text.Encoding.ASCII);
			} catch {
				sw = null;
				intRetryCount += 1;
				Thread.Sleep(50);                   //  50 msec
			}

			// The count is checked after each attempt, so maxRetryAttempts = 3 allows up to 4
			// opens. Each failure adds a 50 ms pause, about 200 ms in all before null is returned.
			// A value of 0 means a single attempt.
			if (intRetryCount > maxRetryAttempts)
				return null;
		} while (!(sw != null));

		return sw;
	}


	#endregion

	#endregion
}
