Imports Lantarel.Breeze.UI.Editors.CalibrationData
Imports Xceed.Grid
Imports Lantarel.Breeze.General
Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper

''' <summary>
''' The calibration editor on a shown form (under Xvfb), loading a quarter's daily cals from the
''' host stand-in as the main form does. One collection, since the host folder is named by an
''' environment variable.
''' </summary>
<Collection("Host")>
Public Class CalibrationDataEditorTests
    Implements IDisposable

    Private Const cSO2 As Integer = 130120001    ' CeDAR unit 1, group 301
    Private ReadOnly mPlant As New PlantFixture()
    Private ReadOnly mQuarter As New Date(2020, 1, 1)
    Private ReadOnly mForm As New Form
    Private ReadOnly mEditor As New CalibrationDataEditor With {.Dock = DockStyle.Fill}

    Public Sub New()
        mForm.Controls.Add(mEditor)
        mForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        mPlant.Dispose()
    End Sub

    ''' <summary>
    ''' One daily cal of SO2 analyzer A01 (span 500), offline (the unit has no op time): zero then upscale injection
    ''' (reference 400, measured as given), with its upscale cylinder.
    ''' </summary>
    Private Shared Function DailyCal(ByVal id As Integer, ByVal day As Integer, ByVal upscaleMeasured As String) As String
        Return HostRows.DailyCal(id, New Date(2020, 2, day, 8, 0, 0), cSO2, "A01", "HIGH", "500", {"0", "2"}, {"400", upscaleMeasured}, "SO2,BALN", "OFFLINE")
    End Function

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Private Sub Click(ByVal toolStrip As String, ByVal button As String)
        Find(Of ToolStrip)(mEditor, toolStrip).Items(button).PerformClick()
    End Sub

    ''' <summary>
    ''' Two cals of February loaded as the main form loads them: the second one's upscale response is
    ''' 40 off its reference, and the host has flagged it failed.
    ''' </summary>
    Private Function LoadTwoCals(ByVal di As DIWrapper) As GridControl
        mPlant.WriteTable("params", Row("PID=" & cSO2, "Name=SO2 Cal", "Lists=75Cal"))
        mPlant.WriteTable("dailyqa", DailyCal(1, 10, "405"), Row(DailyCal(2, 11, "440"), "Upscale.FailAbove=True"))
        Assert.True(mEditor.LoadData(di, mQuarter, mPlant.Plan, mPlant.Root, New List(Of ILKAnalyzerUsagePeriod), New List(Of IDataImportOverridePeriod)))
        Return Find(Of GridControl)(mEditor, "gcCalibrations")
    End Function

    Private Shared Function CalOfDay(ByVal cals As GridControl, ByVal day As Integer) As DataRow
        Return cals.DataRows.Cast(Of DataRow)().Single(Function(r) CDate(r.Cells("TimeStamp").Value).Day = day)
    End Function

    <Fact>
    Public Sub AnEditedReferenceValueIsSavedToTheHostAndClearsTheConflict()
        Using di = mPlant.OpenDI()
            Dim cals As GridControl = LoadTwoCals(di)
            Assert.Equal(2, cals.DataRows.Count)
            Dim conflict As DataRow = Assert.Single(Find(Of GridControl)(mEditor, "gcConflicts").DataRows)
            Assert.Equal(New Date(2020, 2, 11, 8, 0, 0), conflict.Cells("TimeStamp").Value)

            ' The reference gas was 440: typed into the failed cal's row and saved.
            CalOfDay(cals, 11).Cells("SpanRef").Value = 440D
            Click("CalibrationDataToolStrip", "ButtonSave")

            ' Rechecked, the cal passes.
            Click("CalibrationDataToolStrip", "ButtonRerun")
            Assert.Empty(Find(Of GridControl)(mEditor, "gcConflicts").DataRows)
        End Using

        ' Saved with the fail flag worked out again.
        Using di = mPlant.OpenDI()
            Dim saved = CalData.GetRawDailyQADataForQuarter(mPlant.Plan, di, New BreezeHourlyConfigDictionary, mQuarter).OrderBy(Function(c) c.RecordTime).ToArray()
            Assert.Equal({400D, 440D}, saved.Select(Function(c) c.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.Upscale).Value).ToArray())
            Assert.False(saved(1).Injection_FailAbove(IDailyQAData.InjectionLevelEnum.Upscale))
        End Using
    End Sub

    <Fact>
    Public Sub TheConflictFilterAndNextConflictLeadToTheFailedCal()
        Using di = mPlant.OpenDI()
            Dim cals As GridControl = LoadTwoCals(di)
            Dim failed As DataRow = CalOfDay(cals, 11)

            Click("CalibrationDataToolStrip", "ButtonNext")
            Assert.Same(failed, cals.CurrentRow)

            Dim strip As ToolStrip = Find(Of ToolStrip)(mEditor, "CalibrationDataToolStrip")
            DirectCast(strip.Items("cboSelectedRowFilter"), ToolStripComboBox).SelectedItem = "Conflict Tests Only"
            Assert.Equal({failed}, cals.DataRows.Cast(Of DataRow)().Where(Function(r) r.Visible).ToArray())

            ' Hiding info conflicts (a failed cal is one) hides the conflict and, under this filter, its cal.
            Click("ConflictsToolStrip", "ButtonShowInfoConflicts")
            Assert.Empty(cals.DataRows.Cast(Of DataRow)().Where(Function(r) r.Visible))
            Assert.False(Find(Of GridControl)(mEditor, "gcConflicts").DataRows(0).Visible)
        End Using
    End Sub

End Class
