Imports System.Reflection
Imports MigrateC4ToC5

''' <summary>
''' The queries on the legacy Jet file. Jet is not here, so the query text is checked.
''' </summary>
Public Class LegacyQueryTests

    <Fact>
    Public Sub OccurrenceQueryWithoutDatesKeepsTheOccurrenceType()
        ' No dates given: the importer passes MinValue and MaxValue.
        Dim build As MethodInfo = GetType(LegacyOccurrenceData).GetMethod("GetOccurrenceRecords_BuildSQL", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim sql As String = CStr(build.Invoke(Nothing, New Object() {Date.MinValue, Date.MaxValue, OccurrenceType.CemsDowntime}))
        Assert.Contains("WHERE ([OccurrenceType]=4)", sql)
    End Sub

    <Fact>
    Public Sub CalibrationQueryWithoutDatesKeepsTheScales()
        Dim build As MethodInfo = GetType(LegacyCalData).GetMethod("GetCalRecords_BuildSQL", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim sql As String = CStr(build.Invoke(Nothing, New Object() {Date.MinValue, Date.MaxValue, "0,1"}))
        Assert.Contains("WHERE ([AnalyzerScale] IN (0,1))", sql)
    End Sub

End Class
