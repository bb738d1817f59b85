' Adds typed, XML-ignored views over monitoring-plan records whose dates, hours, percentages,
' years and span readings are held as text or as separate date and hour fields. The date helpers
' combine a date with an hour field into one DateTime, and a missing or unreadable end date
' becomes DateTime.MaxValue so the period is open-ended. The location properties expose one shared
' identifier as either a unit ID or a stack/pipe ID, with the choice derived from the identifier
' itself. The numeric wrappers map text to nullable values and back, with Nothing for blank or
' unparseable text.
Imports Lantarel.Breeze.General
Imports System.Globalization

Partial Public Class MonitoringDefaultData

    ''' <summary>
    ''' Starts from BeginDate at its own time of day and adds BeginHour as whole hours, so BeginHour
    ''' "13" on a midnight date gives 13:00 that day.
    ''' </summary>
    Public Function BeginDateHour_() As DateTime
        Dim hour As Integer = 0
        Dim bd As DateTime = Me.BeginDate
        ' Integer.TryParse writes 0 into hour when the text is empty, Nothing or non-numeric, so a
        ' bad hour leaves the begin date unshifted instead of failing.
        Integer.TryParse(Me.BeginHour, hour)
        bd = bd.AddHours(hour)
        Return bd
    End Function
    ''' <summary>
    ''' Returns the last minute covered by the end hour, so an end date and hour can be compared
    ''' against timestamps as an inclusive upper bound.
    ''' </summary>
    Public Function EndDateHour_() As DateTime
        Dim hour As Integer = 0
        Dim temp As DateTime
        Dim ed As DateTime
        If DateTime.TryParse(Me.EndDate, temp) Then
            Integer.TryParse(Me.EndHour, hour)
            ' With EndHour "23" on a midnight date this gives 23:59 that day; an unreadable
            ' EndHour gives 00:59.
            ed = temp.AddHours(hour).AddMinutes(59)
        Else
            ' An EndDate that does not parse in the current culture, including empty or Nothing,
            ' marks the record as still active with no end.
            ed = DateTime.MaxValue
        End If

        Return ed
    End Function

End Class

Partial Public Class MonitoringLocationData

    ''' <summary>
    ''' Returns USPID only while the identifier is classed as a unit ID; otherwise Nothing, so
    ''' exactly one of UnitID_ and StackPipeID_ returns the shared value.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property UnitID_() As String
        Get

            Select Case USPIDElementName
                Case USPIDChoiceType.UnitID
                    Return USPID
                Case Else
                    Return Nothing
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Mirror of UnitID_: USPID when it is classed as a stack or pipe ID, otherwise Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property StackPipeID_() As String
        Get

            Select Case USPIDElementName
                Case USPIDChoiceType.StackPipeID
                    Return USPID
                Case Else
                    Return Nothing
            End Select

        End Get
    End Property

    ''' <summary>
    ''' The kind is recomputed from USPID on every read through
    ''' UnitStackPipeIDFunctions.IsStackOrPipeID, and the setter discards its value, so changing the
    ''' kind means changing USPID itself.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            If UnitStackPipeIDFunctions.IsStackOrPipeID(Me.USPID) Then
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If

        End Get
        Set(ByVal value As USPIDChoiceType)

        End Set
    End Property
End Class


Partial Public Class MonitoringMethodData

    ''' <summary>
    ''' Same rule as MonitoringDefaultData: BeginDate plus BeginHour hours, with an unreadable hour
    ''' counting as zero.
    ''' </summary>
    Public Function BeginDateHour_() As DateTime
        Dim hour As Integer = 0
        Dim bd As DateTime = Me.BeginDate
        Integer.TryParse(Me.BeginHour, hour)
        bd = bd.AddHours(hour)
        Return bd
    End Function
    ''' <summary>
    ''' Inclusive end at minute 59 of EndHour, or DateTime.MaxValue when EndDate does not parse.
    ''' </summary>
    Public Function EndDateHour_() As DateTime
        Dim hour As Integer = 0
        Dim temp As DateTime
        Dim ed As DateTime
        If DateTime.TryParse(Me.EndDate, temp) Then
            Integer.TryParse(Me.EndHour, hour)
            ed = temp.AddHours(hour).AddMinutes(59)
        Else
            ed = DateTime.MaxValue
        End If

        Return ed
    End Function

End Class


Partial Public Class MonitoringQualificationData

''' <summary>
''' Reads EndDate as a DateTime in the current culture, returning DateTime.MaxValue when the text is
''' empty or unreadable so the qualification has no end.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property EndDate_() As DateTime
    Get
        Dim edate As DateTime
        If DateTime.TryParse(Me.EndDate, edate) Then
            Return edate
        End If

        Return DateTime.MaxValue

    End Get
    Set(ByVal value As DateTime)
        ' Only the date part is kept, so setting DateTime.MaxValue stores "9999-12-31", which
        ' reads back as that day at midnight rather than as MaxValue.
        Me.EndDate = value.ToString("yyyy-MM-dd")
    End Set
End Property

End Class

Partial Public Class MonitoringQualPercentData

''' <summary>
''' Parses with the invariant culture and NumberStyles.Number, so "1,234.5" reads as 1234.5, while
''' exponent text or a blank field yields Nothing.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property AveragePercentValue_() As Nullable(Of Decimal)
    Get
            Dim l_value As Decimal
            If Decimal.TryParse(Me.AveragePercentValue, NumberStyles.Number, CultureInfo.InvariantCulture, l_value) Then
                Return l_value
            End If

            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Decimal))
        If value.HasValue Then
            ' F1 rounds to one decimal place, so 12.36 is stored as "12.4" and a later
            ' read returns 12.4, not the value that was set. Both the format and
            ' Decimal.TryParse use the invariant culture.
            Me.AveragePercentValue = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
        Else
            ' Nothing is stored as an empty string, which the getter reads back as Nothing.
            Me.AveragePercentValue = ""
        End If
    End Set
End Property


''' <summary>
''' Uses Integer.TryParse with the current culture; blank or non-integer text such as "2010.5" reads
''' as Nothing, and the setter writes the plain digits or an empty string.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property QualificationYear_() As Nullable(Of Integer)
    Get
            Dim l_Int As Integer
            If Integer.TryParse(Me.QualificationYear, l_Int) Then
                Return l_Int
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Integer))
        If value.HasValue Then
            Me.QualificationYear = value.Value.ToString
        Else
            Me.QualificationYear = ""
        End If
    End Set
End Property

''' <summary>
''' Same invariant-culture parse and one-decimal F1 write as AveragePercentValue_, applied to the
''' first-year percentage.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr1PercentageValue_() As Nullable(Of Decimal)
    Get
            Dim l_value As Decimal
            If Decimal.TryParse(Me.Yr1PercentageValue, NumberStyles.Number, CultureInfo.InvariantCulture, l_value) Then
                Return l_value
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Decimal))
        If value.HasValue Then
            Me.Yr1PercentageValue = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
        Else
            Me.Yr1PercentageValue = ""
        End If
    End Set
End Property


''' <summary>
''' Same integer mapping as QualificationYear_ for the first data year; empty text means no year.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr1QualificationDataYear_() As Nullable(Of Integer)
    Get
            Dim l_Int As Integer
            If Integer.TryParse(Me.Yr1QualificationDataYear, l_Int) Then
                Return l_Int
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Integer))
        If value.HasValue Then
            Me.Yr1QualificationDataYear = value.Value.ToString
        Else
            Me.Yr1QualificationDataYear = ""
        End If
    End Set
End Property


''' <summary>
''' Second-year percentage, with the same rounding to one decimal place on write.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr2PercentageValue_() As Nullable(Of Decimal)
    Get
            Dim l_value As Decimal
            If Decimal.TryParse(Me.Yr2PercentageValue, NumberStyles.Number, CultureInfo.InvariantCulture, l_value) Then
                Return l_value
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Decimal))
        If value.HasValue Then
            Me.Yr2PercentageValue = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
        Else
            Me.Yr2PercentageValue = ""
        End If
    End Set
End Property

''' <summary>
''' Second data year, Nothing when blank or non-integer.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr2QualificationDataYear_() As Nullable(Of Integer)
    Get
            Dim l_Int As Integer
            If Integer.TryParse(Me.Yr2QualificationDataYear, l_Int) Then
                Return l_Int
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Integer))
        If value.HasValue Then
            Me.Yr2QualificationDataYear = value.Value.ToString
        Else
            Me.Yr2QualificationDataYear = ""
        End If
    End Set
End Property


''' <summary>
''' Third-year percentage, stored as invariant-culture text with one decimal place.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr3PercentageValue_() As Nullable(Of Decimal)
    Get
            Dim l_value As Decimal
            If Decimal.TryParse(Me.Yr3PercentageValue, NumberStyles.Number, CultureInfo.InvariantCulture, l_value) Then
                Return l_value
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Decimal))
        If value.HasValue Then
            Me.Yr3PercentageValue = String.Format(CultureInfo.InvariantCulture, "{0:F1}", value.Value)
        Else
            Me.Yr3PercentageValue = ""
        End If
    End Set
End Property

''' <summary>
''' Third data year, written back as digits or as an empty string for Nothing.
''' </summary>
<System.Xml.Serialization.XmlIgnoreAttribute()> _
Public Property Yr3QualificationDataYear_() As Nullable(Of Integer)
    Get
            Dim l_Int As Integer
            If Integer.TryParse(Me.Yr3QualificationDataYear, l_Int) Then
                Return l_Int
            End If
            Return Nothing
    End Get
    Set(ByVal value As Nullable(Of Integer))
        If value.HasValue Then
            Me.Yr3QualificationDataYear = value.Value.ToString
        Else
            Me.Yr3QualificationDataYear = ""
        End If
    End Set
End Property


End Class

Partial Public Class MonitoringSpanData

''' <summary>
''' Begin instant built from BeginDate plus BeginHour hours, with an unreadable hour treated as
''' zero.
''' </summary>
Public Function BeginDateHour_() As DateTime
    Dim hour As Integer = 0
    Dim bd As DateTime = Me.BeginDate
    Integer.TryParse(Me.BeginHour, hour)
    bd = bd.AddHours(hour)
    Return bd
End Function
''' <summary>
''' End instant at minute 59 of EndHour, or DateTime.MaxValue for an open span.
''' </summary>
Public Function EndDateHour_() As DateTime
    Dim hour As Integer = 0
    Dim temp As DateTime
    Dim ed As DateTime
    If DateTime.TryParse(Me.EndDate, temp) Then
        Integer.TryParse(Me.EndHour, hour)
        ed = temp.AddHours(hour).AddMinutes(59)
    Else
        ed = DateTime.MaxValue
    End If

    Return ed
End Function


''' <summary>
''' The span readings are stored as text. Nothing, empty or non-numeric text yields Nothing,
''' and the invariant-culture parse runs only after IsNumeric accepts the text.
''' </summary>
Public Function ScaleTransitionPoint_() As Nullable(Of Decimal)
    If IsNumeric(Me.ScaleTransitionPoint) Then
        ' NumberStyles.Any also admits signs, thousands separators, currency symbols and
        ' exponents, so "1.5E2" parses as 150.
        Return Decimal.Parse(Me.ScaleTransitionPoint, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

''' <summary>
''' Each wrapper below repeats the IsNumeric guard then an invariant-culture parse for one text
''' field, returning Nothing for blank or non-numeric text.
''' </summary>
Public Function DefaultHighRange_() As Nullable(Of Decimal)
    If IsNumeric(Me.DefaultHighRange) Then
        Return Decimal.Parse(Me.DefaultHighRange, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function
Public Function SpanValue_() As Nullable(Of Decimal)
    If IsNumeric(Me.SpanValue) Then
        Return Decimal.Parse(Me.SpanValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

Public Function FlowFullScaleRange_() As Nullable(Of Decimal)
    If IsNumeric(Me.FlowFullScaleRange) Then
        Return Decimal.Parse(Me.FlowFullScaleRange, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

Public Function FullScaleRange_() As Nullable(Of Decimal)
    If IsNumeric(Me.FullScaleRange) Then
        Return Decimal.Parse(Me.FullScaleRange, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

Public Function FlowSpanValue_() As Nullable(Of Decimal)
    If IsNumeric(Me.FlowSpanValue) Then
        Return Decimal.Parse(Me.FlowSpanValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

''' <summary>
''' MPCValue_, MPFValue_ and MECValue_ follow the same guard-then-parse pattern.
''' </summary>
Public Function MPCValue_() As Nullable(Of Decimal)
    If IsNumeric(Me.MPCValue) Then
        Return Decimal.Parse(Me.MPCValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing

End Function

Public Function MPFValue_() As Nullable(Of Decimal)
    If IsNumeric(Me.MPFValue) Then
        Return Decimal.Parse(Me.MPFValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

Public Function MECValue_() As Nullable(Of Decimal)
    If IsNumeric(Me.MECValue) Then
        Return Decimal.Parse(Me.MECValue, NumberStyles.Any, CultureInfo.InvariantCulture)
    End If
    Return Nothing
End Function

End Class

Partial Public Class MonitoringSystemFuelFlowData

''' <summary>
''' Unlike the other begin helpers, BeginDate is parsed here as text in the current culture, and
''' BeginHour is added only once that parse succeeds.
''' </summary>
Public Function BeginDateHour_() As DateTime
    Dim hour As Integer = 0
    Dim bd As DateTime
    If DateTime.TryParse(Me.BeginDate, bd) Then
        Integer.TryParse(Me.BeginHour, hour)
        bd = bd.AddHours(hour)
        Return bd
    End If


    ' An unreadable begin date yields DateTime.MaxValue, which places the record after any real
    ' date in a comparison.
    Return DateTime.MaxValue

End Function
Public Function EndDateHour_() As DateTime
    Dim hour As Integer = 0
    Dim temp As DateTime
    Dim ed As DateTime
    If DateTime.TryParse(Me.EndDate, temp) Then
        Integer.TryParse(Me.EndHour, hour)
        ' Inclusive end at minute 59 of EndHour, so EndHour "0" gives 00:59 on the end date.
        ed = temp.AddHours(hour).AddMinutes(59)
    Else
        ed = DateTime.MaxValue
    End If

    Return ed
End Function

End Class
