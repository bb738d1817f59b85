' Carries one message raised through the messaging module to its handlers as read-only fields, and
' renders it as display text. Both text properties use the same layout of basic text, bracketed
' source location and braced detail. TextAndSeverity adds the severity name in front, and ToString
' returns that fuller form. The severity checks treat lower SeverityLevel values as more severe.
Imports System.Text


Namespace Lantarel.Common.General
Public Class MessageEventArgs
    Inherits EventArgs

    Public ReadOnly Severity As SeverityLevel
    Public ReadOnly DisplayToUser As UserDisplayLevel
    Public ReadOnly SourceLocation As String
    Public ReadOnly BasicText As String
    Public ReadOnly DetailText As String

    Public Sub New(ByVal severity As SeverityLevel, ByVal displayToUser As UserDisplayLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal detailText As String)
        Me.Severity = severity
        Me.DisplayToUser = displayToUser
        Me.SourceLocation = sourceLocation
        Me.BasicText = basicText
        Me.DetailText = detailText
    End Sub

    ''' <summary>
    ''' Location and detail that are Nothing or empty are left out along with their brackets, so
    ''' BasicText "Load failed", SourceLocation "Reader" and an empty DetailText give "Load failed
    ''' [Reader]".
    ''' </summary>
    Public ReadOnly Property Text() As String
        Get
            Dim stb As New StringBuilder

            stb.Append(BasicText)
            If Not SourceLocation Is Nothing AndAlso SourceLocation.Length > 0 Then
                stb.Append(" [")
                stb.Append(SourceLocation)
                stb.Append("]")
            End If
            If Not DetailText Is Nothing AndAlso DetailText.Length > 0 Then
                stb.Append(" {")
                stb.Append(DetailText)
                stb.Append("}")
            End If

            Return stb.ToString
        End Get
    End Property

    Public ReadOnly Property TextAndSeverity() As String
        Get
            Dim stb As New StringBuilder

            stb.Append("<")
            ' The "g" format yields the member name, or the number when the value matches no named
            ' member.
            stb.Append([Enum].Format(GetType(SeverityLevel), Severity, "g"))
            stb.Append("> ")
            stb.Append(BasicText)
            If Not SourceLocation Is Nothing AndAlso SourceLocation.Length > 0 Then
                stb.Append(" [")
                stb.Append(SourceLocation)
                stb.Append("]")
            End If
            If Not DetailText Is Nothing AndAlso DetailText.Length > 0 Then
                stb.Append(" {")
                stb.Append(DetailText)
                stb.Append("}")
            End If

            Return stb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Counts any severity whose enum value is at or below SeriousError, so levels ordered before
    ''' it count as well.
    ''' </summary>
    Public ReadOnly Property IsSeriousError() As Boolean
        Get
            Return Severity <= SeverityLevel.SeriousError
        End Get
    End Property
    Public ReadOnly Property IsError() As Boolean
        Get
            Return Severity <= SeverityLevel.Error
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return TextAndSeverity
    End Function

End Class
End Namespace
