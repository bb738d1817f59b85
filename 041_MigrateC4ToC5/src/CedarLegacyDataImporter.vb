Imports System.Globalization
Imports System.Security
Imports System.Text

''' <summary>
''' Builds the T-SQL that imports calibrations, CGA / linearity tests and occurrences read from a
''' C4 data file (.ced) into the C5 data database: one INSERT per record, values as literals.
''' </summary>
Public Class CedarLegacyDataImporter

    ''' <summary>
    ''' Selects which legacy occurrence type GetSQLScriptToImportOccurrenceData reads: Excursion
    ''' maps to ExcessEmission, and CemsDowntime maps to CemsDowntime.
    ''' </summary>
    Public Enum OccurrenceTypeToImport
        Excursion
        CemsDowntime
    End Enum

    ''' <summary>
    ''' This is a T-SQL expression, not a literal, and it goes into VALUES unquoted. SQL Server
    ''' therefore evaluates the current login name when the script runs and appends " (bulk load)"
    ''' to it.
    ''' </summary>
    Private Const cModifiedBy As String = "SUSER_NAME() + N' (bulk load)'"

    ''' <summary>
    ''' The class has only shared members, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Daily QA "

    ''' <summary>
    ''' Calibration checks go to QADaily, one row per record of the Calibration table, in the form
    ''' of the import from the temporary SQL database. A missing date leaves that side open.
    ''' </summary>
    Public Shared Function GetSQLScriptToImportDailyQAData(ByVal datadbFilename As String, ByVal fromDate As Date?, ByVal toDate As Date?,
                                                           ByVal siteID As String, ByVal progress As IProgress) As String
        ' The comma-separated numeric values of every defined CalAnalyzerScale member are passed
        ' as the scale filter, so records of all defined scales are read.
        Dim scales As String = String.Join(",", [Enum].GetValues(GetType(CalAnalyzerScale)).Cast(Of Integer)())
        ' A missing bound becomes MinValue or MaxValue, which leaves that side of the range open.
        Dim records As ICollection(Of Cedar4CalRecord) = LegacyCalData.GetCalRecords(datadbFilename, If(fromDate, Date.MinValue), If(toDate, Date.MaxValue), scales)
        ' A failed read yields a script that is only a SQL comment, so running it inserts nothing.
        ' An empty collection yields an empty string.
        If records Is Nothing Then Return "-- Could not read the calibration data."

        Dim sb As New StringBuilder()
        Dim count As Integer
        For Each rec As Cedar4CalRecord In records
            ' Only these four flags decide FAIL. FailExpiredCylinder does not affect Result and is
            ' written only into XValue.
            Dim failed As Boolean = rec.FailAbove OrElse rec.FailBelow OrElse rec.FailOOC OrElse rec.FailOOC5Day
            sb.AppendLine("INSERT INTO [QADaily] ([SiteID],[TagID],[SourceTagID],[Parameter],[SpanScale],[TestType],[QAStartDate],[QAEndDate],[Result],[XValue])")
            ' QAEndDate is always NULL for a calibration. The scale's integer is mapped by
            ' GetSpanScale, so values 0 to 3 give SINGLE, LOW, MID or HIGH, and anything else
            ' gives an empty string.
            sb.AppendLine($"VALUES ({SqlText(siteID)},{rec.AffectedPID},{rec.CalPID},{SqlText(GetParameter(rec.AffectedPID))},{SqlText(GetSpanScale(CInt(rec.AnalyzerScale)))}," &
                          $"{SqlText(GetCalTestType(rec.AnalyzerScale))},{SqlDate(rec.TStamp)},NULL,{SqlText(If(failed, "FAIL", "OK"))},{SqlText(GetCalXValue(rec))});")
            count += 1
            ' Progress is reported after each row, as rows done out of records.Count.
            If progress IsNot Nothing Then progress.UpdateProgress(count, records.Count)
        Next
        Return sb.ToString()
    End Function

    Private Shared Function GetCalXValue(ByVal rec As Cedar4CalRecord) As String
        ' The XValue is a flat run of sibling elements with no root element, in a fixed order.
        Dim isPart75 As Boolean = (rec.Regs = CalRegs.Part75)
        Dim sb As New StringBuilder()
        sb.Append(Tag("BasisTStamp", Text120(rec.TStamp)))
        sb.Append(Tag("DASWriteTStamp", Text120(rec.DahsTStamp)))
        sb.Append(Tag("Regs", GetRegs(CInt(rec.Regs))))
        sb.Append(Tag("InjEndTime", Text120(rec.InjEndTStamp)))
        ' Choose is 1-based, hence the +1: GasLevel 0 gives ZERO, 1 gives MID and 2 gives HIGH.
        ' Any other value makes Choose return Nothing, which Tag writes as an empty element.
        sb.Append(Tag("GasLevel", Choose(CInt(rec.GasLevel) + 1, "ZERO", "MID", "HIGH")))
        sb.Append(Tag("RefValue", Text(rec.ReferenceValue)))
        sb.Append(Tag("MeasValue", Text(rec.MeasuredValue)))
        sb.Append(Tag("AllowableDrift", Text(rec.AllowableDrift)))
        sb.Append(Tag("InstSpan", Text(rec.InstrumentSpan)))
        sb.Append(Tag("FailAbove", Flag(rec.FailAbove)))
        sb.Append(Tag("FailBelow", Flag(rec.FailBelow)))
        sb.Append(Tag("FailOOC", Flag(rec.FailOOC)))
        sb.Append(Tag("FailOOC5Day", Flag(rec.FailOOC5Day)))
        sb.Append(Tag("Manual", Flag(rec.Manual)))
        ' An Unknown status becomes an empty element. Any other status is written as its numeric
        ' value.
        sb.Append(Tag("Online", If(rec.OnlineStatus = CalOnlineStatus.Unknown, "", CInt(rec.OnlineStatus).ToString())))
        sb.Append(Tag("CID", rec.CID))
        sb.Append(Tag("MID", rec.MID))
        ' Part 75 checks always carry the cylinder elements; others only those with a value.
        If isPart75 OrElse Not String.IsNullOrEmpty(rec.CylGasCode) Then sb.Append(Tag("CylinderGasTypeCode", rec.CylGasCode))
        If isPart75 OrElse Not String.IsNullOrEmpty(rec.CylVendorID) Then sb.Append(Tag("CylinderVendorID", rec.CylVendorID))
        If isPart75 OrElse Not String.IsNullOrEmpty(rec.CylID) Then sb.Append(Tag("CylinderID", rec.CylID))
        ' Text120 turns a missing date into "", so a Part 75 record with no expiry date still gets
        ' an empty CylinderExpDate element.
        If isPart75 OrElse rec.CylExpDate.HasValue Then sb.Append(Tag("CylinderExpDate", Text120(rec.CylExpDate)))
        ' Outside Part 75, this element appears only when the flag is set, so it is never written
        ' as "0" there.
        If isPart75 OrElse rec.FailExpiredCylinder Then sb.Append(Tag("FailExpiredCylinder", Flag(rec.FailExpiredCylinder)))
        sb.Append(Tag("WriteTriggeredBy", "ImportFromC4"))
        Return sb.ToString()
    End Function

    Private Shared Function GetCalTestType(ByVal scale As CalAnalyzerScale) As String
        ' Four scales have their own test type. Every other scale, including the span scales,
        ' falls to C5CAL.
        Select Case scale
            Case CalAnalyzerScale.SimpleCheck : Return "C5SIMPLECHK"
            Case CalAnalyzerScale.RecordValue : Return "C5RECORDVALUE"
            Case CalAnalyzerScale.IntfCheck : Return "C5INTFCHK"
            Case CalAnalyzerScale.PMCal : Return "C5PMCAL"
            Case Else : Return "C5CAL"
        End Select
    End Function

#End Region

#Region " CGA / linearity "

    ''' <summary>
    ''' CGA and linearity tests go to QATests, one row per test with its injections and cylinders
    ''' in XValue. QAEndDate is the last injection's time.
    ''' </summary>
    Public Shared Function GetSQLScriptToImportCGALinearityData(ByVal datadbFilename As String, ByVal fromDate As Date?, ByVal toDate As Date?,
                                                                ByVal siteID As String, ByVal progress As IProgress) As String
        ' As with calibrations, a missing bound is replaced so that side of the range stays open.
        Dim records As ICollection(Of Cedar4LinearityRecord) = LegacyLinearityData.GetLinearityRecords(datadbFilename, If(fromDate, Date.MinValue), If(toDate, Date.MaxValue))
        If records Is Nothing Then Return "-- Could not read the CGA / linearity data."

        Dim sb As New StringBuilder()
        Dim count As Integer
        For Each rec As Cedar4LinearityRecord In records
            Dim endDate As Date? = Nothing
            ' QAEndDate is the latest injection time, not the last one in the list. Injections at
            ' 10:05, 10:20 and 10:12 give 10:20. A test with no injections gets NULL.
            If rec.Injections.Count > 0 Then endDate = rec.Injections.Max(Function(inj) inj.TStamp)
            sb.AppendLine("INSERT INTO [QATests] ([SiteID],[TagID],[SourceTagID],[Parameter],[SpanScale],[TestType],[QAStartDate],[QAEndDate],[Result],[XValue])")
            ' Result is always NULL here, so no pass or fail is recorded. TagID is the parameter
            ' PID and SourceTagID is the CGA/linearity PID.
            sb.AppendLine($"VALUES ({SqlText(siteID)},{rec.ParamPID},{rec.CGALinPID},{SqlText(GetParameter(rec.ParamPID))},{SqlText(GetSpanScale(CInt(rec.AnalyzerScale)))}," &
                          $"{SqlText(GetLinearityTestType(rec.TestType))},{SqlDate(rec.TStamp)},{SqlDate(endDate)},NULL,{SqlText(GetLinearityXValue(rec))});")
            count += 1
            If progress IsNot Nothing Then progress.UpdateProgress(count, records.Count)
        Next
        Return sb.ToString()
    End Function

    Private Shared Function GetLinearityXValue(ByVal rec As Cedar4LinearityRecord) As String
        Dim sb As New StringBuilder()
        sb.Append(Tag("BasisTStamp", Text120(rec.TStamp)))
        ' Regs is taken from the Regs part of the parameter PID, because the record has no Regs
        ' field of its own.
        sb.Append(Tag("Regs", GetRegs(PIDFunctions.GetPIDPart(rec.ParamPID, PIDFunctions.PIDPartEnum.PIDPart_Regs))))
        sb.Append(Tag("IsAborted", Flag(rec.IsAborted)))
        sb.Append(Tag("Reasons", rec.Reasons))
        sb.Append(Tag("AnalyzerManufacturer", rec.AnalyzerManufacturer))
        sb.Append(Tag("AnalyzerModel", rec.AnalyzerModel))
        sb.Append(Tag("AnalyzerSerialNumber", rec.AnalyzerSerialNumber))
        sb.Append(Tag("InstSpan", Text(rec.InstrumentSpan)))
        sb.Append(Tag("CID", rec.CID))
        ' Each injection becomes one Injection element, in the collection's order.
        For Each inj As Cedar4LinearityInjRecord In rec.Injections
            sb.Append("<Injection>")
            sb.Append(Tag("RunNumber", inj.RunNumber.ToString()))
            sb.Append(Tag("BasisTStamp", Text120(inj.TStamp)))
            sb.Append(Tag("GasLevel", GetLinearityGasLevel(inj.GasLevel)))
            sb.Append(Tag("RefValue", Text(inj.RefValue)))
            sb.Append(Tag("MeasValue", Text(inj.MeasValue)))
            sb.Append("</Injection>")
        Next
        ' Protocol gases are written Low, Mid, High in that order. AppendProtocolGas skips any
        ' level whose details are all blank.
        AppendProtocolGas(sb, CgaLinInjGasLevel.Low, rec.CylGasCodeL, rec.CylVendorIDL, rec.CylIDL, rec.CylExpDateL)
        AppendProtocolGas(sb, CgaLinInjGasLevel.Mid, rec.CylGasCodeM, rec.CylVendorIDM, rec.CylIDM, rec.CylExpDateM)
        AppendProtocolGas(sb, CgaLinInjGasLevel.High, rec.CylGasCodeH, rec.CylVendorIDH, rec.CylIDH, rec.CylExpDateH)
        sb.Append(Tag("WriteTriggeredBy", "ImportFromC4"))
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Written only for a level that has any cylinder detail.
    ''' </summary>
    Private Shared Sub AppendProtocolGas(ByVal sb As StringBuilder, ByVal level As CgaLinInjGasLevel, ByVal gasCode As String,
                                         ByVal vendorID As String, ByVal cylinderID As String, ByVal expDate As Date?)
        ' One non-blank detail is enough to write the whole element. The blank details are then
        ' written as empty elements.
        If String.IsNullOrEmpty(gasCode) AndAlso String.IsNullOrEmpty(vendorID) AndAlso String.IsNullOrEmpty(cylinderID) AndAlso Not expDate.HasValue Then Return
        sb.Append("<ProtocolGas>")
        sb.Append(Tag("GasLevel", GetLinearityGasLevel(level)))
        sb.Append(Tag("GasTypeCode", gasCode))
        sb.Append(Tag("CylinderVendorID", vendorID))
        sb.Append(Tag("CylinderID", cylinderID))
        sb.Append(Tag("CylinderExpDate", Text120(expDate)))
        sb.Append("</ProtocolGas>")
    End Sub

    Private Shared Function GetLinearityGasLevel(ByVal level As CgaLinInjGasLevel) As String
        Select Case level
            Case CgaLinInjGasLevel.Low : Return "LOW"
            Case CgaLinInjGasLevel.Mid : Return "MID"
            Case CgaLinInjGasLevel.High : Return "HIGH"
            ' Any level outside the three gives an empty string, which becomes an empty GasLevel
            ' element.
            Case Else : Return ""
        End Select
    End Function

    Private Shared Function GetLinearityTestType(ByVal testType As CGALinTestType) As String
        Select Case testType
            Case CGALinTestType.CGA : Return "C5CGA"
            Case CGALinTestType.Linearity : Return "C5LINEARITY"
            Case CGALinTestType.CGT : Return "C5CGT"
            Case CGALinTestType.CGA3X3 : Return "C5CGA3X3"
            Case CGALinTestType.SCAQMD218 : Return "C5SCAQMD218LINEARITY"
            Case CGALinTestType.Linearity3X5 : Return "C5LINEARITY3X5"
            Case CGALinTestType.PADEPOpacity : Return "C5PADEPOPACITY"
            Case CGALinTestType.AlbertaCGA : Return "C5ALBERTACGA"
            ' An unmapped test type gives an empty string, which SqlText writes as N'' rather than
            ' NULL.
            Case Else : Return ""
        End Select
    End Function

#End Region

#Region " Occurrences "

    ''' <summary>
    ''' Excursions or CEMS downtimes go to DataPoints on their occurrence parameter, with the C5
    ''' interval type the DI gives for it and the details in XValue. An occurrence whose parameter
    ''' does not exist in C5 is left out with a warning.
    ''' </summary>
    Public Shared Function GetSQLScriptToImportOccurrenceData(ByVal occType As OccurrenceTypeToImport, ByVal di As DIWrapper, ByVal datadbFilename As String,
                                                              ByVal fromDate As Date?, ByVal toDate As Date?, ByVal siteID As String, ByVal progress As IProgress) As String
        ' The legacy type is used both to filter the read and as the Type text inside XValue.
        Dim legacyType As OccurrenceType = If(occType = OccurrenceTypeToImport.Excursion, OccurrenceType.ExcessEmission, OccurrenceType.CemsDowntime)
        ' The DI is checked before the file is read, because every record needs Param_DoesExist
        ' and Param_IntervalType.
        If di Is Nothing OrElse Not di.SetupIsOK Then Return "-- The DI is not set up; occurrences were not imported."
        Dim records As ICollection(Of Cedar4OccurrenceRecord) = LegacyOccurrenceData.GetOccurrenceRecords(datadbFilename, If(fromDate, Date.MinValue), If(toDate, Date.MaxValue), legacyType)
        If records Is Nothing Then Return "-- Could not read the occurrence data."

        Dim sb As New StringBuilder()
        Dim count As Integer
        For Each rec As Cedar4OccurrenceRecord In records
            ' The count and progress advance before the existence check. Skipped records therefore
            ' still move progress, and count always reaches records.Count.
            count += 1
            If progress IsNot Nothing Then progress.UpdateProgress(count, records.Count)
            ' A skipped occurrence raises a warning carrying its PID and timestamp and adds no SQL
            ' line.
            If Not di.Param_DoesExist(rec.OccurrencePID) Then
                RaiseMessage(SeverityLevel.Warning, "MC4C5-0001", "Occurrence parameter does not exist in C5; occurrence not imported.",
                             "PID=" & PIDFunctions.PIDToStr(rec.OccurrencePID), "TStamp=" & Text120(rec.TStamp))
                Continue For
            End If

            ' Unlike the QA XValues, this one is wrapped in a single Occurrence root element with
            ' a Desc attribute.
            Dim xv As New StringBuilder("<Occurrence Desc=""FromCedar4"">")
            xv.Append(Tag("Type", legacyType.ToString()))
            xv.Append(Tag("AffectedPID", rec.AffectedPID.ToString()))
            xv.Append(Tag("PeriodLength", rec.PeriodLength.ToString()))
            xv.Append(Tag("Category", rec.CategoryCode))
            xv.Append(Tag("Reason", rec.ReasonText))
            xv.Append(Tag("Action", rec.ActionText))
            ' A LimitPID of 0 means the occurrence has no limit, so the element is left out.
            If rec.LimitPID <> 0 Then xv.Append(Tag("LimitPID", rec.LimitPID.ToString()))
            xv.Append(Tag("Excludable", Flag(rec.Excludable)))
            xv.Append("</Occurrence>")

            sb.AppendLine("INSERT INTO [DataPoints] ([SiteID], [TagID], [IntervalType], [StartDate], [NValue], [MC], [XValue], [ModifiedBy], [ModDate])")
            ' NValue and MC are NULL, and ModDate is taken from the server clock when the script
            ' runs. IntervalType comes from the DI for each occurrence PID.
            sb.AppendLine($"VALUES ({SqlText(siteID)},{rec.OccurrencePID},{SqlText(di.Param_IntervalType(rec.OccurrencePID))},{SqlDate(rec.TStamp)},NULL,NULL,{SqlText(xv.ToString())},{cModifiedBy},GETDATE());")
        Next
        Return sb.ToString()
    End Function

#End Region

#Region " Shared helpers "

    ''' <summary>
    ''' The parameter of a PID's group, as in the import from the temporary SQL database; "????"
    ''' for a group outside those ranges.
    ''' </summary>
    Private Shared Function GetParameter(ByVal pid As Integer) As String
        ' Mod 100000000 drops the digits above the last eight, and \ 100000 keeps the top three of
        ' those. For example, 1412337505 becomes 12337505, then 123, which gives "SO2".
        Select Case (pid Mod 100000000) \ 100000
            Case 100 To 119 : Return "NOX"
            Case 120 To 139 : Return "SO2"
            Case 140 To 149 : Return "CO"
            Case 150 To 159 : Return "PM"
            Case 160 To 169 : Return "NH3"
            Case 170 To 179 : Return "VOC"
            Case 180 To 189 : Return "TRS"
            Case 200 To 209 : Return "THC"
            Case 220 To 239 : Return "CO2"
            Case 240, 243 : Return "O2DRY"
            Case 241 : Return "O2WET"
            Case 242 : Return "MOISTURE"
            Case 250 : Return "OPACITY"
            Case 251 : Return "TSP"
            Case 260 To 269, 681, 698 : Return "FLOW"
            Case Else : Return "????"
        End Select
    End Function

    Private Shared Function GetSpanScale(ByVal scale As Integer) As String
        ' The integer value of the analyzer scale is mapped here. Anything outside 0 to 3 gives an
        ' empty string.
        Select Case scale
            Case 0 : Return "SINGLE"
            Case 1 : Return "LOW"
            Case 2 : Return "MID"
            Case 3 : Return "HIGH"
            Case Else : Return ""
        End Select
    End Function

    Private Shared Function GetRegs(ByVal regs As Integer) As String
        ' The integer is compared with the CalRegs values. An unlisted value gives an empty Regs
        ' element.
        Select Case regs
            Case CalRegs.Part60 : Return "40CFR60"
            Case CalRegs.Part75 : Return "40CFR75"
            Case CalRegs.PADEP : Return "PADEP"
            Case CalRegs.SCAQMD : Return "SCAQMD218"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' An XML element with its text escaped; an empty element for Nothing.
    ''' </summary>
    Private Shared Function Tag(ByVal name As String, ByVal value As String) As String
        ' SecurityElement.Escape turns <, >, &, " and ' into entities, so free text such as
        ' Reasons cannot break the XML. Nothing gives an element like <CID></CID>.
        Return $"<{name}>{SecurityElement.Escape(If(value, ""))}</{name}>"
    End Function

    Private Shared Function Text120(ByVal value As Date?) As String
        ' A missing date gives "". Otherwise the date is written in a 24-hour, culture-independent
        ' form, to the second.
        If Not value.HasValue Then Return ""
        Return value.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Text(ByVal value As Single?) As String
        If Not value.HasValue Then Return ""
        ' The invariant culture keeps the decimal point as "." on any machine, so 2.5 never
        ' becomes "2,5". Nothing gives "".
        Return value.Value.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Flag(ByVal value As Boolean) As String
        ' Booleans are written as "1" or "0", never as True or False.
        Return If(value, "1", "0")
    End Function

    ''' <summary>
    ''' A T-SQL string literal, quotes doubled; NULL for Nothing.
    ''' </summary>
    Friend Shared Function SqlText(ByVal value As String) As String
        ' Nothing becomes an unquoted NULL. Otherwise each single quote is doubled, so it's
        ' becomes N'it''s', and the N prefix makes the literal Unicode.
        If value Is Nothing Then Return "NULL"
        Return "N'" & value.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' A T-SQL datetime literal in ISO 8601, which SQL Server reads the same in every language.
    ''' </summary>
    Private Shared Function SqlDate(ByVal value As Date?) As String
        ' Nothing becomes an unquoted NULL. The T in the format is copied literally, and
        ' fractional seconds are dropped.
        If Not value.HasValue Then Return "NULL"
        Return "'" & value.Value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function

#End Region

End Class
