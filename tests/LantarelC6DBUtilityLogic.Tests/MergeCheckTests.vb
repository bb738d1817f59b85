Imports System.IO
Imports Lantarel.C6.DBUtility.Logic

''' <summary>Merge.PreliminaryCheckBeforeMerge on zips made by the zip step (DBUtilityFunctions).</summary>
Public Class MergeCheckTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, because xUnit builds a new
    ''' instance per test; Dispose deletes the folder with everything in it.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "dbucheck_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The table list passed to every check holds just "Alarms", which matches the one data file
    ''' that MakeZip writes.
    ''' </summary>
    Private ReadOnly mTables As New Collection From {"Alarms"}

    Public Sub New()
        Directory.CreateDirectory(mRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mRoot, True)
    End Sub

    ''' <summary>Zips a folder holding one data file and, when given, a Lookup.txt.</summary>
    Private Function MakeZip(ByVal name As String, ByVal lookupLines As String()) As String
        ' Puts the zip's sources in a subfolder named after the zip, so several zips can share
        ' mRoot without their files colliding.
        Dim folder As String = mRoot & "\" & name
        Directory.CreateDirectory(folder)
        File.WriteAllText(folder & "\Alarms.dat", "rows")
        If lookupLines IsNot Nothing Then File.WriteAllLines(folder & "\Lookup.txt", lookupLines)
        ' The folder's contents go into a zip named after the folder, directly in mRoot, with a
        ' batch file path inside the source folder. The assert makes a zipping failure show up
        ' here, not as a failed merge check.
        Assert.True(DBUtilityFunctions.ZippingFilesInDestinationFolder(folder, folder & "\" & name & ".bat", mRoot, name & ".zip"))
        Return name & ".zip"
    End Function

    ''' <summary>
    ''' Wraps the check with mRoot as the zip location and the shared table list, and discards the
    ''' data start and end dates it reports. Only the pass or fail and the period result are
    ''' returned.
    ''' </summary>
    Private Function Check(ByVal merge As Merge, ByVal zipName As String, ByVal startDate As Date, ByVal endDate As Date, ByRef result As SelectedTimePeriodCheck) As Boolean
        Dim dataStart, dataEnd As Date
        Return merge.PreliminaryCheckBeforeMerge(mRoot, zipName, startDate, endDate, mTables, result, dataStart, dataEnd)
    End Function

    <Fact>
    Public Sub RejectsZipWithoutLookupFile()
        Dim merge As New Merge(Nothing, New C5IniFileWrapper, "S1")
        Dim result As SelectedTimePeriodCheck
        ' With no Lookup.txt in the zip, the check fails whatever period is selected.
        Assert.False(Check(merge, MakeZip("NoLookup", Nothing), New Date(2024, 3, 1), New Date(2024, 3, 2), result))
        Assert.StartsWith("Unable to locate the lookup file", merge.Message)
        ' After the rejected check, the source data file is still on disk in the zip's source
        ' folder.
        Assert.True(File.Exists(mRoot & "/NoLookup/Alarms.dat"))
    End Sub

    <Fact>
    Public Sub SelectionInsideDataPeriodIsNotAccepted()
        ' The lookup file gives this site's ID and a data period covering all of March 2024.
        Dim zipName As String = MakeZip("March", {"SiteID=S1", "StartDate=2024-03-01 00:00:00", "EndDate=2024-03-31 23:59:59"})
        Dim result As SelectedTimePeriodCheck
        ' A selection of 2 to 3 March lies wholly inside 1 to 31 March, so the check fails with
        ' WithinTimePeriodOfData. Each call gets a new Merge.
        Assert.False(Check(New Merge(Nothing, New C5IniFileWrapper, "S1"), zipName, New Date(2024, 3, 2), New Date(2024, 3, 3), result))
        Assert.Equal(SelectedTimePeriodCheck.WithinTimePeriodOfData, result)
        ' Starting on 28 February puts the selection before the data's 1 March start, so it is
        ' reported as OutsideTimePeriodOfData, and the check still returns False.
        Assert.False(Check(New Merge(Nothing, New C5IniFileWrapper, "S1"), zipName, New Date(2024, 2, 28), New Date(2024, 3, 3), result))
        Assert.Equal(SelectedTimePeriodCheck.OutsideTimePeriodOfData, result)
    End Sub

    <Fact>
    Public Sub RejectsDataOfAnotherSite()
        Dim merge As New Merge(Nothing, New C5IniFileWrapper, "S1")
        Dim zipName As String = MakeZip("Other", {"SiteID=S2", "StartDate=2024-03-01 00:00:00", "EndDate=2024-03-01 23:59:59"})
        Dim result As SelectedTimePeriodCheck
        ' The selection matches the data period exactly, so only the site mismatch (S2 in the
        ' lookup, S1 for the Merge) can fail the check. Because the site is compared before any
        ' period comparison, result stays HasNotChecked.
        Assert.False(Check(merge, zipName, New Date(2024, 3, 1), New Date(2024, 3, 1, 23, 59, 59), result))
        Assert.Equal("SiteID in the zip file does not match the siteID of the site.", merge.Message)
        Assert.Equal(SelectedTimePeriodCheck.HasNotChecked, result)
    End Sub

End Class
