' Shows a message box that closes itself after a given number of milliseconds, through the user32
' MessageBoxTimeoutA function, and returns the button pressed as a MsgBoxResult. On timeout the
' caller's defaultResult is returned; if the native call throws, a plain MsgBox without timeout is
' shown instead.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Lantarel.Common.General
Public Class MsgBoxMethods

	Private Sub New()
	End Sub

	<DllImport("user32.dll", EntryPoint:="MessageBoxTimeoutA", ExactSpelling:=True, _
	 CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Private Shared Function APIMessageBoxTimeout( _
	  ByVal hwnd As Integer, _
	  <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpText As String, _
	  <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpCaption As String, _
	  ByVal uType As Integer, _
	  ByVal wLanguageID As Integer, _
	  ByVal lngMilliseconds As Integer) As Integer
	End Function

	Private Const MB_SETFOREGROUND As Integer = &H10000
	''' <summary>
	''' Return code of the native call when the timeout expired before any button was pressed.
	''' </summary>
	Private Const MB_TIMEDOUT As Integer = &H7D00

	'-----

	Public Shared Function MsgBoxTimeout(ByVal owner As Windows.Forms.Form, _
	 ByVal text As String, _
	 Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
	 Optional ByVal title As String = Nothing, _
	 Optional ByVal milliseconds As Integer = -1, _
	 Optional ByVal defaultResult As MsgBoxResult = MsgBoxResult.Ok _
	 ) As MsgBoxResult

		Try
			Dim hwnd As Integer = 0
			Dim buttonsAndFlags As Integer = CInt(buttons)
			If Not (owner Is Nothing) Then
				hwnd = owner.Handle.ToInt32()
			Else
				' With no owner window, the box is forced to the foreground so it does not open
				' hidden behind other windows.
				buttonsAndFlags = buttonsAndFlags Or MB_SETFOREGROUND
			End If

			If title Is Nothing Then title = ""

			' Values below -1 become -1, the same value the parameter defaults to.
			If milliseconds < -1 Then milliseconds = -1


			Dim APIresult As Integer = APIMessageBoxTimeout( _
			 hwnd, text, title, buttonsAndFlags, 0, milliseconds)
			If APIresult = MB_TIMEDOUT Then
				Return defaultResult
			Else
				' Other return codes are cast directly, since MsgBoxResult values match the native
				' button IDs.
				Return CType(APIresult, MsgBoxResult)
			End If

		Catch ex As Exception
			Return MsgBox(text, buttons, title)
		End Try

	End Function

End Class
End Namespace
