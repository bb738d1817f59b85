' Holds the command-line switch strings and scans the program's arguments for the one that turns
' off the splash screen.
Namespace Lantarel.Breeze.UI
Module Constants
    ' Command line options, these should not be language dependant
    Public Const CmdLineOption_NoSplashScreen As String = "/nologo" ' also handled internally by VB runtime
    Public Const CmdLineOption_AutoEM As String = "/autoEM"
    Public Const CmdLineOption_ORIS As String = "/oris="
    Public Const CmdLineOption_ORIS2 As String = "/o="
    Public Const CmdLineOption_Unit As String = "/unit="
    Public Const CmdLineOption_Unit2 As String = "/uspid="
    Public Const CmdLineOption_Unit3 As String = "/u="
    Public Const CmdLineOption_Year As String = "/year="
    Public Const CmdLineOption_Year2 As String = "/y="
    Public Const CmdLineOption_Quarter As String = "/q="
    Public Const CmdLineOption_DestFile As String = "/dest="
    Public Const CmdLineOption_DestFile2 As String = "/d="
    Public Const CmdLineOption_Copy As String = "/copy"
    Public Const CmdLineOption_NoXmlComments As String = "/nocomment"

    Public Function IsSplashScreenDeniedOnCmdLine() As Boolean
        For Each param As String In My.Application.CommandLineArgs
            ' Matching is a case-insensitive prefix test, so "/NOLOGO" counts, and so does any
            ' longer argument starting with "/nologo", such as "/nologo2"; the first match ends
            ' the scan.
            If param.StartsWith(CmdLineOption_NoSplashScreen, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        ' Reached when no argument matches, including when the command line is empty.
        Return False
    End Function

End Module
End Namespace
