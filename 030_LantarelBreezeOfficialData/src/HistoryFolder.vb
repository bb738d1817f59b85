' Scans one folder and sorts its files into official emission files and QA/certification files,
' reporting problems through RaiseMessage and progress through an event. ParseFiles first reads
' each file as an emission file, and only when that gives an unknown format does it try a QA/cert
' read; a file neither reader accepts is reported. Both collections are created empty in the
' constructor and stay empty until ParseFiles fills them. The Boolean result is False if any
' warning was raised, although parsing goes on past problems with single files.
Imports System.IO
Imports Lantarel.Common
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.OfficialData

    Public Class HistoryFolder

        Private mFolderName As String
        ''' <summary>
        ''' Keyed by each emission file's Key; a file whose key is already present is rejected as a
        ''' duplicate.
        ''' </summary>
        Private mEmissionFiles As HistoryEmissionFileCollection
        Private mQACertFiles As HistoryQACertFileCollection

        ''' <summary>
        ''' Create a new object for the given folder.
        ''' </summary>
        ''' <param name="folderName">The full path and name of the folder containing XML emission files.</param>
        Sub New(ByVal folderName As String)

            mFolderName = folderName

            'Initialize collections
            mEmissionFiles = New HistoryEmissionFileCollection
            mQACertFiles = New HistoryQACertFileCollection

        End Sub

        ''' <summary>
        ''' Raised each time a file in the folder has been parsed.
        ''' </summary>
        Public Event ParseFolderProgressChanged(ByVal sender As Object, ByVal e As HistoryFileParsedEvent)

        ''' <summary>
        ''' The full path and name of the folder containing xml files.
        ''' </summary>
        ReadOnly Property FolderName() As String
            Get
                Return mFolderName
            End Get
        End Property

        ReadOnly Property EmissionFiles() As HistoryEmissionFileCollection
            Get
                Return mEmissionFiles
            End Get
        End Property

        ReadOnly Property QACertFiles() As HistoryQACertFileCollection
            Get
                Return mQACertFiles
            End Get
        End Property

        ''' <summary>
        ''' The collections are added to and never cleared, so a second call finds every emission
        ''' key already present and reports each of those files as a duplicate.
        ''' </summary>
        Public Function ParseFiles() As Boolean

            Dim bolSuccess As Boolean
            bolSuccess = True

            'Get list of files in folder
            Dim strFileList() As String
            ' If the folder can't be listed, the method returns False at once and raises no
            ' progress event.
            Try
                strFileList = Directory.GetFiles(mFolderName)
            Catch ex As Exception
                RaiseMessage(SeverityLevel.Warning, "BDI-0283", "Can't access files in official data folder.", New String() {"Folder=" + mFolderName, ex.Message})
                Return False
            End Try

            'Parse each file
            Dim intNumberOfFiles As Integer = strFileList.Length
            Dim intFilesParsed As Integer = 0

            For Each strFileName As String In strFileList
                ' Every file is tried as an emission file first, whatever its name or extension.
                Dim objEmissionsFile As New HistoryEmissionFile(strFileName, False)
                If objEmissionsFile.FileFormat <> HistoryFileFormatVersion.Unknown Then
                    If mEmissionFiles.ContainsKey(objEmissionsFile.Key) Then
                        ' The duplicate is not added, but the loop goes on with the next file.
                        RaiseMessage(SeverityLevel.Warning, "BOD-0116", "Duplicate file found in official data folder.", New String() {"Folder=" & mFolderName, "File=" & strFileName, "Key=" & objEmissionsFile.Key})
                        bolSuccess = False
                    Else
                        mEmissionFiles.Add(objEmissionsFile.Key, objEmissionsFile)
                    End If
                End If
                ' Reached only when the emission reader did not recognize the file, so no file is
                ' stored in both collections.
                If objEmissionsFile.FileFormat = HistoryFileFormatVersion.Unknown Then
                    Dim objQACertFile As New HistoryQACertFile(strFileName)
                    If objQACertFile.FileFormat <> HistoryFileFormatVersion.Unknown Then
                        mQACertFiles.Add(objQACertFile)
                    Else
                        ' A file that neither reader recognizes ends up here.
                        RaiseMessage(SeverityLevel.Warning, "BOD-0115", String.Format("Error parsing file {0}.", strFileName))
                        bolSuccess = False
                    End If
                End If

                intFilesParsed = intFilesParsed + 1
                ' Progress uses floating division and is rounded by CInt: with 3 files the events
                ' carry 33, 67 and 100. An empty folder never enters the loop, so the division by
                ' zero is not reached.
                RaiseEvent ParseFolderProgressChanged(Me, New HistoryFileParsedEvent(CInt((100 * intFilesParsed) / intNumberOfFiles), strFileName))
            Next

            'Make sure we don't have 2 emission files for same quarter, ORIS, unit stack pipe.
            For i As Integer = 1 To mEmissionFiles.Count - 1
                ' Compares each stored emission file with the one stored before it, so only
                ' adjacent entries with equal keys are flagged.
                If mEmissionFiles.Values(i).Key = mEmissionFiles.Values(i - 1).Key Then
                    RaiseMessage(SeverityLevel.Warning, "BDI-0284", "Multiple official emission files exist for the same quarter, ORIS, and unit/stack/pipe ID.", New String() {"File1=" & mEmissionFiles.Values(i - 1).Filename, "File2=" & mEmissionFiles.Values(i).Filename, "Key=" & mEmissionFiles.Values(i).Key})
                    bolSuccess = False
                End If
            Next

            Return bolSuccess

        End Function

    End Class

    ''' <summary>
    ''' Event arguments for ParseFolderProgressChanged: the rounded percentage of the folder's files
    ''' processed so far and the path of the file just processed; ToString yields only the path.
    ''' </summary>
    Public Class HistoryFileParsedEvent
        Inherits EventArgs

        Public PercentDone As Integer
        Public FileParsed As String

        Sub New(ByVal percentage As Integer, ByVal filename As String)
            PercentDone = percentage
            FileParsed = filename
        End Sub

        Public Overrides Function ToString() As String
            Return FileParsed
        End Function

    End Class

End Namespace
