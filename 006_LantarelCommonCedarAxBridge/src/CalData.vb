' Reads calibration results from a Jet database file into CalRecord objects, one per row that has
' a CalibrationID. GetCalRecords gets its query text from GetCalRecords_BuildSQL, opens the file
' through MSJetDB, and looks up each column's ordinal once. It then copies every non-null column
' of each row into a new CalRecord. The query selects every Calibration column plus a timestamp
' cut to the whole minute, filtered by an optional time window, CID, MID and CalPID lists and
' online state. Any exception is reported through MessageRaising and turned into Nothing, so
' callers must tell Nothing (failure) apart from an empty collection (no matching rows).
Imports Lantarel.Common.General

''' <summary>
''' One calibration row. A column that was null in the database leaves its field at the type
''' default, while the nullable fields stay Nothing so a missing value can be told apart from a real
''' zero.
''' </summary>
Public Class CalRecord
    Public Tag As Object
    ''' <summary>
    ''' Set only by the constructor, from the CalibrationID column.
    ''' </summary>
    Public ReadOnly RecordID As Integer
    Public AffectedPID As Integer
    Public CalPID As Integer
    ''' <summary>
    ''' Filled from the AdjTStamp alias rather than the raw TStamp column, so seconds are dropped: a
    ''' row stamped 08:07:59 arrives here as 08:07:00.
    ''' </summary>
    Public TStamp As DateTime
    Public DahsTStamp As DateTime
    Public Regs As CalRegs
    Public AnalyzerScale As CalAnalyzerScale
    Public GasLevel As CalGasLevel
    ''' <summary>
    ''' Left Nothing when the column is null, which makes AbsoluteDiffRA and AbsoluteDiffRAPercent
    ''' return Nothing as well.
    ''' </summary>
    Public ReferenceValue As Single?
    Public MeasuredValue As Single?
    Public AllowableDrift As Single?
    Public AbsoluteDrift As Boolean
    Public InstrumentSpan As Single?
    Public FailAbove As Boolean
    Public FailBelow As Boolean
    Public FailOOC As Boolean
    Public FailOOC5Day As Boolean
    Public Manual As Boolean
    ''' <summary>
    ''' Starts as Unknown from the constructor and is replaced only when the Online column is
    ''' non-null.
    ''' </summary>
    Public OnlineStatus As CalOnlineStatus
    Public CID As String
    Public MID As String
    ''' <summary>
    ''' Stays Nothing when the InjectionEndTStamp column is absent from the table or is null.
    ''' </summary>
    Public InjEndTStamp As Date?
    Public CylinderID As String
    Public CylinderExpirationDate As Date?
    Public CylinderVendorID As String
    Public CylinderGasTypeCode As String
    ''' <summary>
    ''' Stays Nothing when the cylinder columns are absent, so Nothing means no information rather
    ''' than not expired.
    ''' </summary>
    Public CylinderExpired As Boolean?

    Public Sub New(ByVal recordID As Integer)
        Me.RecordID = recordID
        Me.OnlineStatus = CalOnlineStatus.Unknown
    End Sub


    ''' <summary>
    ''' True when any one of the four fail flags is set. AbsoluteDrift, Manual and CylinderExpired
    ''' play no part in it.
    ''' </summary>
    Public ReadOnly Property Fail() As Boolean
        Get
            Return FailAbove OrElse FailBelow OrElse FailOOC OrElse FailOOC5Day
        End Get
    End Property

    ''' <summary>
    ''' Needs both values, otherwise the getter falls through and returns Nothing. For example,
    ''' reference 100 and measured 97.5 give 2.5, and so do reference 97.5 and measured 100.
    ''' </summary>
    ReadOnly Property AbsoluteDiffRA() As Single?
        Get
            If ReferenceValue.HasValue AndAlso MeasuredValue.HasValue Then
                Return Math.Abs(ReferenceValue.Value - MeasuredValue.Value)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Expresses the difference as a percentage of span: a difference of 2.5 on a span of 50 gives
    ''' 5. With a span of zero, Single division gives Infinity, or NaN when the difference is also
    ''' zero.
    ''' </summary>
    ReadOnly Property AbsoluteDiffRAPercent() As Single?
        Get
            If InstrumentSpan.HasValue Then
                Dim absDiff As Single? = AbsoluteDiffRA
                If absDiff.HasValue Then
                    Return (absDiff.Value / InstrumentSpan.Value) * 100
                End If
            End If
        End Get
    End Property
End Class

''' <summary>
''' Shared query helpers only; the private constructor keeps the class from being instantiated.
''' </summary>
Public Class CalData
    ''' <summary>
    ''' The same alias is written into the SELECT and used for the ordinal lookup, so both must keep
    ''' the same name.
    ''' </summary>
    Private Const cFieldNameForAdjustedCalTStamp As String = "AdjTStamp"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a list in the query's sort order, possibly empty, or Nothing when opening, reading
    ''' or building fails. The optional arrays act as filters only when they are non-empty.
    ''' </summary>
    Public Shared Function GetCalRecords( _
                            ByVal cedarDataDBFilename As String, _
                            ByVal startTStamp As DateTime, _
                            ByVal endTStamp As DateTime, _
                            ByVal includeOfflineCals As Boolean, _
                            Optional ByVal calPIDs() As Integer = Nothing, _
                            Optional ByVal CIDs() As String = Nothing, _
                            Optional ByVal MIDs() As String = Nothing _
                        ) As ICollection(Of CalRecord)

        Try
            Dim ret As New List(Of CalRecord)

            Dim strSQL As String = GetCalRecords_BuildSQL(startTStamp, endTStamp, includeOfflineCals, calPIDs, CIDs, MIDs)
            If String.IsNullOrEmpty(strSQL) Then Return Nothing

            ' The Using blocks close the reader and the connection on the early Return Nothing
            ' paths as well as on exceptions.
            Using db As IDbConnection = MSJetDB.OpenDB(cedarDataDBFilename)
                If db Is Nothing Then Return Nothing

                Using dr As IDataReader = MSJetDB.GetDataReader(db, strSQL)
                    If dr Is Nothing Then Return Nothing

                    ' Required columns are resolved once before the loop. If any one is missing,
                    ' GetOrdinal throws and the outer Catch turns the whole call into Nothing.
                    Dim recordIDOrdinal As Integer = dr.GetOrdinal("CalibrationID")
                    Dim affectedPIDOrdinal As Integer = dr.GetOrdinal("PID")
                    Dim calPIDOrdinal As Integer = dr.GetOrdinal("CalPID")
                    Dim tstampOrdinal As Integer = dr.GetOrdinal(cFieldNameForAdjustedCalTStamp)
                    Dim dahsTStampOrdinal As Integer = dr.GetOrdinal("DahsTStamp")
                    Dim regsOrdinal As Integer = dr.GetOrdinal("Regs")
                    Dim analyzerScaleOrdinal As Integer = dr.GetOrdinal("AnalyzerScale")
                    Dim gasLevelOrdinal As Integer = dr.GetOrdinal("GasLevel")
                    Dim refValueOrdinal As Integer = dr.GetOrdinal("RefValue")
                    Dim measValueOrdinal As Integer = dr.GetOrdinal("MeasValue")
                    Dim allowableDriftOrdinal As Integer = dr.GetOrdinal("AllowableDrift")
                    Dim absoluteDriftOrdinal As Integer = dr.GetOrdinal("AbsoluteDrift")
                    Dim instrumentSpanOrdinal As Integer = dr.GetOrdinal("InstrumentSpan")
                    Dim failAboveOrdinal As Integer = dr.GetOrdinal("FailAbove")
                    Dim failBelowOrdinal As Integer = dr.GetOrdinal("FailBelow")
                    Dim failOOCOrdinal As Integer = dr.GetOrdinal("FailOOC")
                    Dim failOOC5DayOrdinal As Integer = dr.GetOrdinal("FailOOC5Day")
                    Dim manualOrdinal As Integer = dr.GetOrdinal("Manual")
                    Dim onlineOrdinal As Integer = dr.GetOrdinal("Online")
                    Dim cidOrdinal As Integer = dr.GetOrdinal("CID")
                    Dim midOrdinal As Integer = dr.GetOrdinal("MID")
                    Dim injEndTStampOrdinal As Integer
                    ' InjectionEndTStamp is optional. If it can't be found, the ordinal is set to
                    ' -1 and the loop skips it.
                    Try
                        injEndTStampOrdinal = dr.GetOrdinal("InjectionEndTStamp")
                    Catch ex As Exception
                        injEndTStampOrdinal = -1
                    End Try
                    Dim cylinderIDOrdinal As Integer
                    Dim cylinderExpDateOrdinal As Integer
                    Dim cylinderVendorOrdinal As Integer
                    Dim cylinderGasTypeCodeOrdinal As Integer
                    Dim cylinderExpiredOrdinal As Integer
                    ' The five cylinder columns are treated as a group. If any single lookup
                    ' fails, all five ordinals become -1, even those already found.
                    Try
                        cylinderIDOrdinal = dr.GetOrdinal("CylinderID")
                        cylinderExpDateOrdinal = dr.GetOrdinal("CylinderExpDate")
                        cylinderVendorOrdinal = dr.GetOrdinal("CylinderVendorID")
                        cylinderGasTypeCodeOrdinal = dr.GetOrdinal("GasTypeCode")
                        cylinderExpiredOrdinal = dr.GetOrdinal("FailExpiredCylinder")
                    Catch ex As Exception
                        cylinderIDOrdinal = -1
                        cylinderExpDateOrdinal = -1
                        cylinderVendorOrdinal = -1
                        cylinderGasTypeCodeOrdinal = -1
                        cylinderExpiredOrdinal = -1
                    End Try

                    While dr.Read()
                        Dim rec As CalRecord = Nothing
                        Dim recID As Integer = 0

                        ' A row with a null CalibrationID is skipped entirely, because a record
                        ' can't be built without its ID.
                        If Not IsDBNull(dr(recordIDOrdinal)) Then
                            recID = dr(recordIDOrdinal)
                            rec = New CalRecord(recID)
                        End If

                        If rec IsNot Nothing Then
                            ' Each field is assigned only when its column is non-null. The Object
                            ' values are converted implicitly to the field's type, so a type
                            ' mismatch throws and ends the whole read in the outer Catch.
                            If Not IsDBNull(dr(affectedPIDOrdinal)) Then
                                rec.AffectedPID = dr(affectedPIDOrdinal)
                            End If

                            If Not IsDBNull(dr(calPIDOrdinal)) Then
                                rec.CalPID = dr(calPIDOrdinal)
                            End If

                            If Not IsDBNull(dr(tstampOrdinal)) Then
                                rec.TStamp = dr(tstampOrdinal)
                            End If

                            If Not IsDBNull(dr(dahsTStampOrdinal)) Then
                                rec.DahsTStamp = dr(dahsTStampOrdinal)
                            End If

                            If Not IsDBNull(dr(regsOrdinal)) Then
                                rec.Regs = dr(regsOrdinal)
                            End If

                            If Not IsDBNull(dr(analyzerScaleOrdinal)) Then
                                rec.AnalyzerScale = dr(analyzerScaleOrdinal)
                            End If

                            If Not IsDBNull(dr(gasLevelOrdinal)) Then
                                rec.GasLevel = dr(gasLevelOrdinal)
                            End If

                            If Not IsDBNull(dr(refValueOrdinal)) Then
                                ' CSng narrows whatever numeric type the column holds, which may
                                ' round larger or more precise values.
                                rec.ReferenceValue = CSng(dr(refValueOrdinal))
                            End If

                            If Not IsDBNull(dr(measValueOrdinal)) Then
                                rec.MeasuredValue = CSng(dr(measValueOrdinal))
                            End If

                            If Not IsDBNull(dr(allowableDriftOrdinal)) Then
                                rec.AllowableDrift = CSng(dr(allowableDriftOrdinal))
                            End If

                            If Not IsDBNull(dr(absoluteDriftOrdinal)) Then
                                rec.AbsoluteDrift = dr(absoluteDriftOrdinal)
                            End If

                            If Not IsDBNull(dr(instrumentSpanOrdinal)) Then
                                rec.InstrumentSpan = CSng(dr(instrumentSpanOrdinal))
                            End If

                            If Not IsDBNull(dr(failAboveOrdinal)) Then
                                rec.FailAbove = dr(failAboveOrdinal)
                            End If

                            If Not IsDBNull(dr(failBelowOrdinal)) Then
                                rec.FailBelow = dr(failBelowOrdinal)
                            End If

                            If Not IsDBNull(dr(failOOCOrdinal)) Then
                                rec.FailOOC = dr(failOOCOrdinal)
                            End If

                            If Not IsDBNull(dr(failOOC5DayOrdinal)) Then
                                rec.FailOOC5Day = dr(failOOC5DayOrdinal)
                            End If

                            If Not IsDBNull(dr(manualOrdinal)) Then
                                rec.Manual = dr(manualOrdinal)
                            End If

                            If Not IsDBNull(dr(onlineOrdinal)) Then
                                ' The raw Online value is converted to CalOnlineStatus. A null
                                ' leaves the Unknown set by the constructor.
                                rec.OnlineStatus = dr(onlineOrdinal)
                            End If

                            If Not IsDBNull(dr(cidOrdinal)) Then
                                rec.CID = dr(cidOrdinal)
                            End If

                            If Not IsDBNull(dr(midOrdinal)) Then
                                rec.MID = dr(midOrdinal)
                            End If

                            ' Testing for greater than zero is enough, because ordinal 0 always
                            ' belongs to the computed AdjTStamp column that comes before the *
                            ' columns.
                            If injEndTStampOrdinal > 0 Then
                                If Not IsDBNull(dr(injEndTStampOrdinal)) Then
                                    rec.InjEndTStamp = CDate(dr(injEndTStampOrdinal))
                                End If
                            End If

                            If cylinderIDOrdinal > 0 Then
                                If Not IsDBNull(dr(cylinderIDOrdinal)) Then
                                    ' Cylinder strings are trimmed of surrounding spaces before
                                    ' they are stored.
                                    rec.CylinderID = CStr(dr(cylinderIDOrdinal)).Trim
                                End If
                                If Not IsDBNull(dr(cylinderExpDateOrdinal)) Then
                                    rec.CylinderExpirationDate = CDate(dr(cylinderExpDateOrdinal))
                                End If
                                If Not IsDBNull(dr(cylinderVendorOrdinal)) Then
                                    rec.CylinderVendorID = CStr(dr(cylinderVendorOrdinal)).Trim
                                End If
                                If Not IsDBNull(dr(cylinderGasTypeCodeOrdinal)) Then
                                    rec.CylinderGasTypeCode = CStr(dr(cylinderGasTypeCodeOrdinal)).Trim
                                End If
                                If Not IsDBNull(dr(cylinderExpiredOrdinal)) Then
                                    rec.CylinderExpired = CBool(dr(cylinderExpiredOrdinal))
                                End If
                            End If

                            ' Records are added in reader order, which follows the ORDER BY built
                            ' in GetCalRecords_BuildSQL.
                            ret.Add(rec)
                        End If

                    End While
                End Using
            End Using

            Return ret
        Catch ex As Exception
            ' Any failure is reported as a warning carrying the exception text, and callers
            ' receive Nothing instead of a partial list.
            MessageRaising.RaiseMessage(SeverityLevel.Warn, "CCAXB-0083", "Can't retrieve calibration records.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the WHERE conditions in sb and joins them with AND, then wraps them in the SELECT and
    ''' ORDER BY. The result is never empty.
    ''' </summary>
    Private Shared Function GetCalRecords_BuildSQL( _
                                ByVal startTime As DateTime, _
                                ByVal endTime As DateTime, _
                                ByVal includeOfflineCals As Boolean, _
                                ByVal calPIDs() As Integer, _
                                ByVal CIDs() As String, _
                                ByVal MIDs() As String _
                            ) As String
        Dim sb As New System.Text.StringBuilder

        ' Comparing a DateTime with Nothing tests it against DateTime.MinValue, so a default start
        ' means no lower bound. An end of MinValue or MaxValue means no upper bound. Both bounds
        ' set gives Between; only one set gives >= or <=; neither set gives no time condition at
        ' all.
        If startTime <> Nothing Then
            If endTime <> Nothing AndAlso endTime <> DateTime.MaxValue Then
                ' The bounds carry seconds and are written month-first, the order the engine
                ' reads date literals in, whatever the machine culture.
                sb.AppendFormat("([TStamp] Between #{0}# And #{1}#) ", ToJetDateLiteral(startTime), ToJetDateLiteral(endTime))
            Else
                sb.AppendFormat("([TStamp] >= #{0}#) ", ToJetDateLiteral(startTime))
            End If
        ElseIf endTime <> Nothing AndAlso endTime <> DateTime.MaxValue Then
            sb.AppendFormat("([TStamp] <= #{0}#) ", ToJetDateLiteral(endTime))
        End If

        ' Each CID is quoted, with any embedded single quote doubled. Rows whose CID is null also
        ' pass this filter.
        If CIDs IsNot Nothing AndAlso CIDs.Length > 0 Then
            Dim sb2 As New Text.StringBuilder
            For i As Integer = 0 To CIDs.GetUpperBound(0)
                If sb2.Length > 0 Then sb2.Append(","c)
                sb2.Append("'"c)
                sb2.Append(Replace(CIDs(i), "'", "''"))
                sb2.Append("'"c)
            Next

            If sb.Length > 0 Then sb.Append(" AND ")
            sb.AppendFormat("([CID] IN ({0}) OR ([CID] Is Null)) ", sb2.ToString())
        End If

        ' Built the same way as the CID filter, and it likewise keeps rows whose MID is null.
        If MIDs IsNot Nothing AndAlso MIDs.Length > 0 Then
            Dim sb2 As New Text.StringBuilder
            For i As Integer = 0 To MIDs.GetUpperBound(0)
                If sb2.Length > 0 Then sb2.Append(","c)
                sb2.Append("'"c)
                sb2.Append(Replace(MIDs(i), "'", "''"))
                sb2.Append("'"c)
            Next

            If sb.Length > 0 Then sb.Append(" AND ")
            sb.AppendFormat("([MID] IN ({0}) or ([MID] Is Null)) ", sb2.ToString())
        End If

        ' CalPIDs are integers, so they are written without quotes. Unlike CID and MID, rows with
        ' a null CalPID are not kept.
        If calPIDs IsNot Nothing AndAlso calPIDs.Length > 0 Then
            Dim sb2 As New Text.StringBuilder
            For i As Integer = 0 To calPIDs.GetUpperBound(0)
                If i > 0 Then sb2.Append(",")
                sb2.Append(calPIDs(i).ToString())
            Next

            If sb.Length > 0 Then sb.Append(" AND ")
            sb.AppendFormat("([CalPID] IN ({0})) ", sb2.ToString())
        End If

        ' Without offline calibrations, only rows whose Online value is 14 or null are kept.
        If Not includeOfflineCals Then
            If sb.Length > 0 Then sb.Append(" AND ")
            sb.Append("([Online] = 14 OR [Online] IS NULL) ")
        End If

        Dim ret As New Text.StringBuilder
        ' The leading expression rebuilds TStamp from its date, hour and minute, dropping the
        ' seconds, and is named AdjTStamp. The ORDER BY repeats the same expression, followed by
        ' PID, AnalyzerScale and GasLevel.
        ret.AppendFormat( _
            "SELECT DISTINCTROW {0} AS {1}, * FROM [Calibration] ", _
            "DateAdd(""n"",Minute([TStamp]),DateAdd(""h"",Hour([TStamp]),DateSerial(Year([TStamp]),Month([TStamp]),Day([TStamp]))))", _
            cFieldNameForAdjustedCalTStamp _
        )

        ' Where
        If sb.Length > 0 Then
            ' The whole condition is wrapped in one outer pair of parentheses, so the OR inside
            ' the CID, MID and Online parts stays local to each part.
            ret.AppendFormat("WHERE ({0}) ", sb.ToString())
        End If

        ' Sort
        ret.AppendFormat( _
            "ORDER BY {0}, [PID], [AnalyzerScale], [GasLevel];", _
            "DateAdd(""n"",Minute([TStamp]),DateAdd(""h"",Hour([TStamp]),DateSerial(Year([TStamp]),Month([TStamp]),Day([TStamp]))))" _
        )

        Return ret.ToString()
    End Function

    ''' <summary>
    ''' Uses a 24-hour clock with the invariant culture, so the slashes and colons stay literal
    ''' whatever separators the machine culture uses.
    ''' </summary>
    Private Shared Function ToJetDateLiteral(ByVal value As DateTime) As String
        Return value.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
