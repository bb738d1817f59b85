Imports Lantarel.Breeze.XmlEmissions
Namespace Global.Lantarel.Breeze.Shared
Friend Module UnitStackPipeIdListHelper
    Friend Sub AddUspIdToListIfMissing(uspidsFound As List(Of String), ByRef mostRecentUspId As String, unitIdToCheck As String, stackPipeIdToCheck As String)
        'The special assignment order takes the last "new" value added.  
        If Not String.IsNullOrWhiteSpace(stackPipeIdToCheck) Then
            If Not String.IsNullOrWhiteSpace(unitIdToCheck) Then
                ' The unit goes in first, so when both ids are given the stack pipe ends up as
                ' mostRecentUspId.
                AddUspIdToListIfMissing(uspidsFound, mostRecentUspId, unitIdToCheck, Nothing)
            End If
            unitIdToCheck = stackPipeIdToCheck
        End If
        If String.IsNullOrWhiteSpace(unitIdToCheck) Then Exit Sub
        ' String.Compare accepts Nothing on either side, and an id repeating the previous one
        ' leaves the list untouched.
        If String.Compare(mostRecentUspId, unitIdToCheck) = 0 Then Exit Sub 'Weird, but yeah, handles nulls.
        mostRecentUspId = unitIdToCheck
        'Ensure no duplicated and Not adding the same thing twice like in a row.
        If Not uspidsFound.Contains(mostRecentUspId) Then
            uspidsFound.Add(mostRecentUspId)
        End If
    End Sub
End Module
End Namespace
