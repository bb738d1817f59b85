' Totals event durations for one PID by category, where each category is a SummaryItem holding
' search terms, keyed by its configuration tag name. LoadData fetches the PID's occurrences
' through the COM wrapper and adds each duration to an item whose search term appears in the
' reason text. Durations that match no item build up in an unknown total, which DoubleUnknown
' returns as a raw number and StringUnknown returns as hours and minutes. Items must be added with
' AddSummaryItem before LoadData runs, because occurrences are matched only against the items
' present at that time.
Option Strict On
Option Explicit On

Imports Aspose.Pdf

Public Class SummaryData
    Private mSummaryItemDictionary As New SummaryItemDictionary
    Private mOccRptData As Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper
    Private mPID As Integer
    Private mUnknown As Double
    Private mDiscreteOptions As Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper.DiscreteOptionsEnum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only this constructor creates the COM wrapper that LoadData calls. A setup failure or an
    ''' exception is logged, not thrown, so the object is still returned.
    ''' </summary>
    Public Sub New(ByVal PID As Integer, ByVal DiscreteOptions As Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper.DiscreteOptionsEnum, ByVal dahsID As Integer)
        mOccRptData = New Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper(dahsID, Lantarel.Common.CedarAxBridge.COMWrapperVersion.CedarAxBridge20)
        mPID = PID
        mDiscreteOptions = DiscreteOptions

        Try
            If Not mOccRptData.SetupIsOK Then
                CR_Main.WriteProblemMsg("CR-0024: Setup failed for RG2OccRptDataWrapper object.")
                Exit Sub
            End If
        Catch ex As Exception
            CR_Main.WriteProblemMsg("CR-0025", ex)
        End Try
    End Sub

    Public Sub AddSummaryItem(ByVal ConfigField As XDP_ConfigField)
        Dim newSummaryItem As New SummaryItem(ConfigField)
        mSummaryItemDictionary.Add(ConfigField.TagName, newSummaryItem)
    End Sub

    Public Sub LoadData(ByVal dtmStart As Date, ByVal dtmEnd As Date)
        Dim aryFullData As New Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper.OccInfoCollection
        Dim occInfo As New Lantarel.Common.CedarAxBridge.RG2OccRptDataWrapper.OccInfo
        Dim intDays As Integer
        Dim tempSummaryItem As New SummaryItem
        Dim blnMatch As Boolean

        ' The day count includes both ends: an end date equal to the start gives 1, and an end
        ' date two days later gives 3.
        intDays = CInt(DateDiff(DateInterval.Day, dtmStart, dtmEnd) + 1)

        'Load data via COM interface.
        CR_Main.WriteConsoleMsg(String.Format("Loading data for PID {0}...", PIDFunctions.PIDToStr(mPID)))
        mOccRptData.GetDetailData(mPID, dtmStart, intDays, mDiscreteOptions, aryFullData)
        CR_Main.WriteConsoleMsg(String.Format("Processing data for PID {0}...", PIDFunctions.PIDToStr(mPID)))

        For Each occInfo In aryFullData
            'Compare reason text with text in each summary item to find a match
            For Each tempSummaryItem In Me.mSummaryItemDictionary.Values
                blnMatch = False
                If tempSummaryItem.SearchArray.GetUpperBound(0) >= 0 Then
                    For intItem As Integer = 0 To tempSummaryItem.SearchArray.GetUpperBound(0)
                        If occInfo.ReasonText.ToUpper.IndexOf(tempSummaryItem.SearchArray(intItem).ToUpper) >= 0 Then
                            blnMatch = True
                            Exit For
                        End If
                    Next
                End If
                ' Leaving the loop with blnMatch True keeps tempSummaryItem pointing at the
                ' matched item, which the code below relies on.
                If blnMatch Then Exit For
            Next

            'Add duration to summary item OR unknown total
            If blnMatch Then
                tempSummaryItem.Add(occInfo.Duration)
            Else
                ' mUnknown is never reset, so calling LoadData again adds to the earlier total.
                mUnknown += occInfo.Duration
            End If

        Next

    End Sub
    Default Public ReadOnly Property Item(ByVal Key As String) As SummaryItem
        Get
            If mSummaryItemDictionary.Contains(Key) Then
                Return mSummaryItemDictionary.Item(Key)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SummaryItems() As SummaryItemDictionary
        Get
            Return mSummaryItemDictionary
        End Get
    End Property

    Public ReadOnly Property StringUnknown() As String
        Get
            Dim dblMinutes As Double
            Dim dblHours As Double
            ' Treats mUnknown as minutes: 135 gives 15 minutes and 2 hours, shown as "2:15"; 120
            ' leaves no minutes and is shown as just "2".
            dblMinutes = mUnknown Mod 60
            dblHours = CInt(mUnknown) \ 60
            If dblMinutes > 0 Then
                Return dblHours.ToString & ":" & dblMinutes.ToString("00")
            Else
                Return dblHours.ToString()
            End If
        End Get
    End Property

    Public ReadOnly Property DoubleUnknown() As Double
        Get
            Return mUnknown
        End Get
    End Property

End Class

'END of class module
