' STAND-IN for the data-acquisition host's COM server "CWrapperDN.DIWrapper" (version 4; the
' version 5 server C5WrapperDN.DIWrapper inherits it). Not the host: it reads and writes the plain
' files of the DAHS's data folder (see HostComponent) and computes nothing the host would.
'
' Files in the data folder (one row per line, tab-separated Name=Value fields):
'   params.txt      PID, Type, Name, Units, Fmt, DBDataIO (True/False), IntervalType (h/n/s),
'                   Lists (75Cal;75Linearity;75PMACA;75IntfCheck), Relationship, UsesEditable,
'                   UsesConstant (";"-separated PIDs) and SV<n> for special value n (e.g. SV-13).
'   units.txt       Unit, Name, ORIS, EDRUnitID
'   mcnames.txt, pcnames.txt   Code, Long, Short
'   values\<PID>.txt, shortterm\<PID>.txt   the PID's long- and short-term data points
'   qatests.txt, occurrences.txt, dailyqa.txt, cgalin.txt, aer2.txt, padep.txt, breezeecmps.txt,
'   alarms.txt      records

Imports System.IO

Public Class DIWrapper
    Inherits HostComponent

    ''' <summary>
    ''' The MC a missing data point reads with: the project's MC_DataDoesNotExistInDB.
    ''' </summary>
    Private Const cMCDataDoesNotExist As Integer = 72

    Private mClientAppName As String
    Private mConfigDBName As String = ""
    Private mDataDBName As String = ""
    Private mUserDBName As String = ""
    Private mSiteID As String
    Private mConnections As New Dictionary(Of String, String)

#Region "Setup"

    ''' <summary>
    ''' Selects a DAHS of Cedar5.INI (0 for the first one).
    ''' </summary>
    Public Function Setup3(ByVal dahsID As Integer, ByVal clientAppName As String) As Boolean
        mClientAppName = clientAppName
        Return SelectDahs(dahsID)
    End Function

    ''' <summary>
    ''' Version 4: the folder holding the data database is the data folder.
    ''' </summary>
    Public Function Setup4(ByVal configDB As String, ByVal dataDB As String, ByVal userDB As String, ByVal clientAppName As String) As Boolean
        mClientAppName = clientAppName
        mConfigDBName = configDB
        mDataDBName = dataDB
        mUserDBName = userDB
        Return UseFolder(Path.GetDirectoryName(Path.GetFullPath(dataDB)))
    End Function

    ''' <summary>
    ''' Version 5: the site's DAHS of Cedar5.INI; the connection strings are kept as given.
    ''' </summary>
    Public Function Setup4(ByVal siteID As String, ByVal alarmConnection As String, ByVal configConnection As String, ByVal dataConnection As String, ByVal shortTermConnection As String, ByVal realtimeConnection As String, ByVal clientAppName As String) As Boolean
        mClientAppName = clientAppName
        If Not SelectSite(siteID) Then Return False
        mSiteID = siteID
        mConnections("SQLAlarms") = alarmConnection
        mConnections("SQLConfig") = configConnection
        mConnections("SQLData") = dataConnection
        mConnections("SQLDataShortTerm") = shortTermConnection
        mConnections("SQLRealtime") = realtimeConnection
        Return True
    End Function

    Private Function Connection(ByVal key As String) As String
        Return If(mConnections.ContainsKey(key), mConnections(key), Dahs(key))
    End Function

    Public ReadOnly Property SelectedDahs_DahsID As Integer
        Get
            Return DahsID
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_SiteID As String
        Get
            Return If(mSiteID, Dahs("SiteID"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_CedarDir As String
        Get
            Return If(Folder, "")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_CedarSystemDir As String
        Get
            Return If(Folder Is Nothing, "", Path.Combine(Folder, "System"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_DahsCompleteName As String
        Get
            Return Dahs("DahsDescription")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_SelectedDAHSIsRemote As Boolean
        Get
            Return StringServerWrapper.IsRemote(Dahs("DahsComputerName"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_ConfigDBName As String
        Get
            Return If(mConfigDBName <> "", mConfigDBName, Dahs("ConfigDB"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_DataDBName As String
        Get
            Return If(mDataDBName <> "", mDataDBName, Dahs("DataDB"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_UserDBName As String
        Get
            Return If(mUserDBName <> "", mUserDBName, Dahs("UserDB"))
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_AlarmConnection As String
        Get
            Return Connection("SQLAlarms")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_ConfigConnection As String
        Get
            Return Connection("SQLConfig")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_DataConnection As String
        Get
            Return Connection("SQLData")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_DataShortTermConnection As String
        Get
            Return Connection("SQLDataShortTerm")
        End Get
    End Property

    Public ReadOnly Property SelectedDahs_RealtimeConnection As String
        Get
            Return Connection("SQLRealtime")
        End Get
    End Property

#End Region

#Region "Names and lists"

    Public Function Utils_GetUnitNames() As String()
        Return NamesByNumber("units", "Unit", "Name")
    End Function

    Public Function Utils_GetEDRUnitORISCodes() As String()
        Return NamesByNumber("units", "Unit", "ORIS")
    End Function

    Public Function Utils_GetEDRUnitIDs() As String()
        Return NamesByNumber("units", "Unit", "EDRUnitID")
    End Function

    Public Function Utils_GetLongMCNames() As String()
        Return NamesByNumber("mcnames", "Code", "Long")
    End Function

    Public Function Utils_GetShortMCNames() As String()
        Return NamesByNumber("mcnames", "Code", "Short")
    End Function

    Public Function Utils_GetLongPCNames() As String()
        Return NamesByNumber("pcnames", "Code", "Long")
    End Function

    Public Function Utils_GetShortPCNames() As String()
        Return NamesByNumber("pcnames", "Code", "Short")
    End Function

    ''' <summary>
    ''' An array indexed by number from 0 to the largest number in the table; "" where a number
    ''' has no row.
    ''' </summary>
    Private Function NamesByNumber(ByVal table As String, ByVal numberField As String, ByVal nameField As String) As String()
        Dim rows = ReadRows(table)
        Dim size As Integer = rows.Select(Function(r) CInt(r(numberField)) + 1).DefaultIfEmpty(0).Max()
        Dim names(size - 1) As String
        For idx As Integer = 0 To size - 1
            names(idx) = ""
        Next idx
        For Each row In rows
            names(CInt(row(numberField))) = If(row.ContainsKey(nameField), row(nameField), "")
        Next row
        Return names
    End Function

    ''' <summary>
    ''' The defined parameters by PID.
    ''' </summary>
    Private Function Params() As Dictionary(Of Integer, Dictionary(Of String, String))
        Return ReadRows("params").ToDictionary(Function(r) CInt(r("PID")))
    End Function

    Private Function Param(ByVal pid As Integer, ByVal field As String) As String
        Dim def As Dictionary(Of String, String) = Nothing
        Dim value As String = Nothing
        If Not Params().TryGetValue(pid, def) Then
            AddProblem(String.Format("PID {0} is not defined.", pid))
            Return ""
        End If
        Return If(def.TryGetValue(field, value), value, "")
    End Function

    Private Function PIDList(ByVal match As Func(Of Dictionary(Of String, String), Boolean)) As String
        Return String.Join(";", Params().Where(Function(p) match(p.Value)).Select(Function(p) CStr(p.Key)))
    End Function

    Private Function InList(ByVal def As Dictionary(Of String, String), ByVal listName As String) As Boolean
        Return def.ContainsKey("Lists") AndAlso def("Lists").Split(";"c).Contains(listName, StringComparer.OrdinalIgnoreCase)
    End Function

    Public Function GetListOfTypeXPIDs(ByVal paramType As Integer) As String
        Return PIDList(Function(d) d.ContainsKey("Type") AndAlso CInt(d("Type")) = paramType)
    End Function

    Public Function GetListOf75CalPIDs() As String
        Return PIDList(Function(d) InList(d, "75Cal"))
    End Function

    Public Function GetListOf75LinearityPIDs() As String
        Return PIDList(Function(d) InList(d, "75Linearity"))
    End Function

    Public Function GetListOf75PMACAs() As String
        Return PIDList(Function(d) InList(d, "75PMACA"))
    End Function

    Public Function GetListOf75IntfCheckPIDs() As String
        Return PIDList(Function(d) InList(d, "75IntfCheck"))
    End Function

    Public Function GetListOfRelationshipPIDs(ByVal relationship As Integer) As String
        Return PIDList(Function(d) d.ContainsKey("Relationship") AndAlso CInt(d("Relationship")) = relationship)
    End Function

#End Region

#Region "Parameters"

    Public Function Param_DoesExist(ByVal pid As Integer) As Boolean
        Return Params().ContainsKey(pid)
    End Function

    Public Function Param_Name(ByVal pid As Integer) As String
        Return Param(pid, "Name")
    End Function

    Public Function Param_Fmt(ByVal pid As Integer) As String
        Return Param(pid, "Fmt")
    End Function

    Public Function Param_MeasUnits(ByVal pid As Integer) As String
        Return Param(pid, "Units")
    End Function

    Public Function Param_IntervalType(ByVal pid As Integer) As String
        Return Param(pid, "IntervalType")
    End Function

    Public Function Param_IsDBDataIO(ByVal pid As Integer) As Boolean
        Return String.Equals(Param(pid, "DBDataIO"), "True", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Param_FindPIDsUsedByPID(ByVal pid As Integer, ByRef editablePIDs As String, ByRef constantPIDs As String) As Boolean
        editablePIDs = Param(pid, "UsesEditable")
        constantPIDs = Param(pid, "UsesConstant")
        Return Param_DoesExist(pid)
    End Function

    Public Function Param_GetSpecialValue_Int32(ByVal pid As Integer, ByVal specialValue As Integer) As Integer
        Dim text As String = Param(pid, "SV" & specialValue)
        Return If(text = "", 0, CInt(text))
    End Function

    Public Function Param_GetSpecialValue_Boolean(ByVal pid As Integer, ByVal specialValue As Integer) As Boolean
        Dim text As String = Param(pid, "SV" & specialValue)
        Return text <> "" AndAlso (String.Equals(text, "True", StringComparison.OrdinalIgnoreCase) OrElse Val(text) <> 0)
    End Function

    Public Function Param_GetSpecialValue_String(ByVal pid As Integer, ByVal specialValue As Integer) As String
        Return Param(pid, "SV" & specialValue)
    End Function

    ''' <summary>
    ''' Operating minutes from first to last: the sum of the PID's stored values in that span.
    ''' </summary>
    Public Function Param_CallSF_CalcOpTime(ByVal pid As Integer, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Integer
        Return CInt(LoadPoints("values", pid).Values.Where(Function(p) p.TStamp >= firstTStamp AndAlso p.TStamp <= lastTStamp AndAlso p.NValue.HasValue).Sum(Function(p) p.NValue.Value))
    End Function

#End Region

#Region "Data"

    Private Function LoadPoints(ByVal table As String, ByVal pid As Integer) As Dictionary(Of Date, DataPointRecord)
        Dim points As New Dictionary(Of Date, DataPointRecord)
        For Each row In ReadRows(Path.Combine(table, CStr(pid)))
            Dim point As DataPointRecord = DataPointRecord.FromRow(row)
            points(point.TStamp) = point
        Next row
        Return points
    End Function

    Private Sub SavePoints(ByVal table As String, ByVal pid As Integer, ByVal points As Dictionary(Of Date, DataPointRecord))
        WriteRows(Path.Combine(table, CStr(pid)), points.Values.OrderBy(Function(p) p.TStamp).Select(Function(p) p.ToRow()))
    End Sub

    ''' <summary>
    ''' Changes the long-term point of a PID at a time stamp, making it when it is missing.
    ''' </summary>
    Private Function Write(ByVal pid As Integer, ByVal tstamp As Date, ByVal change As Action(Of DataPointRecord)) As Boolean
        Dim points = LoadPoints("values", pid)
        If Not points.ContainsKey(tstamp) Then points(tstamp) = New DataPointRecord(tstamp)
        change(points(tstamp))
        SavePoints("values", pid, points)
        Return True
    End Function

    ''' <summary>
    ''' Fills the caller's arrays, one entry per interval from periodStart on. A missing point
    ''' reads as null with MC 72 (no data in the database).
    ''' </summary>
    Public Sub Param_GetDataArray_Single(ByVal pid As Integer, ByVal periodStart As Date, ByVal count As Integer, ByVal intervalType As String, ByVal intervalLength As Integer, ByVal values As Array, ByVal mcs As Array, ByVal nulls As Array)
        Dim points = LoadPoints("values", pid)
        For idx As Integer = 0 To count - 1
            Dim point As DataPointRecord = Nothing
            points.TryGetValue(DateAdd(intervalType, idx * intervalLength, periodStart), point)
            Dim value As Decimal? = If(point Is Nothing, Nothing, point.NValue)
            Put(values, idx, If(value.HasValue, CSng(value.Value), 0.0F))
            Put(nulls, idx, Not value.HasValue)
            Put(mcs, idx, If(point Is Nothing, cMCDataDoesNotExist, point.MC.GetValueOrDefault))
        Next idx
    End Sub

    Public Sub Param_GetDataArray_String(ByVal pid As Integer, ByVal periodStart As Date, ByVal count As Integer, ByVal intervalType As String, ByVal intervalLength As Integer, ByVal values As Array, ByVal mcs As Array)
        Dim points = LoadPoints("values", pid)
        For idx As Integer = 0 To count - 1
            Dim point As DataPointRecord = Nothing
            points.TryGetValue(DateAdd(intervalType, idx * intervalLength, periodStart), point)
            Put(values, idx, If(point Is Nothing, "", If(point.Text, "")))
            Put(mcs, idx, If(point Is Nothing, cMCDataDoesNotExist, point.MC.GetValueOrDefault))
        Next idx
    End Sub

    Public Sub Param_GetData_String(ByVal pid As Integer, ByVal tstamp As Date, ByRef value As String, ByRef mc As Integer)
        Dim point As DataPointRecord = Nothing
        LoadPoints("values", pid).TryGetValue(tstamp, point)
        value = If(point Is Nothing, "", If(point.Text, ""))
        mc = If(point Is Nothing, cMCDataDoesNotExist, point.MC.GetValueOrDefault)
    End Sub

    ''' <summary>
    ''' Stores into an array of any element type, an enum type included.
    ''' </summary>
    Private Shared Sub Put(ByVal target As Array, ByVal index As Integer, ByVal value As Object)
        Dim elementType As Type = target.GetType().GetElementType()
        If elementType.IsEnum Then
            target.SetValue([Enum].ToObject(elementType, value), index)
        Else
            target.SetValue(Convert.ChangeType(value, elementType, Invariant), index)
        End If
    End Sub

    Public Function Param_WriteMC(ByVal pid As Integer, ByVal tstamp As Date, ByVal mc As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p) p.MC = mc)
    End Function

    Public Function Param_WriteValue_Null(ByVal pid As Integer, ByVal tstamp As Date) As Boolean
        Return Write(pid, tstamp, Sub(p) p.Text = Nothing)
    End Function

    Public Function Param_WriteValue_Integer(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p) p.Text = CStr(value))
    End Function

    Public Function Param_WriteValue_Single(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As Single) As Boolean
        Return Write(pid, tstamp, Sub(p) p.Text = value.ToString("R", Invariant))
    End Function

    Public Function Param_WriteValue_String(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As String) As Boolean
        Return Write(pid, tstamp, Sub(p) p.Text = value)
    End Function

    Public Function Param_WriteVMC_Null(ByVal pid As Integer, ByVal tstamp As Date, ByVal mc As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p)
                                      p.Text = Nothing
                                      p.MC = mc
                                  End Sub)
    End Function

    Public Function Param_WriteVMC_Integer(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As Integer, ByVal mc As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p)
                                      p.Text = CStr(value)
                                      p.MC = mc
                                  End Sub)
    End Function

    Public Function Param_WriteVMC_Single(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As Single, ByVal mc As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p)
                                      p.Text = value.ToString("R", Invariant)
                                      p.MC = mc
                                  End Sub)
    End Function

    Public Function Param_WriteVMC_String(ByVal pid As Integer, ByVal tstamp As Date, ByVal value As String, ByVal mc As Integer) As Boolean
        Return Write(pid, tstamp, Sub(p)
                                      p.Text = value
                                      p.MC = mc
                                  End Sub)
    End Function

    ''' <summary>
    ''' Writes count intervals from periodStart on. values holds one tab-separated field per
    ''' interval (empty for null); flags say per interval what to write: 1 the value, 2 the MC.
    ''' </summary>
    Public Function Param_WriteValues(ByVal pid As Integer, ByVal periodStart As Date, ByVal count As Integer, ByVal intervalType As String, ByVal intervalLength As Integer, ByVal values As String, ByVal mcs As Integer(), ByVal flags As Integer()) As Boolean
        Dim fields() As String = values.Split(ControlChars.Tab)
        If fields.Length <> count OrElse mcs.Length < count OrElse flags.Length < count Then
            AddProblem(String.Format("Param_WriteValues for PID {0}: {1} intervals but {2} values.", pid, count, fields.Length))
            Return False
        End If
        Dim points = LoadPoints("values", pid)
        For idx As Integer = 0 To count - 1
            If flags(idx) = 0 Then Continue For
            Dim tstamp As Date = DateAdd(intervalType, idx * intervalLength, periodStart)
            If Not points.ContainsKey(tstamp) Then points(tstamp) = New DataPointRecord(tstamp)
            If (flags(idx) And 1) <> 0 Then points(tstamp).Text = StoredText(fields(idx))
            If (flags(idx) And 2) <> 0 Then points(tstamp).MC = mcs(idx)
        Next idx
        SavePoints("values", pid, points)
        Return True
    End Function

    ''' <summary>
    ''' A value as the caller's text: a number in the caller's culture is stored in the invariant
    ''' one, an empty text as null.
    ''' </summary>
    Private Shared Function StoredText(ByVal text As String) As String
        Dim number As Decimal
        If text = "" Then Return Nothing
        If Decimal.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, number) Then Return number.ToString(Invariant)
        Return text
    End Function

    ''' <summary>
    ''' Every write is stored at once, so there is nothing left to flush.
    ''' </summary>
    Public Sub Params_FlushCache()
    End Sub

    Public Function MakeBlankDataPoint(ByVal tstamp As Date) As DataPointRecord
        Return New DataPointRecord(tstamp)
    End Function

    Public Function GetLongTermDataPoints(ByVal tagID As Integer, ByVal intervalDef As String, ByVal first As Date, ByVal last As Date) As Object()
        Return LoadPoints("values", tagID).Values.Where(Function(p) p.TStamp >= first AndAlso p.TStamp <= last).OrderBy(Function(p) p.TStamp).ToArray()
    End Function

    Public Function GetShortTermDataPoints(ByVal tagID As Integer, ByVal intervalDef As String, ByVal first As Date, ByVal last As Date) As Object()
        Return LoadPoints("shortterm", tagID).Values.Where(Function(p) p.TStamp >= first AndAlso p.TStamp <= last).OrderBy(Function(p) p.TStamp).ToArray()
    End Function

    Public Function UpdateLongTermDataPointXValue(ByVal point As DataPointRecord, ByVal tagID As Integer, ByVal intervalDef As String) As Boolean
        Return UpdateXValue("values", point, tagID)
    End Function

    Public Function UpdateShortTermDataPointXValue(ByVal point As DataPointRecord, ByVal tagID As Integer, ByVal intervalDef As String) As Boolean
        Return UpdateXValue("shortterm", point, tagID)
    End Function

    Private Function UpdateXValue(ByVal table As String, ByVal point As DataPointRecord, ByVal pid As Integer) As Boolean
        Dim points = LoadPoints(table, pid)
        If Not points.ContainsKey(point.TStamp) Then points(point.TStamp) = New DataPointRecord(point.TStamp)
        points(point.TStamp).XValueXML = point.XValueXML
        SavePoints(table, pid, points)
        Return True
    End Function

#End Region

#Region "Records"

    Public Function GetBreezeRecords() As Object()
        Return LoadRecords(Of BreezeECMPSRecord)("breezeecmps").ToArray()
    End Function

    Public Function GetAER2Records() As Object()
        Return LoadRecords(Of AER2Record)("aer2").ToArray()
    End Function

    Public Function GetPADEPRecords() As Object()
        Return LoadRecords(Of PADEPRecord)("padep").ToArray()
    End Function

    ''' <summary>
    ''' True when the list is empty or holds the item.
    ''' </summary>
    Private Shared Function Allowed(Of T)(ByVal list As T(), ByVal item As T) As Boolean
        Return list Is Nothing OrElse list.Length = 0 OrElse list.Contains(item)
    End Function

    ''' <summary>
    ''' True when the time is inside first..last; a bound at the zero date (12/30/1899) is open.
    ''' </summary>
    Private Shared Function InSpan(ByVal tstamp As Date?, ByVal first As Date, ByVal last As Date) As Boolean
        If Not tstamp.HasValue Then Return False
        Return (first = Date.FromOADate(0) OrElse tstamp.Value >= first) AndAlso (last = Date.FromOADate(0) OrElse tstamp.Value <= last)
    End Function

    Public Function GetLinearityTestsForBreeze(ByVal first As Date, ByVal last As Date, ByVal pids As Integer(), ByVal cids As String()) As Object()
        Return LoadRecords(Of CGALinTestRecord)("cgalin").Where(
            Function(t) InSpan(t.TStamp, first, last) AndAlso Allowed(pids, t.CGALinPID) AndAlso Allowed(cids, t.ComponentID)).ToArray()
    End Function

    Public Function SaveCGALin(ByVal test As CGALinTestRecord) As Boolean
        SaveRecord("cgalin", test)
        Return True
    End Function

    Public Function GetDailyQATestsForBreeze(ByVal first As Date, ByVal last As Date, ByVal pids As Integer(), ByVal cids As String()) As Object()
        Return LoadRecords(Of DailyQATestRecord)("dailyqa").Where(
            Function(t) InSpan(t.TestTime, first, last) AndAlso Allowed(pids, t.AffectedPID) AndAlso Allowed(cids, t.ComponentID)).ToArray()
    End Function

    Public Function SaveDailyQATest(ByVal test As DailyQATestRecord) As Boolean
        SaveRecord("dailyqa", test)
        Return True
    End Function

    ''' <summary>
    ''' Takes the injection out of its test; a test left without injections is deleted.
    ''' </summary>
    Public Function DeleteCalInjection(ByVal injection As CalInjectionRecord) As Boolean
        If injection Is Nothing OrElse injection.Test Is Nothing OrElse Not injection.Test.RemoveInjection(injection) Then Return False
        If injection.Test.ZeroInjectionRecord Is Nothing AndAlso injection.Test.UpscaleInjectionRecord Is Nothing Then
            Return DeleteRecord("dailyqa", injection.Test)
        End If
        SaveRecord("dailyqa", injection.Test)
        Return True
    End Function

    ''' <summary>
    ''' Makes a QA test and stores it; SaveQATest then updates the stored row. A zero date
    ''' (12/30/1899) leaves a time unset.
    ''' </summary>
    Public Function CreateQATest(ByVal tagID As Integer, ByVal sourceTagID As Integer, ByVal parameter As String, ByVal spanScale As String, ByVal testType As String, ByVal startTStamp As Date, ByVal endTStamp As Date, ByVal result As String, ByVal testInfo As String) As QATestRecord
        Dim test As New QATestRecord With {
            .TagID = tagID, .SourceTagID = sourceTagID, .Parameter = parameter, .SpanScale = spanScale,
            .TestType = testType, .Result = result, .XValue = testInfo,
            .QAStartDate = If(startTStamp = Date.FromOADate(0), Nothing, CType(startTStamp, Date?)),
            .QAEndDate = If(endTStamp = Date.FromOADate(0), Nothing, CType(endTStamp, Date?))}
        SaveRecord("qatests", test)
        Return test
    End Function

    Public Function SaveQATest(ByVal test As QATestRecord) As Boolean
        SaveRecord("qatests", test)
        Return True
    End Function

    Public Function DeleteQATest(ByVal test As QATestRecord) As Boolean
        Return DeleteRecord("qatests", test)
    End Function

    ''' <summary>
    ''' The tests completed (or, without an end, started) in first..last that match every filter
    ''' given; an empty string or list filters nothing.
    ''' </summary>
    Public Function GetQATests(ByVal first As Date, ByVal last As Date, ByVal testType As String, ByVal tagIDs As Integer(), ByVal sourceTagIDs As Integer(), ByVal parameter As String, ByVal spanScale As String, ByVal result As String) As Object()
        Return LoadRecords(Of QATestRecord)("qatests").Where(
            Function(t) InSpan(If(t.QAEndDate, t.QAStartDate), first, last) AndAlso
                (testType = "" OrElse t.TestType = testType) AndAlso Allowed(tagIDs, t.TagID) AndAlso
                Allowed(sourceTagIDs, t.SourceTagID) AndAlso (parameter = "" OrElse t.Parameter = parameter) AndAlso
                (spanScale = "" OrElse t.SpanScale = spanScale) AndAlso (result = "" OrElse t.Result = result)).ToArray()
    End Function

    Public Function SaveOccurrence(ByVal occurrence As OccurrenceRecord) As Boolean
        SaveRecord("occurrences", occurrence)
        Return True
    End Function

    ''' <summary>
    ''' Occurrences starting in first..last of the kinds asked for, whose affected PID is in the
    ''' list (all when it is empty). exclusionFilter: 0 all, 1 only excludable, 2 only not.
    ''' </summary>
    Public Function GetOccurrences(ByVal first As Date, ByVal last As Date, ByVal showDowntimes As Boolean, ByVal showExceedences As Boolean, ByVal exclusionFilter As Integer, ByVal orderByTag As Boolean, ByVal unitTags As Integer()) As Object()
        Dim found = LoadRecords(Of OccurrenceRecord)("occurrences").Where(
            Function(o) InSpan(o.StartDate, first, last) AndAlso Allowed(unitTags, o.AffectedPID) AndAlso
                ((showDowntimes AndAlso o.HasDowntime) OrElse (showExceedences AndAlso o.HasExcursion)) AndAlso
                (exclusionFilter = 0 OrElse (exclusionFilter = 1) = ((o.HasDowntime AndAlso o.Downtime_Excludable) OrElse (o.HasExcursion AndAlso o.Excursion_Excludable))))
        If orderByTag Then
            Return found.OrderBy(Function(o) o.AffectedPID).ThenBy(Function(o) o.StartDate).ToArray()
        End If
        Return found.OrderBy(Function(o) o.StartDate).ToArray()
    End Function

    Public Function WriteStrToAlarm(ByVal tstamp As Date, ByVal msg As String, ByVal category As String, ByVal severity As Integer, ByVal group As String, ByVal source As String) As Boolean
        Dim rows = ReadRows("alarms")
        rows.Add(New Dictionary(Of String, String) From {
            {"TStamp", tstamp.ToString("yyyy-MM-ddTHH:mm:ss", Invariant)}, {"Message", msg}, {"Category", category},
            {"Severity", CStr(severity)}, {"Group", group}, {"Source", source}, {"Client", If(mClientAppName, "")}})
        WriteRows("alarms", rows)
        Return True
    End Function

#End Region

End Class
