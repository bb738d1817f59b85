Imports Lantarel.Common.General

''' <summary>
''' The record types of the PA DEP EDR file and the collection that writes them, one record a line.
''' </summary>
Public Module RecordsBase

    ''' <summary>
    ''' A record that sorts by its Key. Locking takes a snapshot of the key.
    ''' </summary>
    Public Interface IKeyed
        ReadOnly Property Key() As String
        Property IsKeyLocked() As Boolean
    End Interface

    ''' <summary>
    ''' One EDR record type. Field IDs are the fields' 1-based start columns.
    ''' </summary>
    Public Interface IRT
        Inherits IKeyed, IComparable(Of IRT)
        ReadOnly Property RTC() As Integer
        ReadOnly Property EDRVersion() As Decimal
        ReadOnly Property FieldDefs() As RecordFieldUtilities.RTFieldDefs
        ReadOnly Property FieldValueDate(ByVal fieldID As Integer) As Date
        ReadOnly Property FieldValueInt(ByVal fieldID As Integer) As Integer?
        ReadOnly Property FieldValueDec(ByVal fieldID As Integer) As Decimal?
        ReadOnly Property FieldValueStr(ByVal fieldID As Integer) As String
        Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Date) As Boolean
        Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Integer?) As Boolean
        Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Decimal?) As Boolean
        Function SetFieldValue(ByVal fieldID As Integer, ByVal value As String) As Boolean
        Function CheckInternalConsistency() As Boolean
        Function AssembleRecordString() As String
        Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean
    End Interface

    ''' <summary>
    ''' The records of one EDR file. WriteToFile writes them one a line in key order (records with
    ''' equal keys in the order they were added).
    ''' </summary>
    Public Class PADEPRecords
        Private mRecords As New List(Of IRT)

        Public Sub Add(ByVal record As IRT)
            mRecords.Add(record)
        End Sub

        Public Function WriteToFile(ByVal path As String) As Boolean
            Try
                Dim sb As New System.Text.StringBuilder
                For Each record As IRT In mRecords.OrderBy(Function(r) r.Key, StringComparer.Ordinal)
                    sb.Append(record.AssembleRecordString()).Append(vbCrLf)
                Next
                IO.File.WriteAllText(path, sb.ToString())
                Return True
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0244", "Error writing EDR file: " & ex.Message, "File=" & path)
                Return False
            End Try
        End Function
    End Class
End Module
