' Sorts a WatchdogState into known OK, known failure or indeterminate through three Shared checks.
' Each check has its own Select Case list, so a state missing from all three lists makes every
' check return False. Callers should not treat a False from one check as meaning another holds.
Imports System

Public Class WatchdogStateMethods

    ''' <summary>
    ''' The private constructor stops instances from being created, so only the Shared functions are
    ''' used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsWatchdogStateKnownOk(ByVal state As WatchdogState) As Boolean
        Select Case state
            ' OK and OKButMostRecentReadFailed count as known OK alongside OKSimulationMode.
            Case WatchdogState.OKSimulationMode, WatchdogState.OK, WatchdogState.OKButMostRecentReadFailed
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsWatchdogStateKnownFailure(ByVal state As WatchdogState) As Boolean
        Select Case state
            ' Frozen and ReadAttemptsFailed are the only states this check reports as failures.
            Case WatchdogState.Frozen, WatchdogState.ReadAttemptsFailed
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsWatchdogStateIndeterminate(ByVal state As WatchdogState) As Boolean
        Select Case state
            ' Only these two states count as indeterminate.
            Case WatchdogState.NotKnownValid, WatchdogState.InUnknownState
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
