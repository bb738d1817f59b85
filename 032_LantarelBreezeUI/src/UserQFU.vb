' Holds the settings for one unit and quarter: plant identifiers, database names and connection
' strings, folder paths and the period lists, and works out which monitoring plan file to use. The
' plan file is resolved lazily: setting UnitFolder or MonPlanFileFromUser clears the cached
' choice, and the next read of MonPlanFileToUse runs FindMonPlanFileToUse. That search calls
' FindMonPlanInFolder, which scans a folder for plans matching ORIS and UnitID. The work,
' candidate and log paths are derived from UnitFolder and FirstDateInQuarter, so both must be set
' before those properties are read.
#Region "Imports statements"

Option Strict Off
Option Explicit On

Imports Lantarel.Breeze.General
Imports Lantarel.Common.General
Imports Lantarel.Breeze.OfficialData

#End Region

Namespace Lantarel.Breeze.UI
Public Class UserQFU
    Implements ICloneable

#Region "Public members"

    Public FirstDateInQuarter As DateTime
    Public ORIS As Integer
    Public FacilityName As String
    Public UnitID As String
    Private mUnitFolder As String
    Private mMonPlanFileFromUser As String
    Private mMonPlanFileToUse As String
    Public ConfigDB As String
    Public DataDB As String
    Public UserDB As String
    Public SQLSiteID As String
    Public SQLConfigConnection As String
    Public SQLDataConnection As String
    Public SQLShortTermDataConnection As String
    Public SubpartTTTTVisible As Boolean
    Private mSubpartTTTTUnits As New List(Of BreezeConfigSubpartTTTTUnit)
    Private mLKAnalyzerUsagePeriods As New List(Of ILKAnalyzerUsagePeriod)
    Private mDataImportOverridePeriods As New List(Of IDataImportOverridePeriod)

    ''' <summary>
    ''' Returns the live list rather than a copy, so callers fill or edit it in place; being
    ''' read-only only stops the list itself from being replaced.
    ''' </summary>
    Public ReadOnly Property LKAnalyzerUsagePeriods() As IList(Of ILKAnalyzerUsagePeriod)
        Get
            Return mLKAnalyzerUsagePeriods
        End Get
    End Property

    Public ReadOnly Property DataImportOverridePeriods() As IList(Of IDataImportOverridePeriod)
        Get
            Return mDataImportOverridePeriods
        End Get
    End Property
    Public ReadOnly Property SubpartTTTTUnits() As IList(Of BreezeConfigSubpartTTTTUnit)
        Get
            Return mSubpartTTTTUnits
        End Get
    End Property

    Public Property UnitFolder() As String
        Get
            Return mUnitFolder
        End Get
        Set(ByVal value As String)
            ' Clearing the cache makes the next read of MonPlanFileToUse search again against the
            ' new folder.
            mUnitFolder = value
            'Definitely we want to look for the mon plan to use.
            mMonPlanFileToUse = Nothing
        End Set
    End Property

    ''' <summary>
    ''' The file selected by the user -- may be a folder or file.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MonPlanFileFromUser() As String
        Get
            Return mMonPlanFileFromUser
        End Get
        Set(ByVal value As String)
            mMonPlanFileFromUser = value
            'Definitely we want to look for the mon plan to use.
            mMonPlanFileToUse = Nothing
        End Set
    End Property

    ''' <summary>
    ''' The fully-qualified file name to use.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MonPlanFileToUse() As String
        Get
            ' Nothing means either not yet searched or the last search found nothing, so an
            ' unresolved plan is searched for again on every read.
            If mMonPlanFileToUse Is Nothing Then
                FindMonPlanFileToUse()
            End If
            Return mMonPlanFileToUse
        End Get
    End Property

    Public ReadOnly Property WorkFolder() As String
        Get
            ' For example, a FirstDateInQuarter of 1 April 2024 whose quarter number comes back as
            ' 2 gives UnitFolder\Work 2024q2.
            Return System.IO.Path.Combine(UnitFolder, String.Format("Work {0}q{1}", FirstDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(FirstDateInQuarter)))
        End Get
    End Property

    Public ReadOnly Property OfficialDataFolder() As String
        Get
            Return System.IO.Path.Combine(UnitFolder, "Official Data")
        End Get
    End Property

    Public ReadOnly Property CandidatesFolder() As String
        Get
            Return System.IO.Path.Combine(WorkFolder, "Candidate Files")
        End Get
    End Property

    Public ReadOnly Property LogsFolder() As String
        Get
            Return System.IO.Path.Combine(WorkFolder, "Logs")
        End Get
    End Property

#End Region


#Region "ICloneable Members"

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone makes a shallow copy, so the clone shares the three lists with the
        ' original; adding a period to one shows up in the other.
        Return Me.MemberwiseClone()
    End Function

#End Region

    Public Sub FindMonPlanFileToUse()
        Try
            ' The user's choice wins. An existing file is used as is. An existing folder is
            ' scanned and its result kept even when it is Nothing, with no fallback to the unit
            ' folder.
            If Not String.IsNullOrEmpty(mMonPlanFileFromUser) Then
                If System.IO.File.Exists(mMonPlanFileFromUser) Then
                    mMonPlanFileToUse = mMonPlanFileFromUser
                    Exit Sub
                End If
                If System.IO.Directory.Exists(mMonPlanFileFromUser) Then
                    mMonPlanFileToUse = FindMonPlanInFolder(mMonPlanFileFromUser)
                    Exit Sub
                End If
                ' A path that is neither an existing file nor an existing folder falls through to
                ' the unit folder search below.
                mMonPlanFileToUse = Nothing
            End If
            If Not String.IsNullOrEmpty(mUnitFolder) AndAlso System.IO.Directory.Exists(mUnitFolder) Then
                Dim monPlan As String
                monPlan = FindMonPlanInFolder(mUnitFolder)
                If Not String.IsNullOrEmpty(monPlan) Then
                    mMonPlanFileToUse = monPlan
                    Exit Sub
                End If
                Dim parentFolder As String
                parentFolder = mUnitFolder
                ' Walks upward one level at a time, for example from C:\Plants\Unit1 to C:\Plants
                ' and then to C:\, stopping at the first folder that holds a matching plan or when
                ' no parent name is left.
                Do
                    Try
                        parentFolder = System.IO.Path.GetDirectoryName(parentFolder)
                    Catch ex As Exception
                    End Try
                    monPlan = FindMonPlanInFolder(parentFolder)
                    If Not String.IsNullOrEmpty(monPlan) Then
                        mMonPlanFileToUse = monPlan
                        Exit Sub
                    End If
                Loop While Not String.IsNullOrEmpty(parentFolder)
            End If
            'We didn't find anything, but the code set to Nothing will explain all.
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0046", "Can't determine monitor plan file to use. " & ex.Message, "MPFromuser=" & mMonPlanFileFromUser)
        End Try
        ' This is reached only when no Exit Sub ran, meaning nothing was found or an exception was
        ' reported, so the cache is left empty.
        mMonPlanFileToUse = Nothing
    End Sub

    ''' <summary>
    ''' Find a monitoring plan file in the given unit folder, if any, returning the name of the
    ''' file if found and Nothing if not.
    ''' </summary>
    ''' <param name="folderName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindMonPlanInFolder(ByVal folderName As String) As String
        Try
            Dim scanResults As IList(Of FileScanner.FileScanResults)
            scanResults = FileScanner.ScanFolder(folderName, False)
            If scanResults Is Nothing OrElse scanResults.Count = 0 Then
                Return Nothing
            End If
            Dim candidates As New List(Of String)
            For Each fileInfo As FileScanner.FileScanResults In scanResults
                ' A file counts only if the scanner typed it as a monitoring plan, its ORIS equals
                ' this unit's ORIS, and its USPIDs include UnitID.
                If fileInfo.FileType = FileScanner.ScannedFileType.Monplan AndAlso fileInfo.Oris = ORIS AndAlso fileInfo.USPIDs.Contains(UnitID) Then
                    candidates.Add(fileInfo.Filename)
                End If
            Next
            If candidates.Count = 0 Then
                Return Nothing
            End If
            If candidates.Count = 1 Then
                Return candidates(0)
            End If
            'Since dates in a monitoring plan file name are YYYYMMDD format,
            'everything gets sorted to a reasonable newest to oldest order.
            candidates.Sort()
            ' The sort is ascending, so the last entry is the greatest name; for example, of two
            ' plans dated 20230101 and 20240315, the 20240315 file is returned.
            Return candidates(candidates.Count - 1)
        Catch ex As Exception
            ' Errors are reported as a message rather than thrown, and the function then returns
            ' Nothing, so callers treat a failed scan the same as finding no plan.
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0047", "Can't determine monitor plan file to use. " & ex.Message, "Folder=" & folderName)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns true if any of the Access DB file name properties is set.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AccessDBFileDefined() As Boolean
        Get
            ' True when at least one of the three database names is non-empty; all three empty or
            ' Nothing gives False.
            Return (Not String.IsNullOrEmpty(ConfigDB) OrElse Not String.IsNullOrEmpty(DataDB) OrElse Not String.IsNullOrEmpty(UserDB))
        End Get
    End Property

End Class
End Namespace
