Option Strict On
Option Explicit On 
Option Infer Off

Imports Lantarel.Common.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlEmissions
Imports Lantarel.Breeze.OfficialData


Namespace Lantarel.Breeze.EmissionsMain.RecordPrep.SummaryValues

''' <summary>
''' Utility functions to load prior-quarter summary data.
''' </summary>
Public Class PriorQuarterLoader

    Private Sub New()
    End Sub

    ''' <summary>
    ''' If we never load prior quarter summary data, unit totals for Q2 includes Q1 totals, unit total ofr Q3 includes Q1 & Q2 totals...
    ''' If we save the running total for the calendar year, we can find Q1 totals in Q2 and Q1 and Q2 totals in Q3.
    ''' </summary>
    ''' <param name="mp">Current monitorign plan.</param>
    ''' <param name="firstDateInQuarter">Current quarter.</param>
    ''' <returns>True if we loaded the previous quarter summary data. False if we had a problem. Always True for Q1.</returns>
    Public Shared Function LoadSummaryData(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal history As HistoryData) As Boolean


        Dim success As Boolean = True

        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
            success = success And LoadSummaryData_OneUSP(mp, usp, firstDateInQuarter, history)
        Next

        Return success

    End Function

    ''' <summary>
    ''' Load the cumulative prior quarter data for one unit/st/pipe.
    ''' </summary>
    Public Shared Function LoadSummaryData_OneUSP(ByVal mp As MonitoringPlan, ByVal usp As IUnitStackPipe, ByVal firstDateInQuarter As Date, ByVal history As HistoryData) As Boolean

        Dim success As Boolean = True

        If GetQuarterNumber(firstDateInQuarter) = 1 Then
            Return True
        End If

        Dim previousQuarterFirstDate As Date = GetFirstDateInPreviousQuarter(firstDateInQuarter)

        Dim historySummaryRecords As IDictionary(Of String, HistorySummaryData) = history.Loader.LoadSummaryData(mp.ORISCode_, usp.ID_, previousQuarterFirstDate)

        If historySummaryRecords Is Nothing Then
            RaiseMessage(SeverityLevel.Information, UserDisplayLevel.General, "BEM-0664", "Can't load previous quarter summary data from a local ECMPS database. " & My.Application.Info.ProductName & " will assume the unit did not operate in prior quarters this calendar year. This will affect cumulative values.", "PrevQtr=" & CStr(previousQuarterFirstDate))
            success = False

        Else

            For Each historySummaryData As HistorySummaryData In historySummaryRecords.Values
                history.SummaryData.Add(historySummaryData.Key, historySummaryData)
            Next

        End If
        Return success

    End Function

End Class
End Namespace
