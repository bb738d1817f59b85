Imports Lantarel.C6.DBIL
Imports Lantarel.C6.Messages
Imports Lantarel.C6.IOS.Engine.IOCore

''' <summary>
''' The user-defined [attribute=ALARMx] entry *correctly* refers to the "alarm condition". 
''' </summary>
Friend Module IOSChannelAttributeAlarmMethods

    ''' <summary>
    ''' <para>Return the alarm category for the given attribute (i.e. attribute
    ''' ALARM4 belongs to the "CEMS" category.</para>
    ''' </summary>
    Public Function GetAlarmCategory(ByVal alarmAttribute As IOSChannelAlarmAttribute) As String
        ' Attributes come in blocks of four. ALARM1-4 and ALARM13-16 are CEMS, ALARM5-8 and
        ' ALARM17-20 are STATUS, and ALARM9-12 and ALARM21-24 are COMM.
        Select Case alarmAttribute
            Case IOSChannelAlarmAttribute.ALARM1 _
                    , IOSChannelAlarmAttribute.ALARM2 _
                    , IOSChannelAlarmAttribute.ALARM3 _
                    , IOSChannelAlarmAttribute.ALARM4 _
                    , IOSChannelAlarmAttribute.ALARM13 _
                    , IOSChannelAlarmAttribute.ALARM14 _
                    , IOSChannelAlarmAttribute.ALARM15 _
                    , IOSChannelAlarmAttribute.ALARM16
                Return "CEMS"
            Case IOSChannelAlarmAttribute.ALARM5 _
                    , IOSChannelAlarmAttribute.ALARM6 _
                    , IOSChannelAlarmAttribute.ALARM7 _
                    , IOSChannelAlarmAttribute.ALARM8 _
                    , IOSChannelAlarmAttribute.ALARM17 _
                    , IOSChannelAlarmAttribute.ALARM18 _
                    , IOSChannelAlarmAttribute.ALARM19 _
                    , IOSChannelAlarmAttribute.ALARM20
                Return "STATUS"
            Case IOSChannelAlarmAttribute.ALARM9 _
                    , IOSChannelAlarmAttribute.ALARM10 _
                    , IOSChannelAlarmAttribute.ALARM11 _
                    , IOSChannelAlarmAttribute.ALARM12 _
                    , IOSChannelAlarmAttribute.ALARM21 _
                    , IOSChannelAlarmAttribute.ALARM22 _
                    , IOSChannelAlarmAttribute.ALARM23 _
                    , IOSChannelAlarmAttribute.ALARM24
                Return "COMM"
            Case Else
                ' Debug.Assert fires only in debug builds; in release any other value, such as
                ' None, silently returns Nothing.
                Debug.Assert(False, "C6IOS-0220")
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Severity is the position within each block of four attributes: first Emergency, second
    ''' Error, third Warning, fourth Information. For example, ALARM14 is CEMS with Error
    ''' severity, and ALARM19 is STATUS with Warning.
    ''' </summary>
    Public Function GetAlarmSeverity(ByVal alarmAttribute As IOSChannelAlarmAttribute) As AlarmSeverityEnum
        ' A zero attribute is checked only in debug builds.
        Debug.Assert(alarmAttribute <> 0, "C6IOS-0221")
        Select Case alarmAttribute
            Case IOSChannelAlarmAttribute.ALARM1 _
                    , IOSChannelAlarmAttribute.ALARM5 _
                    , IOSChannelAlarmAttribute.ALARM9 _
                    , IOSChannelAlarmAttribute.ALARM13 _
                    , IOSChannelAlarmAttribute.ALARM17 _
                    , IOSChannelAlarmAttribute.ALARM21
                Return AlarmSeverityEnum.Emergency
            Case IOSChannelAlarmAttribute.ALARM2 _
                    , IOSChannelAlarmAttribute.ALARM6 _
                    , IOSChannelAlarmAttribute.ALARM10 _
                    , IOSChannelAlarmAttribute.ALARM14 _
                    , IOSChannelAlarmAttribute.ALARM18 _
                    , IOSChannelAlarmAttribute.ALARM22
                Return AlarmSeverityEnum.Error
            Case IOSChannelAlarmAttribute.ALARM3 _
                      , IOSChannelAlarmAttribute.ALARM7 _
                      , IOSChannelAlarmAttribute.ALARM11 _
                      , IOSChannelAlarmAttribute.ALARM15 _
                      , IOSChannelAlarmAttribute.ALARM19 _
                      , IOSChannelAlarmAttribute.ALARM23
                Return AlarmSeverityEnum.Warning
            Case IOSChannelAlarmAttribute.ALARM4 _
                   , IOSChannelAlarmAttribute.ALARM8 _
                   , IOSChannelAlarmAttribute.ALARM12 _
                   , IOSChannelAlarmAttribute.ALARM16 _
                   , IOSChannelAlarmAttribute.ALARM20 _
                   , IOSChannelAlarmAttribute.ALARM24
                Return AlarmSeverityEnum.Information
            Case Else
                ' Returning Nothing from an enum-typed function yields the enum's zero value,
                ' not a null.
                Debug.Assert(False, "C6IOS-0222")
                Return Nothing
        End Select
    End Function

End Module


Public Class IOSChannel
    Inherits IOCore.IOSChannelCore

    Friend Sub New(ByVal parent As IOS.Engine.IOSMain _
                   , ByVal configRecord As ConfigIO6Channel)

        MyBase.New(parent, configRecord.ChannelID _
                   , configRecord.ChannelName _
                   , configRecord.DeviceID _
                   , configRecord.HWAddress _
                   , configRecord.HWQty _
                   , configRecord.HWBit _
                   , configRecord.HWDataType _
                   , configRecord.DASDataType _
                   , configRecord.RefreshRate _
                   , configRecord.HWRead _
                   , configRecord.HWWrite _
                   , configRecord.Attributes _
                   , configRecord.UnitID _
                   , configRecord.GroupNumber _
                   , configRecord.ScalingHWMin _
                   , configRecord.ScalingHWMax _
                   , configRecord.ScalingDASMin _
                   , configRecord.ScalingDASMax)
        mParent = parent
    End Sub

    Private mParent As IOS.Engine.IOSMain
    Public ReadOnly Property Parent() As IOS.Engine.IOSMain
        <DebuggerStepThrough()> Get
            Return mParent
        End Get
    End Property

    ''' <summary>
    ''' Checks the channel's attributes and, if the channel is intended to function as an alarm monitor (i.e. the channel
    ''' has an  ALARM attribute that contains the name of the system alarm to create/remove/become active/become inactive),
    ''' then this method creates an AlarmMonitor object to service the channel.
    ''' </summary>
    ''' <remarks>If the channel is a valid alarm, the alarm is created, and an AlarmMonitor object is created to HANDLE the
    ''' alarm.</remarks>
    Friend Sub SetupAlarmMonitor()
        ' A channel with no attributes gets no alarm monitor.
        If Me.Attributes Is Nothing OrElse Me.Attributes.Length = 0 Then Exit Sub
        For Each aChannelAttrib As String In Me.Attributes
            ' The prefix test ignores case, so "alarm3" is passed on for parsing; whether it
            ' is recognized depends on GetAlarmAttribute.
            If Not String.IsNullOrEmpty(aChannelAttrib) AndAlso aChannelAttrib.StartsWith("ALARM", StringComparison.InvariantCultureIgnoreCase) Then
                ' Channel might be an alarm monitor...one I/O channel can support only one alarm monitor though.
                Dim alarmAttrib As IOSChannelAlarmAttribute = IOSChannelAttributeMethods.GetAlarmAttribute(aChannelAttrib)
                ' An attribute with the ALARM prefix that does not parse is logged and
                ' skipped; it does not block a later valid one.
                If alarmAttrib = IOSChannelAlarmAttribute.None Then
                    ' channel has an attribute that begins with the alarm prefix (i.e.; "ALARM") but is invalid.
                    ' log warning message
                    RaiseMessage(SeverityLevel.Warning, "C6IOS-0243" _
                                , String.Format("Channel {0} '{1}': attribute '{2}' starts with '{3}', but is not a recognized alarm attribute. Attribute will be ignored." _
                                , Me.ChannelID, Me.ChannelName _
                                , aChannelAttrib _
                                , "ALARM"))
                    Continue For
                ElseIf Me.mAlarmMonitor IsNot Nothing Then
                    ' channel already has an alarm associated; ignore this one.
                    ' log warning message
                    RaiseMessage(SeverityLevel.Warning, "C6IOS-0244" _
                                 , String.Format("Channel {0} '{1}' has multiple alarm attributes; attribute '{2}' will be ignored." _
                                 , Me.ChannelID, Me.ChannelName, aChannelAttrib))
                    Continue For
                End If

                ' channel has a valid attribute that begins with the alarm prefix.
                Me.mAlarmMonitor = New AlarmMonitorForChannel(Me.mParent, Me, alarmAttrib)
            End If
        Next
    End Sub

    Private mAlarmMonitor As AlarmMonitorForChannel = Nothing
    ''' <summary>
    ''' Does nothing for a channel without an alarm monitor.
    ''' </summary>
    Friend Sub RecreateAlarm()
        If mAlarmMonitor Is Nothing Then
            ' no alarm has been set.
        Else
            mAlarmMonitor.RecreateAlarm()
        End If
    End Sub

End Class
