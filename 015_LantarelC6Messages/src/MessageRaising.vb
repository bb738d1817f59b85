''' <summary>
''' Sends every program message through one module-level event, LantarelMessage, each time with a
''' null sender and a new MessageEventArgs. The RaiseMessage overloads differ mainly in how they
''' build the detail text: from joined ParamArray strings, from the caller named by a StackFrame,
''' or, for exceptions, as one message per exception in the InnerException chain. For exceptions
''' they then add up to 12 stack-trace lines of the innermost exception. Overloads without a display
''' argument pass UserDisplayLevel.No. RaiseEvent calls handlers synchronously, so each handler
''' receives the messages of one call in the order they are raised.
''' </summary>
Public Module MessageRaising

    ''' <summary>
    ''' Module events are shared, so any handler attached anywhere receives the messages from every
    ''' overload below.
    ''' </summary>
    Public Event LantarelMessage(ByVal sender As Object, ByVal e As MessageEventArgs)

    '-----------------------------------------------------------------------
    '  Main RaiseMessage routine -- with Array of DetailTexts.  
    '  All others defer to this one, in order to make things clean.
    '-----------------------------------------------------------------------

    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                            ByVal displayToUser As UserDisplayLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal ParamArray detailTexts() As String)

        ' With no detail strings, the detail becomes an empty string and Text shows no braces.
        RaiseEvent LantarelMessage( _
                    Nothing, _
                    New MessageEventArgs( _
                                severity, _
                                displayToUser, _
                                sourceLocation, _
                                basicText, _
                                ConvertDetailTextsToString(detailTexts)))

    End Sub

    ''' <summary>
    ''' Same result as the ParamArray version called with no details.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                    ByVal displayToUser As UserDisplayLevel, _
                    ByVal sourceLocation As String, _
                    ByVal basicText As String)

        RaiseEvent LantarelMessage( _
                    Nothing, _
                    New MessageEventArgs( _
                                severity, _
                                displayToUser, _
                                sourceLocation, _
                                basicText, _
                                ""))
    End Sub

    ''' <summary>
    ''' Shortest form: not shown to users and with no detail text.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                    ByVal sourceLocation As String, _
                   ByVal basicText As String)

        RaiseEvent LantarelMessage( _
                Nothing, _
                New MessageEventArgs( _
                        severity, _
                        UserDisplayLevel.No, _
                        sourceLocation, _
                        basicText, _
                        ""))
    End Sub

    ''' <summary>
    ''' Details are joined with "; " and display is fixed to No. The exception overload with details
    ''' uses this overload for its first message.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal ParamArray detailTexts() As String)

        ''  Call main RaiseMessage
        RaiseEvent LantarelMessage( _
                    Nothing, _
                    New MessageEventArgs( _
                                severity, _
                                UserDisplayLevel.No, _
                                sourceLocation, _
                                basicText, _
                                ConvertDetailTextsToString(detailTexts)))
    End Sub


    ''' <summary>
    ''' The detail becomes the method's reflected type and name, e.g. "Caller=MyApp.Loader.Open".
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal frame As StackFrame)

        ''  Call main RaiseMessage
        RaiseEvent LantarelMessage( _
                    Nothing, _
                    New MessageEventArgs( _
                                severity, _
                                UserDisplayLevel.No, _
                                sourceLocation, _
                                basicText, _
                                String.Format("Caller={0}.{1}", _
                                        frame.GetMethod.ReflectedType.FullName, _
                                        frame.GetMethod.Name)))
    End Sub

    '-----------------------------------------------------------------------
    '  RaiseMessage routine for Exception
    '  
    '  Unwinds the Exception 
    '-----------------------------------------------------------------------
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal ex As Exception, _
                            ByVal ParamArray detailTexts() As String)

        ''  Call main RaiseMessage
        RaiseMessage(severity, sourceLocation, basicText, detailTexts)

        ''  Unwind the exception
        Try  ''  Try to add the calling assembly's name to the source location because it is very helpful
            ' The detail message above is raised before this prefix, so only the exception
            ' messages carry it, e.g. "Loader: Init". If the lookup throws, a fixed marker is
            ' appended instead. Reassigning the ByVal parameter does not touch the caller's
            ' variable.
            sourceLocation = String.Format("{0}: {1}", _
                        System.Reflection.Assembly.GetCallingAssembly.GetName.Name, _
                        sourceLocation)
        Catch
            'Just display the basic text without the assembly name
            sourceLocation &= " [C6MSG-0001]"
        End Try
        ' One call thus yields the detail message, then one message per exception in the chain,
        ' then the trace block.
        UnwindException(severity, sourceLocation, basicText, ex)

    End Sub

    ''' <summary>
    ''' Limits both the exception trace lines and the StackTrace frames that are listed.
    ''' </summary>
    Private Const cMaxFramesToShow As Integer = 12

    ''' <summary>
    ''' Like the overload above, but without the separate detail message. The first event carries
    ''' the outer exception's Message as its detail.
    ''' </summary>
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal ex As Exception)

        ''  First, throw exception's message
        Try  ''  Try to add the calling assembly's name to the source location because it is very helpful
            sourceLocation = String.Format("{0}: {1}", _
                        System.Reflection.Assembly.GetCallingAssembly.GetName.Name, _
                        sourceLocation)
        Catch
            'Just display the basic text without the assembly name
            sourceLocation &= " [C6MSG-0001]"
        End Try
        UnwindException(severity, sourceLocation, basicText, ex)
    End Sub

    ''' <summary>
    ''' Recurses down InnerException, raising one event per level with the same severity, location
    ''' and basic text, and with that level's Message as detail. A chain of three exceptions gives
    ''' three events before any trace.
    ''' </summary>
    Private Sub UnwindException(ByVal severity As SeverityLevel, _
                            ByVal sourceLocation As String, _
                            ByVal basicText As String, _
                            ByVal ex As Exception)
        RaiseEvent LantarelMessage(Nothing, _
                                    New MessageEventArgs(severity, UserDisplayLevel.No, sourceLocation, basicText, ex.Message))

        ''  Then, unwind exception
        If ex.InnerException IsNot Nothing Then
            ''  We're unwinding the exception (i.e., this is the same exception, displayed at deeper level                                
            UnwindException(severity, sourceLocation, basicText, ex.InnerException)

        Else ''  This is the innermost exception -- display its stacktrace
            ' Only the innermost trace is logged. A SimpleMessageException there, or an empty
            ' trace (as on an exception never thrown), skips the whole block. Block lines use
            ' LogOnly with no location, except the closing marker, which carries sourceLocation.
            If Not TypeOf ex Is SimpleMessageException Then
                ''  Unless it's a SimpleMessageException, display the StackTrace                
                If Not String.IsNullOrEmpty(ex.StackTrace) Then
                    ''  Begin
                    RaiseEvent LantarelMessage(Nothing, _
                                    New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, Nothing, _
                                    "========= STACK TRACE =========", Nothing))
                    ''  Message text                
                    RaiseEvent LantarelMessage(Nothing, _
                                    New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, Nothing, _
                                    ex.Message, Nothing))

                    ''  Stack Trace
                    Dim traces() As String
                    ' RemoveEmptyEntries drops blank lines, so index counts only printed lines.
                    traces = ex.StackTrace.Split(New String() {ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)

                    ''  Just display the first N lines
                    Dim index As Integer = 0
                    For Each line As String In traces
                        index += 1
                        RaiseEvent LantarelMessage(Nothing, _
                                        New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, Nothing, _
                                        line, Nothing))
                        If index >= cMaxFramesToShow AndAlso _
                            traces.Length > cMaxFramesToShow Then
                            RaiseEvent LantarelMessage(Nothing, _
                                            New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, Nothing, _
                                            String.Format("{0} additional lines omitted.", traces.Length - index), _
                                            Nothing))
                            Exit For
                        End If
                    Next

                    ''  End
                    RaiseEvent LantarelMessage(Nothing, _
                                    New MessageEventArgs(SeverityLevel.LogOnly, UserDisplayLevel.No, sourceLocation, _
                                    "===============================", Nothing))
                End If
            End If
        End If



    End Sub

    '-----------------------------------------------------------------------
    '  RaiseMessage routine for StackTrace 
    '  
    '  Unwinds the Exception 
    '-----------------------------------------------------------------------
    Public Sub RaiseMessage(ByVal severity As SeverityLevel, _
                                   ByVal sourceLocation As String, _
                                   ByVal basicText As String, _
                                   ByVal st As StackTrace)

        ''  Begin
        RaiseEvent LantarelMessage(Nothing, _
                    New MessageEventArgs(severity, _
                                UserDisplayLevel.No, _
                                sourceLocation, _
                                "========= STACK TRACE =========", _
                                basicText))
        ''  Stack Trace
        For index As Integer = 0 To st.FrameCount - 1
            ' Unlike the exception path, these lines keep the caller's severity and number frames
            ' from 0, e.g. "0:  MyApp.Loader.Open". The basic text travels as the opening marker's
            ' detail.
            Dim frame As StackFrame
            frame = st.GetFrame(index)
            RaiseEvent LantarelMessage(Nothing, _
                        New MessageEventArgs(severity, _
                UserDisplayLevel.No, _
                Nothing, _
                String.Format("{0}:  {1}.{2}", _
                                index, _
                                frame.GetMethod.ReflectedType.FullName, _
                                frame.GetMethod.Name), _
                Nothing))
            ' Index is zero-based, hence the minus one. With 20 frames, frames 0 to 11 print, and
            ' the note reports 20 − 11 − 1 = 8 omitted. With exactly 12 frames, no note appears.
            If index >= cMaxFramesToShow - 1 AndAlso _
                st.FrameCount > cMaxFramesToShow Then
                RaiseEvent LantarelMessage(Nothing, _
                                            New MessageEventArgs(severity, UserDisplayLevel.No, Nothing, _
                                            String.Format("{0} additional frames omitted.", st.FrameCount - index - 1), _
                                            Nothing))
                Exit For
            End If
        Next

        ''  End
        RaiseEvent LantarelMessage(Nothing, _
                    New MessageEventArgs(severity, _
                        UserDisplayLevel.No, _
                        sourceLocation, _
                        "===============================", _
                        Nothing))

    End Sub

    '-----------------------------------------------------------------------
    '  Shared, private function that converts a variable length array of
    '  DetailText strings to a single string with all parts concatenated
    '  with semicolons.
    '-----------------------------------------------------------------------
    Private Function ConvertDetailTextsToString(ByVal DetailTexts() As String) As String
        '' Put variable length array of detailtexts into one
        ''  string, separated by semi-colons
        Dim sb As New System.Text.StringBuilder
        If DetailTexts.Rank <> 1 Then
            Return ""
        End If
        If DetailTexts.Length <= 0 Then
            Return ""
        End If
        ' A single detail is returned unchanged, without separators.
        If DetailTexts.Length = 1 Then
            Return DetailTexts(0)
        End If

        ' The separator goes before every element after the first, so {"a", "b", "c"} becomes "a;
        ' b; c". A null element adds nothing but still gets its separator.
        For index As Integer = 0 To DetailTexts.Length - 1
            If index > 0 Then
                sb.Append("; ")
            End If
            sb.Append(DetailTexts(index))
        Next
        Return sb.ToString()

    End Function

End Module
