' An immutable pair of a positive length and a calendar unit, used to step timestamps forward by a
' fixed amount with DateAdd. The constructor accepts only Second, Minute, Hour, Day, Month or Year
' and a length of at least one. The fields are read-only, so every instance keeps those rules for
' life. Equality compares both fields, Clone builds a fresh instance through the same checks, and
' IntervalTypeVB6 maps the unit to the VB6 interval letter codes.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Lantarel.Common.General

    <DebuggerDisplay("Interval = {ToString}")> _
    Public Class TimeInterval
        Implements ICloneable

        ''' <summary>
        ''' Shared one-hour interval, whose ToString gives "1-Hour".
        ''' </summary>
        Public Shared OneHour As TimeInterval = New TimeInterval(1, Microsoft.VisualBasic.DateInterval.Hour)

        Public Sub New(ByVal intervalLength As Integer, ByVal intervalType As Microsoft.VisualBasic.DateInterval)
            ' Rejects Quarter, Week, WeekOfYear, DayOfYear and Weekday, so IntervalTypeVB6 only
            ' ever receives the six types it maps.
            If (intervalType <> Microsoft.VisualBasic.DateInterval.Hour) AndAlso _
               (intervalType <> Microsoft.VisualBasic.DateInterval.Minute) AndAlso _
               (intervalType <> Microsoft.VisualBasic.DateInterval.Second) AndAlso _
               (intervalType <> Microsoft.VisualBasic.DateInterval.Day) AndAlso _
               (intervalType <> Microsoft.VisualBasic.DateInterval.Month) AndAlso _
               (intervalType <> Microsoft.VisualBasic.DateInterval.Year) Then
                Throw New ArgumentOutOfRangeException("intervalType", intervalType, "Illegal interval type. [CGL-0007]")
            End If
            ' Zero or negative lengths are refused, so any loop that steps by this interval always
            ' advances.
            If intervalLength < 1 Then
                Throw New ArgumentOutOfRangeException("intervalLength", intervalLength, "Illegal interval length. [CGL-0008]")
            End If
            Me.IntervalType = intervalType
            Me.IntervalLength = intervalLength
        End Sub ' New( intervalLength as Integer, intervalType As Microsoft.VisualBasic.DateInterval )

        ' When called, will return IntervalLength and IntervalType appended together
        <DebuggerStepThrough()> _
        Public Overrides Function ToString() As String
            ' For example, length 15 with Minute gives "15-Minute".
            Return IntervalLength & "-" & IntervalType.ToString
        End Function

        ' The property values
        Public ReadOnly IntervalLength As Integer
        Public ReadOnly IntervalType As Microsoft.VisualBasic.DateInterval

        ' Convert into VB6's interval string
        ' Not currently supporting quarter
        Public Function IntervalTypeVB6() As String
            Select Case IntervalType
                Case Microsoft.VisualBasic.DateInterval.Day
                    Return "d"
                Case Microsoft.VisualBasic.DateInterval.Hour
                    Return "h"
                Case Microsoft.VisualBasic.DateInterval.Minute
                    Return "n"
                Case Microsoft.VisualBasic.DateInterval.Month
                    Return "m"
                Case Microsoft.VisualBasic.DateInterval.Second
                    Return "s"
                Case Microsoft.VisualBasic.DateInterval.Year
                    Return "yyyy"
                Case Else
                    ' Falls back to "s" after raising a code-error message, rather than throwing.
                    MessageRaising.RaiseMessage(SeverityLevel.CodeError, "CGL-0009", _
                                                "Unknown interval type '" & Me.IntervalType.ToString & "'.")
                    Return "s"
            End Select
        End Function ' IntervalTypeVB6() As String

        ' equality
        Public Shared Operator =(ByVal x As TimeInterval, ByVal y As TimeInterval) As Boolean
            ' Value equality on both fields, so two separately built one-hour intervals compare
            ' equal.
            Return (x.IntervalLength = y.IntervalLength) AndAlso (x.IntervalType = y.IntervalType)
        End Operator

        ' inequality
        Public Shared Operator <>(ByVal x As TimeInterval, ByVal y As TimeInterval) As Boolean
            Return (x.IntervalLength <> y.IntervalLength) OrElse (x.IntervalType <> y.IntervalType)
        End Operator

        ''' <summary>
        ''' Rebuilds through the constructor, which runs the validation again on values that already
        ''' passed it.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New TimeInterval(Me.IntervalLength, Me.IntervalType)
        End Function ' Clone() As Object Implements ICloneable.Clone
    End Class

End Namespace
