' Wraps a late-bound COM object, created by ProgID, that gives parameter metadata and data values
' looked up by PID. The constructor creates the object and runs Setup4; if either step fails, the
' object reference is cleared, so SetupIsOK turns false and every query returns a default value
' instead of calling COM. The COM side collects problem text, which ProcessNewDIMessages drains
' and forwards through RaiseMessage after setup, after each data read and before teardown. Dispose
' tears the object down once, and after that every query throws ObjectDisposedException.
#If OnC4 Then
Imports C4ApplicationBase
#Else
Imports Lantarel.Common.General
Imports System.Windows
#End If
Imports System.Exception

Public Class DIWrapper
	Implements IDisposable

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Data members
	'///////////////////////////////////////////////////////////////////////////
	Private mIsDisposed As Boolean
	''' <summary>
	''' Late-bound reference; Nothing means creation or setup failed or the object was already torn
	''' down, and every member checks for it before calling COM.
	''' </summary>
	Private mDIWrapperCOM	'As Object

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Setup and teardown
	'///////////////////////////////////////////////////////////////////////////	
	Public Sub New(siteID As String, sqlConnStrAlarmsDB As String, _
		sqlConnStrConfigDB As String, sqlConnStrDataDB As String, sqlConnStrDataShortTermDB As String, _
		sqlConnStrRealtimeDB As String, clientAppName As String)
		' An empty or missing name falls back to this assembly's name before it is passed to
		' Setup4.
		If String.IsNullOrEmpty(clientAppName) Then
			clientAppName = My.Application.Info.AssemblyName
		End If
		' If creation fails, the constructor returns here without calling Finish, since there is
		' no object to tear down or drain.
		CreateDIWrapperObject()
		If mDIWrapperCOM Is Nothing Then
			Exit Sub
		End If
		Dim setupSucceeded As Boolean
		Try
			' An exception from Setup4 counts as a failed setup, the same as a False return.
			setupSucceeded = mDIWrapperCOM.Setup4(siteID, sqlConnStrAlarmsDB, sqlConnStrConfigDB, sqlConnStrDataDB, _
				sqlConnStrDataShortTermDB, sqlConnStrRealtimeDB, clientAppName)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0002", "Can't setup DI.", ex.Message)
			setupSucceeded = False
		End Try
		Finish(setupSucceeded)
	End Sub

	Private Sub CreateDIWrapperObject()
		Try
			mDIWrapperCOM = CreateObject("C5WrapperDN.DIWrapper")
		Catch ex As Exception
			mDIWrapperCOM = Nothing
			RaiseMessage(SeverityLevel.Error, "CCAXB-0003", "Can't create COM object C5WrapperDN.DIWrapper.", _
				ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Messages are drained before any teardown so that setup problems are reported while the
	''' object still exists. On failure the reference is cleared, so later calls take the Nothing
	''' path.
	''' </summary>
	Private Sub Finish(setupSucceeded As Boolean)
		ProcessNewDIMessages()
		If Not setupSucceeded Then
			Try
				mDIWrapperCOM.Teardown()
			Catch ex As Exception
				RaiseMessage(SeverityLevel.Error, "CCAXB-0008", "Can't teardown DI.", ex.Message)
			End Try
			mDIWrapperCOM = Nothing
			RaiseMessage(SeverityLevel.Error, "CCAXB-0004", "Can't setup DI.")
		Else
			ProcessNewDIMessages()
		End If
	End Sub

	Public ReadOnly Property SetupIsOK() As Boolean
		Get
			Return mDIWrapperCOM IsNot Nothing
		End Get
	End Property

	''' <summary>
	''' Pending messages are drained before Teardown, because they cannot be fetched once the
	''' reference is cleared.
	''' </summary>
	Private Sub Cleanup()
		If mDIWrapperCOM Is Nothing Then
			Exit Sub
		End If
		ProcessNewDIMessages()
		Try
			mDIWrapperCOM.Teardown()
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0008", "Can't teardown DI.", ex.Message)
		End Try
		mDIWrapperCOM = Nothing
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		If mIsDisposed Then
			Exit Sub
		End If
		' Cleanup runs before mIsDisposed is set because ProcessNewDIMessages exits once the flag
		' is true. Swapping these lines would lose the final messages. A second Dispose call does
		' nothing.
		Cleanup()
		GC.SuppressFinalize(Me)
		mIsDisposed = True
	End Sub

	''' <summary>
	''' Fetching also clears the list on the COM side, so each message is raised only once.
	''' </summary>
	Private Sub ProcessNewDIMessages()
		If mIsDisposed Then
			Exit Sub
		End If

		If mDIWrapperCOM Is Nothing Then
			Exit Sub
		End If

		Dim msgStr As String
		Try
			msgStr = mDIWrapperCOM.GetAndClearProblemsList()
			If String.IsNullOrEmpty(msgStr) Then
				Exit Sub
			End If
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0009", "Can't get DI messages.", ex.Message)
			Exit Sub
		End Try

		' Messages arrive tab-separated; for example "a" & Tab & "b" gives two LogOnly messages,
		' and a trailing tab adds an empty one.
		Dim msgStrings() As String = msgStr.Split(ControlChars.Tab)
		For i As Integer = 0 To msgStrings.GetUpperBound(0)
			RaiseMessage(SeverityLevel.LogOnly, "", msgStrings(i))
			Debug.WriteLine(msgStrings(i))
		Next
	End Sub

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Param_IsDBDataIO
	'///////////////////////////////////////////////////////////////////////////
	Public Function Param_IsDBDataIO(ByVal pid As Integer) As Boolean
		' Query pattern: disposed throws, failed setup returns a default, and a COM exception is
		' reported with the PID and then returns the same default.
		If mIsDisposed Then
			Throw New ObjectDisposedException(TypeName(Me))
		End If

		If mDIWrapperCOM Is Nothing Then
			Return False
		End If

		Try
			Return mDIWrapperCOM.Param_IsDBDataIO(pid)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0023", "Can't get Param_IsDBDataIO.", ex.Message, _
				"PID=" & PIDFunctions.PIDToStr(pid))
			Return False
		End Try
	End Function

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Param_IntervalType
	'///////////////////////////////////////////////////////////////////////////
	Public Function Param_IntervalType(pid As Integer) As String
		If mIsDisposed Then
			Throw New ObjectDisposedException(TypeName(Me))
		End If

		If mDIWrapperCOM Is Nothing Then
			Return ""
		End If

		Try
			Return mDIWrapperCOM.Param_IntervalType(pid)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0000", "Can't get Param_IntervalType.", ex.Message, _
				"PID=" & PIDFunctions.PIDToStr(pid))
			Return ""
		End Try
	End Function

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Param_Name
	'///////////////////////////////////////////////////////////////////////////
	Public Function Param_Name(ByVal pid As Integer) As String
		If mIsDisposed Then
			Throw New ObjectDisposedException(TypeName(Me))
		End If

		If mDIWrapperCOM Is Nothing Then
			Return ""
		End If

		Try
			Return mDIWrapperCOM.Param_Name(pid)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0025", "Can't get Param_Name.", ex.Message, _
				"PID=" & PIDFunctions.PIDToStr(pid))
			Return ""
		End Try
	End Function

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Param_DoesExist
	'///////////////////////////////////////////////////////////////////////////
	Public Function Param_DoesExist(ByVal pid As Integer) As Boolean
		If mIsDisposed Then
			Throw New ObjectDisposedException(TypeName(Me))
		End If

		If mDIWrapperCOM Is Nothing Then
			Return False
		End If

		Try
			Return mDIWrapperCOM.Param_DoesExist(pid)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0026", "Can't get Param_DoesExist.", ex.Message, _
				"PID=" & PIDFunctions.PIDToStr(pid))
			Return False
		End Try
	End Function

	'///////////////////////////////////////////////////////////////////////////
	'////////////////////////////////////////// Param_GetDataPointNumeric
	'///////////////////////////////////////////////////////////////////////////
	Public Function Param_GetDataPointNumeric(ByVal tagID As Integer, ByVal tstamp As Date) As DataPointNumeric
		If mIsDisposed Then
			Throw New ObjectDisposedException(TypeName(Me))
		End If

		If mDIWrapperCOM Is Nothing Then
			Return Nothing
		End If

		' These receive the value text and the modified-class code from the call; if the call does
		' not set mcInt, it stays 0.
		Dim valueStr = ""
		Dim mcInt As Integer = 0	'ENUM_DI_MC_ModifiedClass.Unknown
		Try
			mDIWrapperCOM.Param_GetData_String(tagID, tstamp, valueStr, mcInt)
		Catch ex As Exception
			RaiseMessage(SeverityLevel.Error, "CCAXB-0000", "Call to DI.Param_GetData_String failed.", ex.Message, _
				"PID=" & PIDFunctions.PIDToStr(tagID), "TStamp=" & tstamp.ToString)
			Return Nothing
		Finally
			' Runs on both success and failure, so messages produced by the read are forwarded
			' before returning.
			ProcessNewDIMessages()
		End Try

		Dim outDP As New DataPointNumeric(tstamp)
		' Text that is not numeric, such as an empty string, gives a null NValue; "12.5" gives
		' 12.5D.
		If IsNumeric(valueStr) Then
			outDP.NValue = CDec(valueStr)
		Else
			outDP.NValue = Nothing
		End If
		outDP.MC = CType(mcInt, MCEnum)
		Return outDP
	End Function

End Class
