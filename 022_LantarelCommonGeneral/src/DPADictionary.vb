Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
Imports System.Text
Imports DPAContinuityType = Lantarel.Common.General.DataContinuity

Namespace Lantarel.Common.General

    ''' <summary>
    ''' Maps each key to its data-point array. Adds a lookup that returns Nothing instead of
    ''' throwing, and CSV export of all arrays on one shared timeline.
    ''' </summary>
    Public Class DPADictionary
        Inherits Dictionary(Of String, IDPA)
        ''' <summary>
        ''' A missing key or a Nothing key returns Nothing rather than raising KeyNotFoundException
        ''' or ArgumentNullException, so callers must test the result.
        ''' </summary>
        Default Public ReadOnly Property ItemOrNothing(ByVal key As String) As IDPA
            <DebuggerStepThrough()> Get
                Dim value As IDPA = Nothing
                If (key Is Nothing) OrElse Not TryGetValue(key, value) Then
                    Return Nothing
                Else
                    Return value
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the first array in enumeration order, or Nothing when empty. Dictionary does not
        ''' define that order, so callers should rely only on traits every item shares.
        ''' </summary>
        Public ReadOnly Property FirstItem() As IDPA
            Get
                Dim dpa As IDPA
                For Each dpa In Me.Values
                    Return dpa
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Builds one "key=value" line per array, padding keys to the longest key so the equals
        ''' signs line up, then sorts the lines. Example: keys "NOX" and "O2" give "NOX=12" and "O2
        ''' =3".
        ''' </summary>
        Public Sub DebugPrint1Hour(ByVal hourIndex As Integer)
            Dim longestKeyLength As Integer
            ' With no items the bounds are 0 To -1, an empty array, so nothing is built.
            Dim sortedLines(0 To (Me.Values.Count - 1)) As String '0 based
            Dim LineText As StringBuilder = New StringBuilder
            Dim dpa As IDPA
            For Each dpa In Me.Values
                If dpa.Key.Length > longestKeyLength Then longestKeyLength = dpa.Key.Length
            Next
            Dim sortedIndex As Integer = 0
            For Each dpa In Me.Values
                LineText.Length = 0
                LineText.Append(dpa.Key)
                LineText.Append(" "c, longestKeyLength - dpa.Key.Length)
                LineText.Append("="c)
                LineText.Append(dpa.GetValue(hourIndex).ToString)
                sortedLines(sortedIndex) = LineText.ToString
                sortedIndex += 1
            Next
            Array.Sort(Of String)(sortedLines)
            For i As Integer = 0 To sortedLines.GetUpperBound(0)
            Next
        End Sub

        ' Return: True = success, False = failure.
        Public Function WriteToCSV(ByVal filename As String) As Boolean
            ' Writes every interval; no row is filtered out.
            Return WriteToCSV(filename, Nothing, False)
        End Function ' ( ByVal filename As String ) As Boolean

        ' Return: True = success, False = failure.
        Public Function WriteToCSV(ByVal filename As String, _
                                   ByVal onlyShowHoursWithNonzeroDataForTheseKeys As IEnumerable(Of String)) As Boolean
            ' Filters on the given keys, but null or empty values do not count as zero.
            Return WriteToCSV(filename, onlyShowHoursWithNonzeroDataForTheseKeys, False)
        End Function ' ( ByVal filename As String, ByVal onlyShowHoursWithNonzeroDataForTheseKeys As IEnumerable(Of String)) As Boolean

        ' Since CEM data typically has periods of time (but not the entire year) with no 
        ' data, we optionally allow hours with zero data to be left out of the file.
        ' Argument onlyShowHoursWithNonzeroDataForTheseKeys contains the keys to check; an hour 
        ' is left out if one of them is zero and none of them is nonzero.  If you pass Nothing 
        ' every hour is written.
        ' If treatNullOrEmptyStringAsZero is set, a null or empty value is treated as a zero since 
        ' in many CEMs AFTER PROCESSING, a 0 value can be an empty cell (maintenance).
        ' Return: True = success, False = failure.
        Public Function WriteToCSV(ByVal filename As String, _
                               ByVal onlyShowHoursWithNonzeroDataForTheseKeys As IEnumerable(Of String), _
                               ByVal treatNullOrEmptyStringAsZero As Boolean) As Boolean
            ' Hour precision only, so with minute or second intervals several rows share one
            ' timestamp. The "/" is replaced by the current culture's date separator.
            Const TIMESTAMPFORMATSTRING As String = "yyyy/MM/dd HH"
            Dim successField As Boolean = True
            Dim writer As StreamWriter = Nothing
            ' An empty dictionary raises CGL-0058 and returns True without creating or truncating
            ' the file.
            If Me.Count = 0 Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0058", "No DPAs to write.")
                Return True
            End If
            Try
                Dim EarliestBeginDate As DateTime?
                Dim LatestEndDate As DateTime?
                ' The first array's interval sets the step for every row. The loop below rejects
                ' any array that differs, so it does not matter which array comes first.
                Dim intervalGlobal As Microsoft.VisualBasic.DateInterval = Me.FirstItem.Interval.IntervalType
                Dim intervalLengthGlobal As Integer = Me.FirstItem.Interval.IntervalLength
                For Each dpa As IDPA In Me.Values
                    ' Rows run from the earliest BeginDate to the latest EndDate over all arrays,
                    ' so arrays with shorter spans leave blank cells.
                    If Not EarliestBeginDate.HasValue OrElse dpa.BeginDate < EarliestBeginDate Then EarliestBeginDate = dpa.BeginDate
                    If Not LatestEndDate.HasValue OrElse dpa.EndDate > LatestEndDate Then LatestEndDate = dpa.EndDate
                    ' Every array must be cyclic with the same interval type and length. One
                    ' mismatch returns False before the file is opened, leaving any existing file
                    ' as it was.
                    If (dpa.DataPointContinuityType <> DPAContinuityType.Cyclic) OrElse _
                       (dpa.Interval.IntervalType <> intervalGlobal) OrElse (dpa.Interval.IntervalLength <> intervalLengthGlobal) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0059", _
                                                    String.Format("Can't write DPAs to file '{0}'. DPA setups are not compatible.", filename))
                        Return False
                    End If
                Next

                ' Overwrites any existing file, since append is False.
                writer = New StreamWriter(filename, False)

                ' Write a line with headers.  Need to add "mc" after IMC key.
                writer.Write("Timestamp")
                ' A monitor-code array takes two columns, its value and "mc". Each data row must
                ' emit the same pair to keep the columns aligned.
                For Each dpa As IDPA In Me.Values
                    writer.Write(",")
                    writer.Write(dpa.Key)
                    If dpa.IsDataPointTypeIMonitorCode Then writer.Write(",mc")
                Next
                writer.WriteLine()

                ' Now for each hour, write a line of data.
                Dim currentTimestamp As DateTime = EarliestBeginDate.GetValueOrDefault
                Dim value As Object
                ' The end is inclusive. Example: begin 00:00, end 02:00 and a 1-Hour step give
                ' three rows.
                While currentTimestamp <= LatestEndDate.GetValueOrDefault
                    Dim WriteLine1Row As Boolean = True
                    ' An empty key list, as opposed to Nothing, never skips a row because no zero
                    ' can be seen.
                    If onlyShowHoursWithNonzeroDataForTheseKeys IsNot Nothing Then
                        Dim atLeastOneValueIsZero As Boolean = False
                        Dim atLeastOneValueIsNonzero As Boolean = False
                        Dim dpa As IDPA = Nothing
                        For Each key As String In onlyShowHoursWithNonzeroDataForTheseKeys
                            ' Keys that are not in the dictionary are ignored.
                            If Me.TryGetValue(key, dpa) Then
                                value = dpa.GetValue(currentTimestamp)
                                If value IsNot Nothing Then
                                    ' DBNull and empty text count as zero only when the flag is
                                    ' set. Otherwise they neither skip nor keep the row.
                                    If TypeOf value Is System.DBNull Then
                                        If treatNullOrEmptyStringAsZero Then atLeastOneValueIsZero = True
                                    Else
                                        ' This could be either numeric (e.g. 17.6) or text (e.g. "JY35").
                                        Dim valueText As String = value.ToString
                                        If String.IsNullOrEmpty(valueText) Then
                                            If treatNullOrEmptyStringAsZero Then atLeastOneValueIsZero = True
                                        Else
                                            ' Numeric or text.
                                            Dim valueDecimal As Decimal
                                            ' Decimal.TryParse uses the current culture. Text that
                                            ' does not parse counts as neither zero nor nonzero.
                                            If Decimal.TryParse(valueText, valueDecimal) Then
                                                If valueDecimal <> 0 Then
                                                    atLeastOneValueIsNonzero = True
                                                    ' One nonzero value is enough to keep the row, so
                                                    ' the remaining keys are not checked.
                                                    Exit For
                                                ElseIf valueDecimal = 0 Then
                                                    atLeastOneValueIsZero = True
                                                End If ' If valueDecimal <> 0 Then
                                            End If ' If Decimal.TryParse(valueText, valueDecimal) Then
                                        End If ' If String.IsNullOrEmpty(valueText) Then
                                    End If ' TypeOf value Is System.DBNull Then
                                End If ' If value IsNot Nothing Then
                            End If ' If Me.TryGetValue(key, dpa) Then
                        Next ' For Each key As String In onlyShowHoursWithNonzeroDataForTheseKeys
                        ' The row is skipped only when some key was zero and none was nonzero.
                        ' Example: A = 0 with B non-numeric skips the row, while A = 0 with B = 5
                        ' keeps it. If every key is missing or non-numeric, the row is written.
                        If atLeastOneValueIsZero AndAlso Not atLeastOneValueIsNonzero Then WriteLine1Row = False
                    End If ' If onlyShowHoursWithNonzeroDataForTheseKeys IsNot Nothing Then

                    ' Write the current datastring and advance to next date.
                    If WriteLine1Row Then
                        writer.Write(currentTimestamp.ToString(TIMESTAMPFORMATSTRING))
                        For Each dpa As IDPA In Me.Values
                            writer.Write(",")
                            ' Outside an array's own date range its cell stays empty. A
                            ' monitor-code array still gets its empty mc cell so that later
                            ' columns do not shift.
                            If (currentTimestamp >= dpa.BeginDate) AndAlso (currentTimestamp <= dpa.EndDate) Then
                                value = dpa.GetValue(currentTimestamp)
                                If value IsNot Nothing Then writer.Write(value.ToString)
                                If dpa.IsDataPointTypeIMonitorCode Then
                                    writer.Write(",")
                                    ' The monitor code is written as its integer value.
                                    writer.Write(CInt(dpa.GetMC(currentTimestamp)))
                                End If
                            Else
                                If dpa.IsDataPointTypeIMonitorCode Then
                                    writer.Write(",")
                                End If
                            End If
                        Next
                        writer.WriteLine()
                    End If
                    ' With Month, DateAdd clamps to the month's last day. Stepping from the 31st
                    ' lands on a shorter day, and later steps keep that smaller day.
                    currentTimestamp = DateAdd(intervalGlobal, intervalLengthGlobal, currentTimestamp)
                End While
            Catch ex As Exception
                ' Any failure while writing raises CGL-0057 and returns False. The partly written
                ' file is left on disk.
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0057", String.Format("Can't write file '{0}'.", filename))
                Return False
            Finally
                'Make sure writer is closed and disposed (even if an exception was thrown).
                If Not writer Is Nothing Then
                    ' Runs on every exit from the Try, including the early Return False. At that
                    ' point the writer is still Nothing, so nothing is closed.
                    writer.Close()
                    writer = Nothing
                End If
            End Try

            Return successField
        End Function ' WriteToCSV( filename, onlyShowHoursWithNonzeroDataForTheseKeys, treatNullOrEmptyStringAsZero) As Boolean

    End Class

End Namespace
