' Holds the conflicts found by the checks as a list of OneConflict records. It adds read-only
' counts per severity, an Add overload that builds a record from its parts, and a Clone that
' yields a new list with the same entries.
Option Strict On
Imports Lantarel.SharedModels.Breeze
Imports Lantarel.SharedModels.ReportV2

Public Class ConflictList
    Inherits List(Of OneConflict)
    Implements ICloneable

    Public ReadOnly Property CountOfSerious As Integer
        Get
            Dim count As Integer = 0

            ' Counts over a ToArray snapshot rather than over the list itself; the three counters
            ' below follow the same pattern, each for one severity.
            For Each conf As OneConflict In Me.ToArray()
                If conf.Severity = ConflictSeverity.Serious Then count += 1
            Next

            Return count
        End Get
    End Property

    Public ReadOnly Property CountOfOnlineWarnings As Integer
        Get
            Dim count As Integer = 0

            For Each conf As OneConflict In Me.ToArray()
                If conf.Severity = ConflictSeverity.OnlineWarning Then count += 1
            Next

            Return count
        End Get
    End Property

    Public ReadOnly Property CountOfOfflineWarnings As Integer
        Get
            Dim count As Integer = 0

            For Each conf As OneConflict In Me.ToArray()
                If conf.Severity = ConflictSeverity.OfflineWarning Then count += 1
            Next

            Return count
        End Get
    End Property

    Public ReadOnly Property CountOfInfo As Integer
        Get
            Dim count As Integer = 0

            For Each conf As OneConflict In Me.ToArray()
                If conf.Severity = ConflictSeverity.Info Then count += 1
            Next

            Return count
        End Get
    End Property

    Public Sub Add(sourceCodeLocation As String, description As String, severity As ConflictSeverity, tstamp As Date, affectedItemNames As OneConflict.OneConflictItemName())
        Dim record As New OneConflict

        record.SourceLocation = sourceCodeLocation
        record.Desc = description
        record.Severity = severity
        ' Date.MinValue marks a conflict that applies to all hours, so AllHours is set and TStamp
        ' is left at its default instead of being assigned.
        If tstamp = Date.MinValue Then
            record.AllHours = True
        Else
            record.TStamp = tstamp
        End If
        record.AffectedItemNames = affectedItemNames

        MyBase.Add(record)
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        ' Entries go into the new list through AddRange in their current order; no per-entry Clone
        ' is called here.
        Dim newList As New ConflictList
        newList.AddRange(Me)
        Return newList
    End Function
End Class
