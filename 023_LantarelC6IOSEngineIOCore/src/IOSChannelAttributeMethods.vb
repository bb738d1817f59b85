Imports Lantarel.C6.IOS.DataObjects

Public Module IOSChannelAttributeMethods

    ''' <summary>
    ''' Translates a string into an IOSChannelAlarmAttribute.
    ''' </summary>
    ''' <param name="attribute">The value to translate</param>
    ''' <returns>The translated value. Zero if the string is null or empty, the string does
    ''' not begin with "ALARM", or the string does not match an enum value. This return value 
    ''' signifies the default (None) enum value.</returns>
    Public Function GetAlarmAttribute(ByVal attribute As String) As IOSChannelAlarmAttribute

        Dim returnValue As IOSChannelAlarmAttribute = IOSChannelAlarmAttribute.None

        ' Only text starting with "ALARM", in any case, is parsed; anything else returns None
        ' without calling Parse.
        If Not String.IsNullOrEmpty(attribute) AndAlso _
           attribute.StartsWith("ALARM", StringComparison.InvariantCultureIgnoreCase) Then

            ' A name with no matching member throws from Parse; the exception is swallowed so None
            ' is returned.
            Try
                ' Hyphens and underscores are dropped and case is ignored, so "alarm-1", "ALARM_1"
                ' and "Alarm1" all name the same member.
                returnValue = CType([Enum].Parse(GetType(IOSChannelAlarmAttribute), _
                                                 attribute.ToUpperInvariant.Replace("-", Nothing).Replace("_", Nothing), True), _
                                    IOSChannelAlarmAttribute)

            Catch ex As Exception
                ' do nothing

            End Try
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' True if <paramref name="alarmAttribute"/> is an Alarm0 attribute; false otherwise.
    ''' </summary>
    ''' <param name="alarmAttribute">The alarm attribute to test.</param>
    ''' <returns>Returns true if <paramref name="alarmAttribute"/> is an attribute that could cause a 
    ''' system alarm if set with a different name.</returns>
    ''' <remarks>An alarm0 attribute is an attribute that implies Alarm0 in the CCEditTools.
    ''' Specifically, Alarm1-Alarm12. They will cause a system alarm if any attributes in those 
    ''' groups are defined with different names.</remarks>
    Public Function GetIsAlarm0(ByVal alarmAttribute As IOSChannelAlarmAttribute) As Boolean

        ' The assert runs only in debug builds; elsewhere None falls to Case Else and returns
        ' False.
        Debug.Assert(alarmAttribute <> IOSChannelAlarmAttribute.None, "C6IOSCORE-0114")
       
        ' Only Alarm1 through Alarm12 count; every other member returns False.
        Select Case alarmAttribute
            Case IOSChannelAlarmAttribute.Alarm1, IOSChannelAlarmAttribute.Alarm2, IOSChannelAlarmAttribute.Alarm3, IOSChannelAlarmAttribute.Alarm4, IOSChannelAlarmAttribute.Alarm5, _
                 IOSChannelAlarmAttribute.Alarm6, IOSChannelAlarmAttribute.Alarm7, IOSChannelAlarmAttribute.Alarm8, IOSChannelAlarmAttribute.Alarm9, IOSChannelAlarmAttribute.Alarm10, _
                 IOSChannelAlarmAttribute.Alarm11, IOSChannelAlarmAttribute.Alarm12
                Return True

            Case Else
                Return False
        End Select

    End Function

End Module
