' Holds the settings for one processing run, meaning one unit and one quarter. It builds a
' data-access wrapper, loads a monitoring plan, and checks the whole setup before work starts. The
' fields are public. LoadCedarDI and LoadMonPlan read them and fill mCedarDI and MonPlan. Verify
' then reads CedarSetupIsOK and MonPlan, so it reports errors unless both loads ran first and
' succeeded. Dispose releases the wrapper. The CSV output paths are all derived from LogFile.
Imports System.Text.RegularExpressions

Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge

Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.EmissionsMain
''' <summary>
''' Holds the various options loaded from the configuration file.
''' </summary>
Public Class InputOptions
    Implements IDisposable
    ''' <summary>
    ''' Set by Dispose so that a second call does nothing.
    ''' </summary>
    Private mIsDisposed As Boolean

    ''' <summary>
    ''' Nothing here is the default Date (year 1). LastDateTimeInQuarter tests for it, and Verify
    ''' rejects it through its year range check.
    ''' </summary>
    Public FirstDateInQuarter As Date = Nothing
    Public ORIS As Integer
    Public UnitID As String
    Public BreezeUnitFolder As String
    Public BreezeWorkingFolder As String
    Public BreezeCandidateEDRsFolder As String
    Public BreezeOfficialDataFolder As String
    Public LogFile As String
    Public EmissionsFile As String
    Public MonPlanFileToLoad As String
    Public MonPlan As MonitoringPlan
    Public QAData As QualityAssuranceAndCert

    ''' <summary>
    ''' Owned by this instance. LoadCedarDI disposes any earlier wrapper before replacing it, and
    ''' Dispose releases it.
    ''' </summary>
    Private mCedarDI As DIWrapper
    Public CedarConfigDB As String
    Public CedarDataDB As String
    Public CedarUserDB As String

    Public SQLSiteID As String
    Public SQLConfigConnection As String
    Public SQLDataConnection As String
    Public SQLShortTermDataConnection As String

    Public StopForErrors As Boolean
    Public MakeCsvFiles As Boolean
    Public RoundOpTimesToQuarterHour As Boolean = False
    Public LKAnalyzerUsagePeriods As List(Of ILKAnalyzerUsagePeriod)
    Public DataImportOverridePeriods As List(Of IDataImportOverridePeriod)
    Public SubpartTTTTUnits As List(Of BreezeConfigSubpartTTTTUnit)
    Public SubmissionComment As String
    Public XmlComment As String


#Region " IDisposable Support "

    ''' <summary>
    ''' Disposes the wrapper but does not set mCedarDI to Nothing, so CedarDI still returns the
    ''' disposed object after this call.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mIsDisposed Then
            If mCedarDI IsNot Nothing Then
                mCedarDI.Dispose()
            End If

            GC.SuppressFinalize(Me)
            mIsDisposed = True
        End If
    End Sub

#End Region

    Public ReadOnly Property CedarDI() As DIWrapper
        <DebuggerStepThrough()> _
        Get
            Return mCedarDI
        End Get
    End Property

    ''' <summary>
    ''' Hides password values before connection strings are logged. The match is case-insensitive,
    ''' and the keyword keeps its original case through $1. For example "Server=a;Pwd = s3;Db=b"
    ''' becomes "Server=a;Pwd=*****;Db=b". A null or empty string is returned unchanged.
    ''' </summary>
    Private Shared Function MaskConnectionPassword(ByVal connection As String) As String
        If String.IsNullOrEmpty(connection) Then
            Return connection
        End If
        Return Regex.Replace(connection, "(?i)\b(password|pwd)\s*=\s*[^;]*", "$1=*****")
    End Function

    ''' <summary>
    ''' Chooses one of two constructor forms. The named-database form is used when any of the three
    ''' CeDAR database names is set; otherwise the SQL site and connection strings are used. Returns
    ''' True only when the new wrapper reports SetupIsOK.
    ''' </summary>
    Friend Function LoadCedarDI() As Boolean
        ' Dispose any earlier wrapper so that repeated calls do not leave an old one open.
        If mCedarDI IsNot Nothing Then
            mCedarDI.Dispose()
            mCedarDI = Nothing
        End If

        ' True when at least one name is non-empty. For example, CedarDataDB="X" with the other
        ' two empty still takes this branch.
        If Not (String.IsNullOrEmpty(CedarConfigDB) AndAlso 
                String.IsNullOrEmpty(CedarDataDB) AndAlso 
                String.IsNullOrEmpty(CedarUserDB)) Then
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0109", String.Format("ConfigDB={0}.", CedarConfigDB))
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0110", String.Format("DataDB={0}.", CedarDataDB))
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0111", String.Format("UserDB={0}.", CedarUserDB))
            mCedarDI = New DIWrapper(CedarConfigDB, 
                                     CedarDataDB, 
                                     CedarUserDB, 
                                     My.Application.Info.ProductName)
        Else
            ' The connection strings are logged only through MaskConnectionPassword. The database
            ' names in the other branch are logged as they are.
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0979", String.Format("SiteID={0}", SQLSiteID))
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0980", String.Format("Config Connection={0}", MaskConnectionPassword(SQLConfigConnection)))
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0981", String.Format("Data Connection={0}", MaskConnectionPassword(SQLDataConnection)))
            MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0982", String.Format("Short Data Connection={0}", MaskConnectionPassword(SQLShortTermDataConnection)))
            mCedarDI = New DIWrapper(SQLSiteID, 
                                     "", 
                                     SQLConfigConnection, 
                                     SQLDataConnection, 
                                     SQLShortTermDataConnection, 
                                     "", My.Application.Info.ProductName)
        End If

        ' A wrapper that fails setup is disposed and cleared, so CedarDI returns Nothing and
        ' CedarSetupIsOK returns False afterwards.
        If Not mCedarDI.SetupIsOK Then
            mCedarDI.Dispose()
            mCedarDI = Nothing
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' False both when LoadCedarDI was never called and when its setup failed.
    ''' </summary>
    Public ReadOnly Property CedarSetupIsOK() As Boolean
        Get
            If mCedarDI Is Nothing Then
                Return False
            Else
                Return mCedarDI.SetupIsOK
            End If
        End Get
    End Property

    ''' <summary>
    ''' With no file name, keeps whatever MonPlan already holds (for example one assigned directly)
    ''' and reports only whether it is set. With a file name, the plan is always reloaded from that
    ''' file.
    ''' </summary>
    Friend Function LoadMonPlan() As Boolean
        If String.IsNullOrEmpty(MonPlanFileToLoad) Then
            If MonPlan Is Nothing Then
                Return False
            Else
                Return True
            End If
        Else
            ' Cleared before reading so that a failed read leaves Nothing rather than an earlier
            ' plan.
            MonPlan = Nothing
            Dim mpWrapper As New MonPlanWrapper
            If Not mpWrapper.ReadFromFile(MonPlanFileToLoad) Then
                'Errors already raised by MonPlanWrapper.ReadFromFile
                Return False
            Else
                MonPlan = mpWrapper.RawMP
                Return True
            End If
        End If
    End Function

    '''<summary>
    ''' Verify that the InputOptions have been filled in correctly.
    ''' </summary> 
    Friend Function Verify() As Boolean
        ' Every check runs, so one call reports all problems. Errors set Ok to False, while
        ' warnings and detail messages leave it unchanged.
        Dim Ok As Boolean = True
        Dim PathExists As Boolean
        Dim Today As Date = DateAndTime.Now.Date

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0108", String.Format("FirstDateInQuarter={0}.", FirstDateInQuarter.ToShortDateString))

        ' Only the first failing branch of this chain is reported. A default date (year 1) stops
        ' at the range error, and the quarter-start and future-date checks are then skipped.
        If FirstDateInQuarter.Year < 2000 Or FirstDateInQuarter.Year > 2099 Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0092", String.Format("FirstDateInQuarter ({0}) is invalid. Cannot continue.", FirstDateInQuarter))
            Ok = False
        ElseIf CalendarRoutines.GetFirstDateInQuarter(FirstDateInQuarter) <> FirstDateInQuarter Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0093", String.Format("FirstDateInQuarter ({0})  is not the first date in a quarter. Cannot continue.", FirstDateInQuarter))
            Ok = False
        ElseIf FirstDateInQuarter > Today Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0094", String.Format("FirstDateInQuarter ({0}) is later than today's date ({1}).", FirstDateInQuarter, Today))
        ElseIf FirstDateInQuarter > CalendarRoutines.GetFirstDateInPreviousQuarter(Today) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-0095", String.Format("FirstDateInQuarter ({0}) is later than the start of the most recent complete quarter ({1}).", FirstDateInQuarter, CalendarRoutines.GetFirstDateInPreviousQuarter(Today)))
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0489", String.Format("ORIS={0}, UnitID={1}.", ORIS, UnitID))

        If Not CedarSetupIsOK Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0096", "CeDAR DI has not been setup successfully. Cannot continue without a CeDAR DI.")
            Ok = False
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0112", String.Format("UnitFolder={0}.", BreezeUnitFolder))
        ' The result gates the three subfolder steps below. When the unit folder is missing, those
        ' folders are neither created nor reported, and only this error is raised.
        PathExists = System.IO.Directory.Exists(BreezeUnitFolder)
        If Not PathExists Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0097", String.Format("Unit folder '{0}' does not exist, or is not accessible.", BreezeUnitFolder))
            Ok = False
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0113", String.Format("WorkFolder={0}.", BreezeWorkingFolder))
        If Not System.IO.Directory.Exists(BreezeWorkingFolder) Then
            ' A missing working folder is created, and the Fatal severity is used when creation
            ' throws.
            If PathExists Then
                Try
                    System.IO.Directory.CreateDirectory(BreezeWorkingFolder)
                    MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0098", String.Format("Created working folder '{0}'.", BreezeWorkingFolder))
                Catch ex As Exception
                    ' The exception text is passed as an extra argument alongside the formatted
                    ' message.
                    MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-0099", String.Format("Can't create working folder '{0}'.", BreezeWorkingFolder), ex.Message)
                    Ok = False
                End Try
            End If
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0114", String.Format("CandidateEDRsFolder={0}.", BreezeCandidateEDRsFolder))
        If Not System.IO.Directory.Exists(BreezeCandidateEDRsFolder) Then
            If PathExists Then
                Try
                    System.IO.Directory.CreateDirectory(BreezeCandidateEDRsFolder)
                    MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0100", String.Format("Created candidate EDRs folder '{0}'.", BreezeCandidateEDRsFolder))
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-0101", String.Format("Can't create candidate EDRs folder '{0}'.", BreezeCandidateEDRsFolder), ex.Message)
                    Ok = False
                End Try
            End If
        End If

        ' Handled like the two folders above, but no detail line logs this folder's path
        ' beforehand.
        If Not System.IO.Directory.Exists(BreezeOfficialDataFolder) Then
            If PathExists Then
                Try
                    System.IO.Directory.CreateDirectory(BreezeOfficialDataFolder)
                    MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0672", String.Format("Created Breeze official data folder ""{0}"".", BreezeOfficialDataFolder))
                Catch ex As Exception
                    MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BEM-0673", String.Format("Can't create Breeze official data folder ""{0}"".", BreezeOfficialDataFolder), ex.Message)
                    Ok = False
                End Try
            End If
        End If

        ' The ORIS match and the unit lookup need a plan, so both are skipped when MonPlan is
        ' Nothing.
        If MonPlan Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0103", "Monitoring plan is Nothing.")
            Ok = False
        Else
            ' Compares the configured ORIS with the plan's ORIS code, so a plan file for a
            ' different facility fails here.
            If MonPlan.ORISCode_ <> ORIS Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0104", String.Format("ORIS '{0}' does not match the monitor plan ORIS '{1}'.", ORIS, MonPlan.ORISCode_))
                Ok = False
            End If

            ' UnitID must resolve through FindUnitStackPipe_ in the loaded plan.
            If MonPlan.FindUnitStackPipe_(UnitID) Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-0105", String.Format("Unit/stack/pipe '{0}' is not defined in the monitor plan.", UnitID))
                Ok = False
            End If
        End If

        MessageRaising.RaiseMessage(SeverityLevel.Detail, "BEM-0490", String.Format("StopForErrors={0}.", StopForErrors.ToString()))

        Return Ok
    End Function


    ''' <summary>
    ''' Returns Nothing (the default Date) when FirstDateInQuarter is unset, instead of calling
    ''' CalendarRoutines with year 1.
    ''' </summary>
    Public ReadOnly Property LastDateTimeInQuarter() As Date
        Get
            If FirstDateInQuarter = Nothing Then
                Return Nothing
            Else
                Return CalendarRoutines.GetLastDateTimeInQuarter(FirstDateInQuarter)
            End If
        End Get
    End Property

    Public ReadOnly Property CsvFile_RawData() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_raw.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation as the raw file, with suffix "_rawonline.csv".
    ''' </summary>
    Public ReadOnly Property CsvFile_RawDataOnline() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_rawonline.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation, with suffix "_result.csv". Returns Nothing when LogFile is null or empty.
    ''' </summary>
    Public ReadOnly Property CsvFile_ResultData() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_result.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation, with suffix "_resultonline.csv".
    ''' </summary>
    Public ReadOnly Property CsvFile_ResultDataOnline() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_resultonline.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation, with suffix "_history.csv".
    ''' </summary>
    Public ReadOnly Property CsvFile_HistoryData() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_history.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation, with suffix "_historyonline.csv".
    ''' </summary>
    Public ReadOnly Property CsvFile_HistoryDataOnline() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_historyonline.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same derivation, with suffix "_ttttmonthly.csv". For example "unit.log" becomes
    ''' "unit_ttttmonthly.csv".
    ''' </summary>
    Public ReadOnly Property CsvFile_TTTTMonthlyData() As String
        Get
            If Not String.IsNullOrEmpty(LogFile) Then
                Return LogFile.Replace(".log", "_ttttmonthly.csv")
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
End Namespace
