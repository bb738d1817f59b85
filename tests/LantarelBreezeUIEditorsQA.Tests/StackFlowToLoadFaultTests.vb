Imports System.Reflection
Imports System.Threading
Imports Lantarel.Breeze.UI.Editors.QA
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Breeze.QACertMain.DataPrep_SFTL
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.EmissionsMain
Imports Xceed.Grid

''' <summary>
''' The stack flow-to-load check editor and the reference view, on plant 1234 of the first quarter
''' of 2020, whose flow system sits on stack CS001 of unit 1. In the collection of the other editor
''' tests: Mono's windows are not to be made on two threads at once.
''' </summary>
<Collection("Host")>
Public Class StackFlowToLoadFaultTests
    Implements IDisposable

    ''' <summary>
    ''' Flags for reaching the editor's private instance members, since the tests drive the editor's
    ''' steps directly rather than through its controls.
    ''' </summary>
    Private Const NonPublicInstance As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    Private ReadOnly mPlan As New MonitoringPlan With {.ORISCode = "1234"}
    Private ReadOnly mStack As IUnitStackPipe = mPlan.AddMonitorLocation_("CS001")
    Private ReadOnly mEditor As New EditorSFTLCheck
    Private ReadOnly mForm As New Form
    ''' <summary>
    ''' Captured at construction so that Dispose can restore it. One test installs a
    ''' WindowsFormsSynchronizationContext on this thread, and that context must not carry over into
    ''' later tests in the collection.
    ''' </summary>
    Private ReadOnly mOldContext As SynchronizationContext = SynchronizationContext.Current
    Private ReadOnly mDialogs As New DialogAnswers

    ''' <summary>
    ''' Tears down in reverse of use: first the dialog answers, then the form holding the reference
    ''' view, then the editor, and last the thread's synchronization context.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mDialogs.Dispose()
        mForm.Dispose()
        mEditor.Dispose()
        SynchronizationContext.SetSynchronizationContext(mOldContext)
    End Sub

    ''' <summary>
    ''' Invokes a non-public instance method of the shared editor by name. An unknown name makes
    ''' GetMethod return Nothing, so the test then fails inside Invoke.
    ''' </summary>
    Private Function Call_(ByVal name As String, ByVal ParamArray args As Object()) As Object
        Return GetType(EditorSFTLCheck).GetMethod(name, NonPublicInstance).Invoke(mEditor, args)
    End Function

    <Fact>
    Public Sub TheHourlyDataOfACheckOnAStackIsShown()
        ' The inputs are those of unit 1; the check's data, as the evaluation keys it, is of stack
        ' CS001: one hour with a flow MODC.
        mEditor.Setup(mPlan, New InputOptions With {.ORIS = 1234, .UnitID = "1", .FirstDateInQuarter = New Date(2020, 1, 1)}, Nothing)
        ' Builds one series per StackFlowToLoadParamEnum member, keyed by AssembleSFTLDataKey for
        ' plant 1234 and stack CS001, each one hour long from 2020-01-01 00:00.
        Dim data As New DPADictionary()
        For Each p As StackFlowToLoadParamEnum In [Enum].GetValues(GetType(StackFlowToLoadParamEnum))
            Dim key As String = AssembleSFTLDataKey(1234, "CS001", p)
            ' Members from IsAtReferenceLoad onward get Boolean series and earlier members get
            ' numeric ones, so this relies on the enum's order. The CType to IDPA gives both
            ' branches of If a common type.
            data.Add(key, If(p >= StackFlowToLoadParamEnum.IsAtReferenceLoad, CType(New DPA(Of Boolean)("t", New Date(2020, 1, 1), 1, TimeInterval.OneHour, key), IDPA),
                                                                               New DPANumeric(Of TermiteDecimal)("t", New Date(2020, 1, 1), 1, TimeInterval.OneHour, key)))
        Next
        ' Only the MODC series gets a value, 1 at index 0; every other series stays unset.
        DirectCast(data(AssembleSFTLDataKey(1234, "CS001", StackFlowToLoadParamEnum.MODC)), DPANumeric(Of TermiteDecimal)).SetValueN(0, New TermiteDecimal(1D))
        ' Creates the private nested row tag type, fills its UnitStack and Data fields, and
        ' installs it as the editor's check under analysis, without going through the editor's
        ' selection.
        Dim check As Object = Activator.CreateInstance(GetType(EditorSFTLCheck).GetNestedType("QAUI_SFTL_RowTagData", BindingFlags.NonPublic))
        check.GetType().GetField("UnitStack", NonPublicInstance).SetValue(check, mStack)
        check.GetType().GetField("Data", NonPublicInstance).SetValue(check, data)
        GetType(EditorSFTLCheck).GetField("mSFTLAnalysisToCheck", NonPublicInstance).SetValue(mEditor, check)

        ' LoadHourlyDataGrid reads the installed check, so the field must be set before this call.
        Call_("LoadHourlyDataGrid")

        Assert.Equal(1, Find(Of GridControl)(mEditor, "xgcSFTLHourlyData").DataRows.Count)
    End Sub

    <Fact>
    Public Sub TheHighCheckTakesTheHigherAndTheLowCheckTheLowerOfTheTwoNormalLevels()
        ' H is the normal level and L the second, so each finder has to choose by level and not by
        ' which field holds the code.
        Dim load As New MonitoringLoadData With {.NormalLevelCode = LevelCodeType.H, .SecondLevelCode = LevelCodeType.L}

        Assert.Equal(OperatingLevelCodeType.High, Call_("FindHighestNormalOperatingLevel", load))
        Assert.Equal(OperatingLevelCodeType.Low, Call_("FindLowestNormalOperatingLevel", load))
    End Sub

    <Fact>
    Public Sub APeakingQualificationEndingOnTheQuartersLastDayMakesThePeakingCheck()
        ' BeginDate takes a Date but EndDate is given as text; the qualification ends on
        ' 2020-03-31.
        mStack.MonitoringQualificationData.Add(New MonitoringQualificationData With {.QualificationTypeCode = QualTypeCodeType.PK, .BeginDate = New Date(2019, 1, 1), .EndDate = "2020-03-31"})

        ' The check is made at the last hour of the quarter.
        Assert.True(CBool(Call_("IsPeakingUnitStack", mPlan, mStack, New Date(2020, 3, 31, 23, 0, 0))))
    End Sub

    <Fact>
    Public Sub TheLevelOfAReferenceWithoutAReferenceRecordDoesNotHoldTheFocus()
        ' Installed before the view is created and shown, so that work the view posts runs through
        ' a WinForms context.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim view As New SFTLReference With {.Dock = DockStyle.Fill}
        mForm.Controls.Add(view)
        mForm.Show()
        ' The summary names stack CS001 and system 400, but the plan holds no reference record for
        ' them.
        view.Setup(New TestSummaryData With {.TestTypeCode = TestTypeCodeType.SFTL, .USPID = "CS001", .MonitoringSystemID = "400"}, mPlan)

        ' ValidateChildren returns False when a control cancels its validation and keeps the
        ' focus. Unexpected must also stay Nothing, meaning no dialog came up that the test did
        ' not expect.
        Assert.True(view.ValidateChildren())
        Assert.Null(mDialogs.Unexpected)
    End Sub

End Class
