''' <summary>
''' Carries one message as event data. The constructor fills five read-only fields, and nothing
''' changes them afterwards. Text joins the basic text with the source location in square brackets
''' and the detail in braces, skipping either part when it is null or empty. TextAndSeverity puts
''' the severity name in angle brackets in front of the same layout, and ToString returns it.
''' IsSeriousError and IsError compare the severity against fixed enum values, where lower numbers
''' mean graver messages.
''' </summary>
Public Class MessageEventArgs
    Inherits EventArgs
    ' Messsage Parts
    '   Severity -- Very Important (determines how it is logged,
    '                               whether it is sent to users)
    '   Source location -- Important (some mechanism to determine causality)
    '   BasicText -- Important (basic explanation)
    '   DetailText -- Sometimes very useful, sometimes not.

    '-----------------------------  
    '  Public Readonly Properties
    '-----------------------------
    Public ReadOnly Severity As SeverityLevel
    Public ReadOnly DisplayToUser As UserDisplayLevel
    Public ReadOnly SourceLocation As String
    Public ReadOnly BasicText As String
    Public ReadOnly DetailText As String

    '-----------------------------
    '  Constructors
    '-----------------------------
    Public Sub New(ByVal severity As SeverityLevel, _
                    ByVal displayToUser As UserDisplayLevel, _
                    ByVal sourceLocation As String, _
                    ByVal basicText As String, _
                    ByVal detailText As String)
        Me.Severity = severity
        Me.DisplayToUser = displayToUser
        Me.SourceLocation = sourceLocation
        Me.BasicText = basicText
        Me.DetailText = detailText
    End Sub

    '-----------------------------
    '  Properties
    '-----------------------------  
    Public ReadOnly Property Text() As String
        Get
            ' For BasicText "Load failed", SourceLocation "Init" and DetailText "", this yields
            ' "Load failed [Init]". A null BasicText adds nothing, because StringBuilder.Append
            ' ignores null.
            Dim sb As New System.Text.StringBuilder
            sb.Append(BasicText)
            If Not SourceLocation Is Nothing AndAlso _
                    SourceLocation.Length > 0 Then
                sb.Append(" [")
                sb.Append(SourceLocation)
                sb.Append("]")
            End If
            If Not DetailText Is Nothing AndAlso _
                    DetailText.Length > 0 Then
                sb.Append(" {")
                sb.Append(DetailText)
                sb.Append("}")
            End If
            Return sb.ToString
        End Get
    End Property

    Public ReadOnly Property TextAndSeverity() As String
        Get
            Dim sb As New System.Text.StringBuilder
            sb.Append("<")
            ' Format "g" gives the enum name for the value, or its number when no name matches.
            ' Many SeverityLevel names share one value, so the name printed is not fixed by this
            ' code.
            sb.Append([Enum].Format(GetType(SeverityLevel), Severity, "g"))
            sb.Append("> ")
            sb.Append(BasicText)
            If Not SourceLocation Is Nothing AndAlso _
                    SourceLocation.Length > 0 Then
                sb.Append(" [")
                sb.Append(SourceLocation)
                sb.Append("]")
            End If
            If Not DetailText Is Nothing AndAlso _
                    DetailText.Length > 0 Then
                sb.Append(" {")
                sb.Append(DetailText)
                sb.Append("}")
            End If
            Return sb.ToString
        End Get
    End Property

    Public ReadOnly Property IsSeriousError() As Boolean
        Get
            ' True for values 20 and below: CodeError, SeriousError and MaxX.
            Return (Severity <= SeverityLevel.CodeError)
        End Get
    End Property
    Public ReadOnly Property IsError() As Boolean
        Get
            ' Values 40 and below count, so ConfigFatalError and Error are included, while
            ' ConfigError (50) is not.
            Return (Severity <= SeverityLevel.Error)
        End Get
    End Property

    '---------------------------------------------------------------
    '  Override ToString
    '---------------------------------------------------------------

    Public Overrides Function ToString() As String

        ' Logging through ToString therefore shows the severity prefix.
        Return TextAndSeverity

    End Function


End Class
