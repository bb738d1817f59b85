''' <summary>
''' Shows the settings dialog filled with the caller's values. Only if the user confirms with OK
''' does it write the edited values back through the ByRef parameters and return True. On cancel or
''' close, the arguments keep their input values and the result is False. The form is disposed
''' before returning in both cases.
''' </summary>
Module SYBENOFTPSettings
    Public Function ShowSettingsScreen(ByRef siteName As String, ByREf userName As String, ByRef userPassword As String, ByRef ftpSite As String, ByREf ftpDir As String, ByREF filePrefix As String) As Boolean
        Dim success As Boolean = False
        Dim frmSet As New frmSettings

        With frmSet
            .UserName = userName
            .UserPassword = userPassword
            .SiteName = siteName
            .FTPSite = ftpSite
            .FTPDirectory = ftpDir
            .FilePrefix = filePrefix
        End With

        frmSet.ShowDialog()

        If frmSet.OKConfirmed = True Then
            With frmset
                userName = .UserName
                userPassword = .UserPassword
                siteName = .SiteName
                ftpSite = .FTPSite
                ftpDir = .FTPDirectory
                filePrefix = .FilePrefix
            End With
            success = True
        End If

        frmSet.Dispose()
        frmSet = Nothing

        Return success
    End Function

End Module
