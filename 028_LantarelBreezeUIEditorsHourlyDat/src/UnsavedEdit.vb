#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    ''' <summary>
    ''' One unsaved edit of a data point: the new value or the new monitor code of a PID in one
    ''' hour. A data point may have one of each, kept under different keys.
    ''' </summary>
    Friend Class UnsavedEdit

        Public ReadOnly PID As Integer
        Public ReadOnly TStamp As Date
        Public ReadOnly IsValue As Boolean

        ''' <summary>
        ''' The new value as text (SaveAll also writes TermiteDecimal, Double and Integer values),
        ''' or for an MC edit the monitor code as an Integer.
        ''' </summary>
        Public NewValue As Object

        Public Sub New(ByVal pid As Integer, ByVal tstamp As Date, ByVal isValue As Boolean)
            Me.PID = pid
            Me.TStamp = tstamp
            Me.IsValue = isValue
        End Sub

        Public ReadOnly Property IsMC As Boolean
            Get
                Return Not IsValue
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return AssembleKey(PID, TStamp, IsValue)
            End Get
        End Property

        ''' <summary>
        ''' The dictionary key of an edit, e.g. "130120001 2020010105 V" (or "MC" for a monitor
        ''' code).
        ''' </summary>
        Public Shared Function AssembleKey(ByVal pid As Integer, ByVal tstamp As Date, ByVal isValue As Boolean) As String
            Return String.Format("{0} {1:yyyyMMddHH} {2}", pid, tstamp, If(isValue, "V", "MC"))
        End Function

    End Class

End Namespace
