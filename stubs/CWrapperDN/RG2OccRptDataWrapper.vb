' STAND-IN for the data-acquisition host's occurrence report COM server
' "CWrapperDN.RG2OccRptDataWrapper" (version 4; C5WrapperDN.RG2OccRptDataWrapper inherits it). It
' lists the stored occurrences (occurrences.txt, see DIWrapper) as the report's OccInfo XML; it
' computes no report of its own.

Public Class RG2OccRptDataWrapper
    Inherits HostComponent

    Public Function Setup(ByVal dahsID As Integer) As Boolean
        Return SelectDahs(dahsID)
    End Function

    ''' <summary>
    ''' The occurrences of occurrencePID that start on the numberOfRptIntervals days from startDate
    ''' on. Options (flags): 1 excursions, 2 downtimes (both when neither is set), 32 also the
    ''' excludable ones.
    ''' </summary>
    Public Function GetDetailData(ByVal occurrencePID As Integer, ByVal startDate As Date, ByVal numberOfRptIntervals As Integer, ByVal discreteOptions As Integer, ByRef occInfoReport As String) As Boolean
        Dim excursions As Boolean = (discreteOptions And 3) <> 2
        Dim downtimes As Boolean = (discreteOptions And 3) <> 1
        Dim params = ReadRows("params").ToDictionary(Function(r) CInt(r("PID")))
        Dim report As New XElement("OccInfoList")
        For Each occ In LoadRecords(Of OccurrenceRecord)("occurrences").OrderBy(Function(o) o.StartDate)
            If Not occ.StartDate.HasValue OrElse occ.StartDate.Value < startDate OrElse occ.StartDate.Value >= startDate.AddDays(numberOfRptIntervals) Then Continue For
            Dim isDowntime As Boolean = downtimes AndAlso occ.HasDowntime AndAlso occ.Downtime_PID = occurrencePID
            If Not isDowntime AndAlso Not (excursions AndAlso occ.HasExcursion AndAlso occ.Excursion_PID = occurrencePID) Then Continue For
            Dim excludable As Boolean = If(isDowntime, occ.Downtime_Excludable, occ.Excursion_Excludable)
            If excludable AndAlso (discreteOptions And 32) = 0 Then Continue For
            report.Add(New XElement("OccInfo",
                New XElement("AffectedPID", occ.AffectedPID),
                New XElement("ParameterName", If(params.ContainsKey(occ.AffectedPID), Field(params(occ.AffectedPID), "Name"), "")),
                New XElement("OccurrencePID", occurrencePID),
                New XElement("StartTime", occ.StartDate.Value.ToString("yyyy-MM-ddTHH:mm:ss", Invariant)),
                New XElement("Duration", occ.Duration),
                New XElement("ReasonText", If(isDowntime, occ.Downtime_Reason, occ.Excursion_Reason)),
                New XElement("ActionText", If(isDowntime, occ.Downtime_Action, occ.Excursion_Action)),
                New XElement("Excluded", If(excludable, 1, 0)),
                New XElement("ValueAvg", If(occ.NValue.HasValue, occ.NValue.Value.ToString(Invariant), occ.TextValue)),
                New XElement("ValueLimit", If(isDowntime, "", occ.Excursion_Limit))))
        Next occ
        occInfoReport = report.ToString()
        Return True
    End Function
End Class
