' STAND-IN for the data-acquisition host's report generator COM server "C5WrapperDN.RGEWrapper".
' There is no report engine here: an export writes a plain text file naming what was asked for.
' Reports are the rows of reports.txt in the data folder: ID, Name, Classification, DefinedBy.
' Parameters and occurrences are those of the DI stand-in (CWrapperDN.DIWrapper).

Imports System.IO

Public Class RGEWrapper
    Inherits CWrapperDN.DIWrapper

    ''' <summary>
    ''' The host's special function for operating time from a start to an end time.
    ''' </summary>
    Private Const cSpecialFunctionHoursOperating As Integer = &H120

    Public Function SetupByIDAppDescMode(ByVal dahsID As String, ByVal appDescription As String, ByVal mode As Integer) As Boolean
        Return Setup3(CInt(dahsID), appDescription)
    End Function

    Public ReadOnly Property SelectedDAHS_ID As Integer
        Get
            Return DahsID
        End Get
    End Property

    Public ReadOnly Property SelectedDAHS_TemplateFolder As String
        Get
            Return If(Folder Is Nothing, "", Path.Combine(Folder, "CustomReportTemplates"))
        End Get
    End Property

    Public Function Param_SpecialValue_Long(ByVal pid As Integer, ByVal specialValue As Integer) As Integer
        Return Param_GetSpecialValue_Int32(pid, specialValue)
    End Function

    ''' <summary>
    ''' Operating time: the sum of the PID's stored values from startTime to endTime; -1 for any
    ''' other function.
    ''' </summary>
    Public Function Param_SpecialFunction_Long_ArgsBeginEndTime(ByVal pid As Integer, ByVal specialFunction As Integer, ByVal startTime As Date, ByVal endTime As Date) As Integer
        If specialFunction <> cSpecialFunctionHoursOperating Then
            AddProblem(String.Format("Special function {0} is not available.", specialFunction))
            Return -1
        End If
        Return Param_CallSF_CalcOpTime(pid, startTime, endTime)
    End Function

    Private Function Report(ByVal reportID As Integer) As Dictionary(Of String, String)
        Dim row = ReadRows("reports").FirstOrDefault(Function(r) Field(r, "ID") = CStr(reportID))
        If row Is Nothing Then Throw New ArgumentException(String.Format("Report {0} is not defined.", reportID))
        Return row
    End Function

    Public Function GetListOfReportIDs() As String
        Return String.Join(";", ReadRows("reports").Select(Function(r) Field(r, "ID")))
    End Function

    Public Function Report_Name(ByVal reportID As Integer) As String
        Return Field(Report(reportID), "Name")
    End Function

    Public Function Report_Classification(ByVal reportID As Integer) As Integer
        Return CInt(Val(Field(Report(reportID), "Classification")))
    End Function

    Public Function Report_DefinedBy(ByVal reportID As Integer) As Integer
        Return CInt(Val(Field(Report(reportID), "DefinedBy")))
    End Function

    Public Function Report_Export_ByStartCount(ByVal reportID As Integer, ByVal intervalOption As Integer, ByVal fileName As String, ByVal startTime As Date, ByVal count As Integer) As Boolean
        Return Report_Export_ByStartCountOptionsPIDList(reportID, intervalOption, fileName, startTime, count, 0, "")
    End Function

    ''' <summary>
    ''' Writes the request, one Name=Value line each, to fileName.
    ''' </summary>
    Public Function Report_Export_ByStartCountOptionsPIDList(ByVal reportID As Integer, ByVal intervalOption As Integer, ByVal fileName As String, ByVal startTime As Date, ByVal count As Integer, ByVal reportOptions As Integer, ByVal pidList As String) As Boolean
        Dim name As String = If(ReadRows("reports").Any(Function(r) Field(r, "ID") = CStr(reportID)), Report_Name(reportID), "")
        File.WriteAllLines(fileName, {
            "Report=" & reportID, "Name=" & name, "Site=" & SelectedDahs_SiteID,
            "Start=" & startTime.ToString("yyyy-MM-ddTHH:mm:ss", Invariant), "Count=" & count,
            "IntervalOption=" & intervalOption, "Options=" & reportOptions, "PIDs=" & pidList})
        Return True
    End Function

    ''' <summary>
    ''' The occurrences of occurrence PID pid that start in startTime..endTime: its downtimes, its
    ''' excursions or both.
    ''' </summary>
    Public Function GetOccurrences(ByVal siteID As String, ByVal startTime As Date, ByVal endTime As Date, ByVal downtimes As Boolean, ByVal excursions As Boolean, ByRef count As Integer, ByVal orderByTag As Boolean, ByVal pid As Integer) As Object()
        Dim found = LoadRecords(Of CWrapperDN.OccurrenceRecord)("occurrences").Where(
            Function(o) o.StartDate.HasValue AndAlso o.StartDate.Value >= startTime AndAlso o.StartDate.Value <= endTime AndAlso
                ((downtimes AndAlso o.HasDowntime AndAlso o.Downtime_PID = pid) OrElse (excursions AndAlso o.HasExcursion AndAlso o.Excursion_PID = pid))).
            OrderBy(Function(o) o.StartDate).ToArray()
        count = found.Length
        Return found
    End Function
End Class
