Imports System.Runtime.InteropServices
Namespace Lantarel.Common.General
    Public Class UtilityMethods

        ''' <summary>
        ''' Starts  App to open file filename
        ''' </summary>
        ''' <param name="filename">Filename to open</param>
        ''' <remarks>If app for file cannot be found, shows windows dialog</remarks>
        Public Shared Function OpenFileWithApp(ByVal filename As String, Optional ByVal hwnd As Integer = 0) As Boolean
            Dim iRetVal As Integer
            ' An empty operation makes ShellExecute use the file's default action, which opens it in
            ' its associated application. Empty rather than null strings: Mono cannot pass a null by reference.
            iRetVal = APIShellExecute(hwnd, "", filename, "", "", vbNormalFocus)
            ' Return values below 32 are ShellExecute error codes.
            Return (iRetVal >= 32)
        End Function

        Private Sub New()
        End Sub
        ''' <summary>
        ''' Declare Auto lets the runtime choose the ANSI or Unicode entry point for ShellExecute.
        ''' </summary>
        Private Declare Auto Function APIShellExecute Lib "shell32.dll" Alias "ShellExecute" (ByVal hWnd As Integer, _
        ByVal lpOperation As String, _
        ByVal lpFile As String, _
        ByVal lpParameters As String, _
        ByVal lpDirectory As String, _
        ByVal nShowCmd As Integer) As Integer
    End Class
End Namespace
