Imports System.IO
Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.OfficialData

    ''' <summary>
    ''' Tells which files of a folder are monitoring plans or emissions files, and for whom.
    ''' </summary>
    Public Class FileScanner

        Public Enum ScannedFileType
            Unknown
            EMData
            Monplan
        End Enum

        ''' <summary>
        ''' One scanned file. EmYear and EmQuarter are set for emissions files only.
        ''' </summary>
        Public Class FileScanResults
            Public Filename As String
            Public FileType As ScannedFileType = ScannedFileType.Unknown
            Public Oris As Integer
            Public USPIDs As String() = New String() {}
            Public EmYear As Integer?
            Public EmQuarter As Integer?
        End Class

        ''' <summary>
        ''' One result per file in the folder, in listing order; Nothing when the folder can't be
        ''' listed. Flat EDR files count as Unknown.
        ''' </summary>
        Public Shared Function ScanFolder(ByVal folderName As String, ByVal raiseErrorMsgs As Boolean) As IList(Of FileScanResults)
            Dim fileNames() As String
            Try
                fileNames = Directory.GetFiles(folderName)
            Catch ex As Exception
                If raiseErrorMsgs Then RaiseMessage(SeverityLevel.Warning, "BOD-0150", "Can't access files in folder.", "Folder=" & folderName, ex.Message)
                Return Nothing
            End Try

            Dim results As New List(Of FileScanResults)
            For Each fileName As String In fileNames
                Dim result As New FileScanResults With {.Filename = fileName}
                Dim mpWrapper As New MonPlanWrapper
                If mpWrapper.ReadFromFile(fileName, raiseErrorMsgs) Then
                    result.FileType = ScannedFileType.Monplan
                    result.Oris = mpWrapper.RawMP.ORISCode_
                    result.USPIDs = (From location In mpWrapper.RawMP.MonitoringLocationData Select location.USPID).ToArray
                Else
                    Dim emFile As New HistoryEmissionFile(fileName, raiseErrorMsgs)
                    If emFile.FileFormat <> HistoryFileFormatVersion.Unknown AndAlso emFile.FileFormat <> HistoryFileFormatVersion.EDR Then
                        result.FileType = ScannedFileType.EMData
                        result.Oris = emFile.ORIS
                        result.USPIDs = emFile.UnitStackPipeIDs
                        result.EmYear = emFile.FirstDateInQuarter.Year
                        result.EmQuarter = CalendarRoutines.GetQuarterNumber(emFile.FirstDateInQuarter)
                    End If
                End If
                results.Add(result)
            Next
            Return results
        End Function

    End Class

End Namespace
