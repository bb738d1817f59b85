' Publishes messages to every subscriber of one shared event, always with a Nothing sender, so all
' parts of the program report through a single channel. The RaiseMessage overloads build
' MessageEventArgs from plain text, joined detail strings, a calling frame, an exception chain or
' a stack trace. Overloads without a display level use UserDisplayLevel.No. Exception and
' stack-trace reports expand into a run of events: a header, one event per line or frame up to
' cMaxFramesToShow, an omission note and a closing rule, so handlers receive them as consecutive
' entries.
Imports System.Text


Namespace Lantarel.Common.General
Public Module MessageRaising
    Public Event LantarelMessage(ByVal sender As Object, ByVal e As MessageEventArgs)
    ''' <summary>
    ''' Caps the lines or frames listed per trace; anything beyond the cap is reported only as a
    ''' count.
    ''' </summary>
    Private Const cMaxFramesToShow As Integer = 10

    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal displayToUser As UserDisplayLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal ParamArray detailTexts As String())
        RaiseEvent LantarelMessage(Nothing, _
         New MessageEventArgs(severity, displayToUser, sourceLocation, basicText, ConvertDetailTextsToString(detailTexts)))
    End Sub

    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal displayToUser As UserDisplayLevel, ByVal sourceLocation As String, ByVal basicText As String)
        RaiseEvent LantarelMessage(Nothing, _
         New MessageEventArgs(severity, displayToUser, sourceLocation, basicText, ""))
    End Sub

    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal sourceLocation As String, ByVal basicText As String)
        RaiseEvent LantarelMessage(Nothing, _
         New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, basicText, ""))
    End Sub

    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal ParamArray detailTexts As String())
        RaiseEvent LantarelMessage(Nothing, _
         New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, basicText, ConvertDetailTextsToString(detailTexts)))
    End Sub

    ''' <summary>
    ''' The detail names the frame's method as its reflected type's full name, a dot and the method
    ''' name.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal frame As System.Diagnostics.StackFrame)

        RaiseEvent LantarelMessage(Nothing, _
            New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, basicText, _
                                 String.Format("Caller={0}.{1}", frame.GetMethod.ReflectedType.FullName, frame.GetMethod.Name))
                                 )
    End Sub

    ''' <summary>
    ''' The first event carries the exception's own message at the given severity. An inner
    ''' exception recurses with the same texts, so each level of the chain adds one event. Only the
    ''' innermost exception, which has no inner one, gets its stack trace listed, and those lines
    ''' are all LogOnly.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal ex As Exception)

        RaiseEvent LantarelMessage(Nothing, _
             New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, basicText, ex.Message))

        If ex.InnerException IsNot Nothing Then
            MessageRaising.RaiseMessage(severity, sourceLocation, basicText, ex.InnerException)
        ElseIf Not String.IsNullOrEmpty(ex.StackTrace) Then

            RaiseEvent LantarelMessage(Nothing, _
                 New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, "========= STACK TRACE =========", Nothing))
            RaiseEvent LantarelMessage(Nothing, _
                 New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, ex.Message, Nothing))

            ' Splitting on CRLF with empty entries removed turns each trace line into one event.
            Dim lines() As String = ex.StackTrace.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim num As Integer = 0

            For Each line As String In lines
                num += 1
                RaiseEvent LantarelMessage(Nothing, _
                    New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, line, Nothing))

                If num >= cMaxFramesToShow AndAlso lines.Length > cMaxFramesToShow Then
                    RaiseEvent LantarelMessage(Nothing, _
                       New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, String.Format("{0} additional lines omitted.", lines.Length - num), Nothing))
                    Exit For
                End If
            Next

            RaiseEvent LantarelMessage(Nothing, _
                 New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, "===============================", Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the exception overload, every event here, header and rule included, uses the caller's
    ''' severity, and basicText travels as the header's detail.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, ByVal sourceLocation As String, ByVal basicText As String, ByVal st As System.Diagnostics.StackTrace)

        RaiseEvent LantarelMessage(Nothing, _
             New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, "========= STACK TRACE =========", basicText))

        For i As Integer = 0 To st.FrameCount - 1
            Dim frame As System.Diagnostics.StackFrame = st.GetFrame(i)
            RaiseEvent LantarelMessage(Nothing, _
                New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, String.Format("{0}: " & " {1}.{2}", i, frame.GetMethod.ReflectedType.FullName, frame.GetMethod.Name), Nothing))

            ' The test i >= 9 matches the tenth frame, one below cMaxFramesToShow. With 15 frames,
            ' frames 0 to 9 are listed and 15 - 9 - 1 gives "5 additional frames omitted."
            If i >= 9 AndAlso st.FrameCount > cMaxFramesToShow Then
                RaiseEvent LantarelMessage(Nothing, _
                    New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, String.Format("{0} additional frames omitted.", st.FrameCount - i - 1), Nothing))
                Exit For
            End If
        Next

        RaiseEvent LantarelMessage(Nothing, _
             New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, "===============================", Nothing))

    End Sub

    ''' <summary>
    ''' A ParamArray given no arguments arrives as an empty array and yields an empty string. A
    ''' single text is returned as is, and several are joined with "; ", so {"a","b"} becomes "a;
    ''' b".
    ''' </summary>
    Private Function ConvertDetailTextsToString(ByVal DetailTexts As String()) As String
        If DetailTexts.Length = 1 Then
            Return DetailTexts(0)
        Else
            ' Combine all detail texts into one...
            Dim stb As New StringBuilder
            Dim i As Integer

            For i = 0 To DetailTexts.Length - 1
                If i > 0 Then
                    stb.Append("; ")
                End If
                stb.Append(DetailTexts(i))
            Next
            Return stb.ToString
        End If
    End Function

End Module
End Namespace
