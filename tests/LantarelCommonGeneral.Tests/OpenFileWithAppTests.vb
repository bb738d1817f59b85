Imports System.IO
Imports Lantarel.Common.General

Public Class OpenFileWithAppTests

    <Fact>
    Public Sub FileIsHandedToTheDesktopOpener()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "open-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        Try
            Dim report As String = Path.Combine(folder, "report.txt")
            File.WriteAllText(report, "x")
            Dim opener As String = Path.Combine(folder, "xdg-open")
            File.WriteAllText(opener, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & folder & "/opened""" & vbLf)
            Process.Start("chmod", "+x """ & opener & """").WaitForExit()
            Environment.SetEnvironmentVariable("PATH", folder & ":" & oldPath)

            Assert.False(UtilityMethods.OpenFileWithApp(Path.Combine(folder, "missing.txt")))
            Assert.True(UtilityMethods.OpenFileWithApp(report))
            Dim opened As String = Path.Combine(folder, "opened")
            For i As Integer = 1 To 50
                If File.Exists(opened) AndAlso File.ReadAllText(opened).Trim() <> "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(report, File.ReadAllText(opened).Trim())
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class

Public Class MsgBoxTimeoutTests

    <Fact>
    Public Sub AnUnansweredTimedBoxGivesTheDefaultResult()
        Dim started As Date = Date.Now
        Assert.Equal(MsgBoxResult.Cancel, MsgBoxMethods.MsgBoxTimeout(Nothing, "Job failed", MsgBoxStyle.OkCancel, "Breeze", 300, MsgBoxResult.Cancel))
        Assert.True((Date.Now - started).TotalMilliseconds >= 250)
    End Sub

End Class
