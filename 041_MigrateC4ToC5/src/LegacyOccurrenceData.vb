' Reads occurrence rows of a single type from the Occurrence table of a Jet data database,
' optionally within a time window, and turns each row into a Cedar4OccurrenceRecord.
' GetOccurrenceRecords gets the query text from GetOccurrenceRecords_BuildSQL and opens the
' database and reader through MSJetDB. It resolves the column ordinals once, then makes one record
' per row that has a non-null RecordID. Cedar4OccurrenceRecord also derives a short category code
' from the leading part of its reason text. On any failure the caller receives Nothing instead of
' a partial list.
Imports System.Text
Imports System.Data


''' <summary>
''' RecordID and OccurrenceType are fixed at construction. The other fields are filled by the reader
''' loop and keep their defaults when their column is null.
''' </summary>
Public Class Cedar4OccurrenceRecord
    Public ReadOnly RecordID As Integer
    Public AffectedPID As Integer
    Public OccurrencePID As Integer
    Public ReadOnly OccurrenceType As OccurrenceType
    Public TStamp As Date
    Public PeriodLength As Integer      'number of minutes that defines the length of the occurrence (if known, else 0)
    Public ReasonText As String         'user-entered information explaining the occurrence
    Public ActionText As String         'user-entered information explaining solutions
    Public LimitPID As Integer
    Public Excludable As Boolean

    Public Sub New(ByVal recordID As Integer, ByVal occType As OccurrenceType)
        Me.RecordID = recordID
        Me.OccurrenceType = occType
    End Sub

    ''' <summary>
    ''' Returns the text before the first colon, trimmed and upper-cased, but only when that colon
    ''' sits at index 1 to 3; otherwise it returns Nothing. For "ab : line blocked" the colon is at
    ''' index 3, so the result is "AB". "abcd: x" (colon at 4), ":x" (colon at 0) and empty or
    ''' Nothing text all give Nothing.
    ''' </summary>
    Public ReadOnly Property CategoryCode() As String
        Get
            Dim sCategoryCode As String = Nothing
            If Not String.IsNullOrEmpty(Me.ReasonText) Then
                Dim iIndex As Integer = Me.ReasonText.IndexOf(":"c)
                If (iIndex >= 1) AndAlso (iIndex <= 3) Then
                    sCategoryCode = Me.ReasonText.Substring(0, iIndex).Trim().ToUpper()
                End If
            End If
            Return sCategoryCode
        End Get
    End Property
End Class

Public Class LegacyOccurrenceData
    ''' <summary>
    ''' These are the column names in the Occurrence table, and the ordinal lookups and reads below
    ''' use them.
    ''' </summary>
    Private Const cstrDataDBField_OccRecordID As String = "RecordID"
    Private Const cstrDataDBField_OccAffectedPID As String = "AffectedPID"
    Private Const cstrDataDBField_OccOccurrencePID As String = "OccurrencePID"
    Private Const cstrDataDBField_OccType As String = "OccurrenceType"
    Private Const cstrDataDBField_OccTStamp As String = "TStamp"
    Private Const cstrDataDBField_OccPeriodLength As String = "PeriodLength"
    Private Const cstrDataDBField_OccReasonText As String = "ReasonText"
    Private Const cstrDataDBField_OccActionText As String = "ActionText"
    Private Const cstrDataDBField_OccLimitPID As String = "LimitPID"
    Private Const cstrDataDBField_OccExcludable As String = "Excludable"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every record gets the occType passed in rather than the row's OccurrenceType column, and the
    ''' query filters on that same type. The date arguments follow the same unbounded-side rules as
    ''' the SQL builder. Returns Nothing if the connection or reader can't be obtained or if any
    ''' exception is thrown.
    ''' </summary>
    Public Shared Function GetOccurrenceRecords(ByVal cedarDataDBFilename As String, ByVal startTStamp As Date, ByVal endTStamp As Date, ByVal occType As OccurrenceType) As ICollection(Of Cedar4OccurrenceRecord)
        Try
            'Return-object is a collection of Cedar4OccurrenceRecord-objects
            Dim colRecords As New List(Of Cedar4OccurrenceRecord)()

            Dim sSQL As String = GetOccurrenceRecords_BuildSQL(startTStamp, endTStamp, occType)
            If String.IsNullOrEmpty(sSQL) Then
                'kludge-check, this could happen if the SQL WHERE clause cannot be built
                Return Nothing
            End If

            Using dbConn As IDbConnection = MSJetDB.OpenDB(cedarDataDBFilename)
                If dbConn Is Nothing Then
                    Return Nothing
                End If

                Using dtReader As IDataReader = MSJetDB.GetDataReader(dbConn, sSQL)
                    If dtReader Is Nothing Then
                        Return Nothing
                    End If

                    ' Every column looked up here must exist, because GetOrdinal throws otherwise
                    ' and the outer handler then returns Nothing.
                    Dim iOrdinal_RecordID As Integer = dtReader.GetOrdinal(cstrDataDBField_OccRecordID)
                    Dim iOrdinal_AffectedPID As Integer = dtReader.GetOrdinal(cstrDataDBField_OccAffectedPID)
                    Dim iOrdinal_OccurrencePID As Integer = dtReader.GetOrdinal(cstrDataDBField_OccOccurrencePID)
                    Dim iOrdinal_TStamp As Integer = dtReader.GetOrdinal(cstrDataDBField_OccTStamp)
                    Dim iOrdinal_PeriodLength As Integer = dtReader.GetOrdinal(cstrDataDBField_OccPeriodLength)
                    Dim iOrdinal_ReasonText As Integer = dtReader.GetOrdinal(cstrDataDBField_OccReasonText)
                    Dim iOrdinal_ActionText As Integer = dtReader.GetOrdinal(cstrDataDBField_OccActionText)
                    Dim iOrdinal_LimitPID As Integer = dtReader.GetOrdinal(cstrDataDBField_OccLimitPID)
                    Dim iOrdinal_Excludable As Integer = dtReader.GetOrdinal(cstrDataDBField_OccExcludable)

                    Do While dtReader.Read()
                        Dim objOcc As Cedar4OccurrenceRecord = Nothing
                        Dim iOccID As Integer = 0
                        ' A row with a null RecordID produces no record and is skipped.
                        If Not IsDBNull(dtReader.Item(iOrdinal_RecordID)) Then
                            iOccID = CInt(dtReader.Item(iOrdinal_RecordID))

                            objOcc = New Cedar4OccurrenceRecord(iOccID, occType)
                        End If

                        If Not objOcc Is Nothing Then
                            If Not IsDBNull(dtReader.Item(iOrdinal_AffectedPID)) Then
                                objOcc.AffectedPID = CInt(dtReader.Item(iOrdinal_AffectedPID))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_OccurrencePID)) Then
                                objOcc.OccurrencePID = CInt(dtReader.Item(iOrdinal_OccurrencePID))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_TStamp)) Then
                                objOcc.TStamp = CDate(dtReader.Item(iOrdinal_TStamp))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_PeriodLength)) Then
                                ' PeriodLength is narrowed to Short before it is stored in the
                                ' Integer field. A value beyond the Short range throws, which
                                ' makes the whole call return Nothing.
                                objOcc.PeriodLength = CShort(dtReader.Item(cstrDataDBField_OccPeriodLength))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_ReasonText)) Then
                                objOcc.ReasonText = CStr(dtReader.Item(iOrdinal_ReasonText))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_ActionText)) Then
                                objOcc.ActionText = CStr(dtReader.Item(iOrdinal_ActionText))
                            End If
                            ' LimitPID is taken only for excess-emission occurrences. For other
                            ' types it keeps its default even when the column holds a value.
                            If (occType = OccurrenceType.ExcessEmission) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_LimitPID)) Then
                                objOcc.LimitPID = CInt(dtReader.Item(iOrdinal_LimitPID))
                            End If
                            If Not IsDBNull(dtReader.Item(iOrdinal_Excludable)) Then
                                objOcc.Excludable = CBool(dtReader.Item(iOrdinal_Excludable))
                            End If

                            colRecords.Add(objOcc)
                        End If

                    Loop

                End Using

            End Using

            Return colRecords
        Catch exUnhandled As Exception
            ' Debug builds stop here with the message, while release builds just return Nothing.
            Debug.Assert(False, exUnhandled.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same bound rules as the linearity builder: a start of MinValue means no lower
    ''' bound, and an end of MinValue or MaxValue means no upper bound. Bounds are written as
    ''' month-first invariant text with seconds. The type filter is always added, so the WHERE
    ''' clause is never left out.
    ''' </summary>
    Private Shared Function GetOccurrenceRecords_BuildSQL(ByVal startTime As Date, ByVal endTime As Date, ByVal occType As OccurrenceType) As String
        Dim sWhere As New StringBuilder()
        If startTime <> Date.MinValue Then
            If (endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue) Then
                ' Between includes both ends. The bounds carry seconds and are written month-first,
                ' the order Jet reads date literals between # delimiters in, whatever the culture.
                sWhere.AppendFormat("([TStamp] Between #{0}# And #{1}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            Else
                sWhere.AppendFormat("([TStamp] >= #{0}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            End If
        Else
            If (endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue) Then
                sWhere.AppendFormat("([TStamp] <= #{0}#) ", endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            End If
        End If

        Dim sSQL As New StringBuilder()
        sSQL.Append("SELECT DISTINCTROW * FROM [Occurrence] ")
        If sWhere.Length > 0 Then
            ' The enum is written as its integer value, so the filter compares against the numeric
            ' type stored in the column.
            sSQL.AppendFormat("WHERE (({0}) AND [OccurrenceType]={1}) ", sWhere.ToString(), CInt(occType).ToString())
        Else
            sSQL.AppendFormat("WHERE ([OccurrenceType]={0}) ", CInt(occType).ToString())
        End If
        sSQL.Append(";")

        Return sSQL.ToString()
    End Function

End Class
