' Wraps a late-bound COM object, created from a ProgID in the constructor, so the program can set
' up a DAHS and then query it for parameters, quarterly reports, occurrence records and operating
' hours. SetupDAHS must run first. It stores its outcome in mSetupOK, and every query method
' checks that flag and returns a default (Nothing, False or 0) when it is False. Calls on
' mREWrapper are resolved at run time, so member names and argument types are only checked when
' they execute. Query failures are caught and reported through RaiseMessage with a per-method code
' instead of being thrown; the constructor and TearDown have no such handling.
Option Infer Off

Imports System.Collections.Generic
Imports Lantarel.Common.General

Friend Class RGEngWrapper

#Region " Internal Data Types "
    ''' <summary>
    ''' Enum that describes the extent for which the Occurrence is information is used.
    ''' 
    ''' The numeric values directly map to the values used by the RGE SDC.
    ''' </summary>
    Public Enum OccurrenceTypeEnum
        ''' <summary>
        ''' GetOccurrences and MakeOccurrenceReport take these members to pick the occurrence kind,
        ''' and the parameter filters compare them with the result of Param_SpecialValue_Long.
        ''' </summary>
        Exceed = 3
        Downtime = 4
    End Enum

    ''' <summary>
    ''' Container that holds all Occurrences.
    ''' 
    ''' The count of the items in this list is the resultant value for the
    ''' data analysis module.
    ''' 
    ''' This list can also be queried to provide all downtime or
    ''' excursion periods that are excludable for a parameter.
    ''' </summary>
    Public Class OccList
        Inherits System.Collections.Generic.List(Of OccData)

        ''' <summary>
        ''' Set once from the interval that GetOccurrences reads for the parameter; SecondsInterval
        ''' hands it back as an Integer.
        ''' </summary>
        Private mInterval As Single
        ''' <summary>
        ''' Private, so an OccList can only be built with an interval.
        ''' </summary>
        Private Sub New() ' Protect default constructor
        End Sub

        Public Sub New(ByVal Interval As Integer) ' Explicit constructor
            mInterval = Interval
        End Sub

        ''' <summary>
        ''' Property that indicates the number of occurrences in the list
        ''' that is marked as excludable.
        ''' </summary>
        Public ReadOnly Property ExcludableCount() As Integer
            Get
                ' Recounted on every read by walking the whole list, so items added later are
                ' always included.
                Dim lCnt As Integer = 0
                For Each itm As OccData In Me
                    If itm.IsExcludable Then lCnt += 1
                Next
                Return lCnt
            End Get
        End Property

        ''' <summary>
        ''' Counts independently of IsExcludable, so one item can count toward both this and
        ''' ExcludableCount.
        ''' </summary>
        Public ReadOnly Property StartupShutdownCount() As Integer
            Get
                Dim lCnt As Integer = 0
                For Each itm As OccData In Me
                    If itm.IsStartupOrShutdown Then lCnt += 1
                Next
                Return lCnt
            End Get
        End Property

        Public ReadOnly Property SecondsInterval() As Integer
            Get
                Return mInterval
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Contains a single Occurrence record.
    ''' </summary>
    Public Class OccData
        Private mIsExcludable As Boolean
        Private mTStamp As DateTime
        Private mReason As String

        ''' <summary>
        ''' Private, so every record is created with all three values set.
        ''' </summary>
        Private Sub New() ' Protect default constructor
        End Sub

        Public Sub New(ByVal isExcludable As Boolean, ByVal dtmTStamp As DateTime, ByVal reason As String)
            mIsExcludable = isExcludable
            mTStamp = dtmTStamp
            mReason = reason
        End Sub

        Public ReadOnly Property IsExcludable As Boolean
            Get
                Return mIsExcludable
            End Get
        End Property

        Public ReadOnly Property TStamp As DateTime
            Get
                Return mTStamp
            End Get
        End Property

        Public ReadOnly Property Reason() As String
            Get
                Return mReason
            End Get
        End Property

        Public ReadOnly Property IsStartupOrShutdown() As Boolean
            Get
                ' Both sides are upper-cased, so "Startup" and "shutdown" match, while "Start-up"
                ' does not.
                Return mReason.ToUpper = "STARTUP" OrElse mReason.ToUpper = "SHUTDOWN"
            End Get
        End Property

    End Class
#End Region

    ''' <summary>
    ''' Late-bound COM object created in New; all DAHS access goes through it.
    ''' </summary>
    Private mREWrapper As System.Object
    ''' <summary>
    ''' Result of the last SetupDAHS call, which gates every query below; TearDown leaves it
    ''' unchanged.
    ''' </summary>
    Private mSetupOK As Boolean

#Region " Initialization "
    ''' <summary>
    ''' When no DAHS is selected yet (ID 0), or a different ID is selected, sets up directly. When
    ''' the requested ID is already selected, it tears the current setup down and sets it up again.
    ''' Returns and stores the setup result; an exception stores False.
    ''' </summary>
    Public Function SetupDAHS(ByVal dahsID As Integer) As Boolean
        Dim SD As Integer = 0
        Try
            If mREWrapper.SelectedDAHS_ID = 0 OrElse dahsID <> mREWrapper.SelectedDAHS_ID Then
                mSetupOK = mREWrapper.SetupByIDAppDescMode(CStr(dahsID), "LANNELIA Excel", SD)
            Else
                mREWrapper.TearDown()
                mSetupOK = mREWrapper.SetupByIDAppDescMode(CStr(dahsID), "LANNELIA Excel", SD)
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0001", ex.Message)
            mSetupOK = False
        End Try
        Return mSetupOK
    End Function
#End Region

#Region " Static DAHS/RGEWrapper Info "
    ''' <summary>
    ''' Property that returns the currently selected DAHS ID.
    ''' </summary>
    Public ReadOnly Property DAHSID As Integer
        Get
            ' Stays 0 when setup failed or the read throws, so callers get 0 rather than an
            ' exception.
            Dim thisDID As Integer = 0

            If mSetupOK Then
                Try : thisDID = mREWrapper.SelectedDAHS_ID
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "LANNELIA-0002", ex.Message)
                    thisDID = 0
                End Try
            End If

            Return thisDID
        End Get
    End Property

    ''' <summary>
    ''' Property that indicates if the current Setup exists.
    ''' </summary>
    Public ReadOnly Property SetupIsOK As Boolean
        Get
            Return mSetupOK
        End Get
    End Property

    ''' <summary>
    ''' Property that indicates if the Template path.
    ''' </summary>
    Public ReadOnly Property TemplateFolder As String
        Get
            ' Keeps its initial value when setup failed or the read throws.
            Dim fd As String = ""

            If mSetupOK Then
                Try : fd = mREWrapper.SelectedDAHS_TemplateFolder
                Catch ex As Exception
                    RaiseMessage(SeverityLevel.Error, "LANNELIA-0003", ex.Message)
                End Try
            End If

            Return fd
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when not set up. The COM object returns the IDs as one semicolon-separated
    ''' string, and each piece is paired with its name. After an exception the error is reported and
    ''' whatever was added before it is still returned.
    ''' </summary>
    Public Function GetUnitParameters() As System.Collections.Generic.List(Of frmMain.ParamInfo)
        Dim retList As System.Collections.Generic.List(Of frmMain.ParamInfo) = Nothing
        Dim lstStr As String
        Dim strArr() As String
        Dim ndx As Integer
        Dim PID As Integer
        Dim PName As String

        Try
            If mSetupOK Then
                retList = New System.Collections.Generic.List(Of frmMain.ParamInfo)
                ' Type code 25 selects this list; the downtime and exceedance lists pass 31.
                lstStr = mREWrapper.GetListOfTypeXPIDs(25)
                strArr = lstStr.Split(";"c)
                For ndx = LBound(strArr) To UBound(strArr)
                    ' Implicit String-to-Integer conversion; a piece that is not numeric throws
                    ' and ends the loop through the Catch.
                    PID = strArr(ndx)
                    PName = mREWrapper.Param_Name(PID)
                    retList.Add(New frmMain.ParamInfo(PName, PID))
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0004", ex.Message)
        End Try

        Return retList
    End Function

    ''' <summary>
    ''' Lists type-31 parameters and keeps those whose special value, read with selector -3, equals
    ''' Downtime (4). Like GetUnitParameters, it returns Nothing when not set up and keeps any
    ''' partial list after an exception.
    ''' </summary>
    Public Function GetDowntimeParameters() As Generic.List(Of frmMain.ParamInfo)
        Dim retList As System.Collections.Generic.List(Of frmMain.ParamInfo) = Nothing
        Dim SpecNum As Integer = -3
        Dim lstStr As String
        Dim strArr() As String
        Dim ndx As Integer
        Dim PID As Integer
        Dim PName As String

        Try
            If mSetupOK Then
                retList = New System.Collections.Generic.List(Of frmMain.ParamInfo)
                lstStr = mREWrapper.GetListOfTypeXPIDs(31)
                strArr = lstStr.Split(";"c)
                For ndx = LBound(strArr) To UBound(strArr)
                    PID = strArr(ndx)
                    PName = mREWrapper.Param_Name(PID)

                    ' Check if this paramater has a special value definition.
                    If mREWrapper.Param_SpecialValue_Long(PID, SpecNum) = OccurrenceTypeEnum.Downtime Then
                        retList.Add(New frmMain.ParamInfo(PName, PID))
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0005", ex.Message)
        End Try

        Return retList
    End Function

    ''' <summary>
    ''' Same loop as GetDowntimeParameters, but keeps parameters whose special value equals Exceed
    ''' (3).
    ''' </summary>
    Public Function GetExceedenceParameters() As Generic.List(Of frmMain.ParamInfo)
        Dim retList As System.Collections.Generic.List(Of frmMain.ParamInfo) = Nothing
        Dim SpecNum As Integer = -3
        Dim lstStr As String
        Dim strArr() As String
        Dim ndx As Integer
        Dim PID As Integer
        Dim PName As String

        Try
            If mSetupOK Then
                retList = New System.Collections.Generic.List(Of frmMain.ParamInfo)
                lstStr = mREWrapper.GetListOfTypeXPIDs(31)
                strArr = lstStr.Split(";"c)
                For ndx = LBound(strArr) To UBound(strArr)
                    PID = strArr(ndx)
                    PName = mREWrapper.Param_Name(PID)

                    ' Check if this paramater has a special value definition.
                    If mREWrapper.Param_SpecialValue_Long(PID, SpecNum) = OccurrenceTypeEnum.Exceed Then
                        retList.Add(New frmMain.ParamInfo(PName, PID))
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0006", ex.Message)
        End Try

        Return retList
    End Function

    ''' <summary>
    ''' Keeps only reports whose classification equals reportItemPeriodicity (3) and whose DefinedBy
    ''' value is 2 or 3. For example, a report with classification 3 and DefinedBy 1 is skipped.
    ''' Returns Nothing when not set up.
    ''' </summary>
    Public Function GetQuarterReports() As System.Collections.Generic.List(Of frmMain.ConfiguredReportItem)
        Dim reportItemPeriodicity As Integer = 3
        Dim retList As System.Collections.Generic.List(Of frmMain.ConfiguredReportItem) = Nothing
        Dim lstStr As String
        Dim strArr() As String
        Dim ndx As Integer
        Dim RptID As Integer
        Dim RptName As String
        Dim RptPeriodicity As Integer
        Dim RptDefinedBy As Integer

        Try
            If mSetupOK Then
                retList = New System.Collections.Generic.List(Of frmMain.ConfiguredReportItem)
                lstStr = mREWrapper.GetListOfReportIDs
                strArr = lstStr.Split(";"c)
                For ndx = LBound(strArr) To UBound(strArr)
                    RptID = strArr(ndx)
                    RptName = mREWrapper.Report_Name(RptID)
                    RptPeriodicity = mREWrapper.Report_Classification(RptID)
                    RptDefinedBy = mREWrapper.Report_DefinedBy(RptID)
                    If RptPeriodicity = reportItemPeriodicity Then
                        If RptDefinedBy = 2 OrElse RptDefinedBy = 3 Then
                            retList.Add(New frmMain.ConfiguredReportItem(RptName, RptID))
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0007", ex.Message)
        End Try

        Return retList
    End Function

    ''' <summary>
    ''' Exports one report starting at qstart, with interval option 1 and a count of 1. A False
    ''' result, including the not-set-up case, raises the generic error. An exception raises
    ''' LANNELIA-0008 instead and skips that check.
    ''' </summary>
    Public Function MakeQuarterlyReport(ByVal rptID As Integer, ByVal fname As String, qstart As DateTime) As Boolean
        Dim retVal As Boolean = False
        Dim reportIntervalOption As Integer = 1

        Try
            If mSetupOK Then
                retVal = mREWrapper.Report_Export_ByStartCount(rptID, reportIntervalOption, fname, qstart, 1)
            End If
            If retVal = False Then
                RaiseMessage(SeverityLevel.Error, "LANNELIA-xxxx", String.Format("Error generating report, report ID '{0}'.", rptID))
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0008", ex.Message)
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Exports the fixed report 990000003 for one parameter over the three months from qstart, with
    ''' the type option chosen by occType.
    ''' </summary>
    Public Function MakeOccurrenceReport(ByVal occPID As Integer, ByVal occType As OccurrenceTypeEnum, ByVal fname As String, qstart As DateTime) As Boolean
        Dim retVal As Boolean = False
        Dim reportID As Integer = 990000003
        Dim reportIntervalOption As Integer = 1
        ' Day count of the three months from qstart. For example, a start on the first of a month
        ' followed by months of 31, 30 and 31 days gives 92.
        Dim reportDayCount As Integer = (qstart.AddMonths(3) - qstart).Days
        Dim PIDList(0) As Integer
        Dim reportTypeOption As Integer

        PIDList(0) = occPID
        ' Stays 0 for any occType other than the two enum members.
        reportTypeOption = 0
        Select Case occType
            Case OccurrenceTypeEnum.Exceed
                reportTypeOption = 49
            Case OccurrenceTypeEnum.Downtime
                reportTypeOption = 18
        End Select

        Try
            If mSetupOK Then
                ' The parameter is passed as its decimal string.
                retVal = mREWrapper.Report_Export_ByStartCountOptionsPIDList(reportID, reportIntervalOption, fname, qstart, reportDayCount, reportTypeOption, occPID.ToString())
            End If
            If retVal = False Then
                RaiseMessage(SeverityLevel.Error, "LANNELIA-xxxx", String.Format("Error generating occurrence report for PID '{0}'.", occPID))
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0009", ex.Message)
            retVal = False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Reads the parameter's interval with selector -13 and gives it to the new OccList, then
    ''' fetches occurrences for the selected site between qstart and qend. Only the flag matching
    ''' occType is True, so one kind is requested. Returns Nothing when not set up or on any
    ''' exception, so callers must tell Nothing apart from an empty list.
    ''' </summary>
    Public Function GetOccurrences(ByVal occPID As Integer, ByVal occType As OccurrenceTypeEnum, ByVal qstart As DateTime) As OccList
        ' Inclusive end three months after qstart minus one second, so the first second of the
        ' following period is excluded.
        Dim qend As DateTime = qstart.AddMonths(3).AddSeconds(-1)
        Dim OccurCount As Integer = 0
        Dim exceedOccurType As Boolean = (occType = OccurrenceTypeEnum.Exceed)
        Dim downtimeOccurType As Boolean = (occType = OccurrenceTypeEnum.Downtime)
        Dim SpecNum As Integer = -13
        Dim Interval As Integer
        Dim retList As OccList = Nothing
        Dim occs() As Object
        Dim oc As Object
        Dim OccDate As DateTime
        Dim occItem As OccData

        Try
            If mSetupOK Then
                Interval = mREWrapper.Param_SpecialValue_Long(occPID, SpecNum)
                retList = New OccList(Interval)
                occs = mREWrapper.GetOccurrences(mREWrapper.SelectedDAHS_SiteID, qstart, qend, downtimeOccurType, exceedOccurType, OccurCount, False, occPID)
                If occs IsNot Nothing Then
                    For ndx As Integer = LBound(occs) To UBound(occs)
                        occItem = Nothing
                        oc = occs(ndx)
                        If oc IsNot Nothing Then
                            OccDate = oc.StartDate
                            ' Downtime wins when a record has both kinds. Nothing entries and
                            ' records with neither kind are dropped, so the counts only cover
                            ' classified records.
                            If oc.HasDowntime Then
                                occItem = New OccData(oc.Downtime_Excludable, OccDate, oc.Downtime_Reason)
                            ElseIf oc.HasExcursion Then
                                occItem = New OccData(oc.Excursion_Excludable, OccDate, oc.Excursion_Reason)
                            End If
                        End If
                        If occItem IsNot Nothing Then
                            retList.Add(occItem)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0010", ex.Message)
            retList = Nothing
        End Try

        Return retList
    End Function

    ''' <summary>
    ''' Returns operating hours for the three months from qstart. The result is Nothing when not set
    ''' up, on error, or when the COM call returns -1.
    ''' </summary>
    Public Function GetOpTime(ByVal occPID As Integer, ByVal qstart As DateTime) As Single?
        Dim qend As DateTime = qstart.AddMonths(3).AddSeconds(-1)
        Dim MinutesOp As Integer
        Dim RetVal As Single? = Nothing
        Dim PID_SPECFUNC_GETDATEARGS_HOURSOPERATING_LONG As Integer = &H120

        Try
            If mSetupOK Then
                MinutesOp = mREWrapper.Param_SpecialFunction_Long_ArgsBeginEndTime(occPID, PID_SPECFUNC_GETDATEARGS_HOURSOPERATING_LONG, qstart, qend)
                If MinutesOp <> -1 Then
                    ' Converts minutes to hours with floating division, rounded to two decimals
                    ' with midpoints away from zero. For example, 125 minutes gives 2.0833…, which
                    ' becomes 2.08.
                    RetVal = Math.Round(MinutesOp / 60, 2, MidpointRounding.AwayFromZero)
                End If
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "LANNELIA-0011", ex.Message)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Not guarded by mSetupOK or a Try. VB resolves Teardown case-insensitively, so this is the
    ''' same member SetupDAHS calls. SetupIsOK keeps its last value afterward.
    ''' </summary>
    Public Sub TearDown()
        mREWrapper.Teardown()
    End Sub
#End Region

#Region " Constructor and Finalization "
    Public Sub New()
        ' CreateObject activates the registered COM class by its ProgID. Nothing here catches a
        ' failure, so the exception leaves the constructor.
        mREWrapper = CreateObject("C5WrapperDN.RGEWrapper")
        ' Reported at Info level on every construction.
        RaiseMessage(SeverityLevel.Info, "LANNELIA-0012", "DI/RGE event messages not handled by this wrapper.")
    End Sub
#End Region
End Class
