Imports System.Globalization
Imports System.Xml.Serialization

''' <summary>
''' The facility/unit configuration file, read and written by BreezeConfigWrapper through
''' XmlSerializer. Layout: BreezeConfig / Facility / (Unit | DahsInfo); Unit holds
''' SubpartTTTTUnit, LikeKindAnalyzerUsagePeriod and DataImportOverridePeriod entries.
''' Dates are kept as the text of the file; the DateTime members read and write that text.
''' </summary>
Public Class BreezeConfig
    ''' <summary>
    ''' With XmlElement and no wrapper, each facility is a repeated Facility element directly under
    ''' the root.
    ''' </summary>
    <XmlElement("Facility")> Public Property Items As New List(Of BreezeConfigFacility)
End Class

Public Class BreezeConfigFacility
    Public Property ORIS As String
    Public Property FacilityName As String
    ''' <summary>
    ''' Units and DahsInfo entries are likewise written as repeated sibling elements, with no list
    ''' wrapper.
    ''' </summary>
    <XmlElement("Unit")> Public Property Units As New List(Of BreezeConfigFacilityUnit)
    <XmlElement("DahsInfo")> Public Property DahsInfo As New List(Of BreezeConfigFacilityDahsInfo)

    ''' <summary>
    ''' The first DAHS entry whose date range holds d; a blank FirstDate or LastDate leaves that
    ''' end open. Returns Nothing when no entry matches.
    ''' </summary>
    Public Function FindDahsInfo(ByVal d As DateTime) As BreezeConfigFacilityDahsInfo
        ' Entries are tried in list order, so the earliest one wins when ranges overlap. An entry
        ' with both dates blank matches every d. Bounds are inclusive at hour precision: LastDate
        ' text parses to the start of its hour, so a later minute in that hour no longer matches.
        For Each info As BreezeConfigFacilityDahsInfo In DahsInfo
            If (String.IsNullOrEmpty(info.FirstDate) OrElse BreezeConfigDates.Parse(info.FirstDate) <= d) AndAlso _
               (String.IsNullOrEmpty(info.LastDate) OrElse d <= BreezeConfigDates.Parse(info.LastDate)) Then
                Return info
            End If
        Next
        Return Nothing
    End Function
End Class

Public Class BreezeConfigFacilityDahsInfo
    Public Property FirstDate As String
    Public Property LastDate As String
    Public Property CedarConfigDB As String
    Public Property CedarDataDB As String
    Public Property CedarUserDB As String
End Class

Public Class BreezeConfigFacilityUnit
    Public Property UnitID As String
    Public Property UnitFolder As String
    Public Property UnitMonPlanFile As String
    Public Property EnableSubpartTTTT As String
    <XmlElement("SubpartTTTTUnit")> Public Property SubpartTTTTUnits As New List(Of BreezeConfigSubpartTTTTUnit)
    <XmlElement("LikeKindAnalyzerUsagePeriod")> Public Property LikeKindAnalyzerUsage As New List(Of BreezeConfigFacilityUnitLKAnalyzerUsagePeriod)
    <XmlElement("DataImportOverridePeriod")> Public Property DataImportOverridePeriods As New List(Of BreezeConfigFacilityUnitDataImportOverridePeriod)

    ''' <summary>
    ''' EnableSubpartTTTT holds an XML boolean ("true"/"false"/"1"/"0", any case).
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property IsSubpartTTTTEnabled As Boolean
        Get
            Dim enabled As Boolean
            ' If(...) turns a missing element into empty text, and Trim allows padding. " TRUE "
            ' gives True. "0", "yes" or blank give False.
            Dim text As String = If(EnableSubpartTTTT, "").Trim()
            Return text = "1" OrElse (Boolean.TryParse(text, enabled) AndAlso enabled)
        End Get
    End Property
End Class

Public Class BreezeConfigFacilityUnitLKAnalyzerUsagePeriod
    Implements ILKAnalyzerUsagePeriod

    ''' <summary>
    ''' This text is what XmlSerializer writes. The DateTime property below is XmlIgnore'd and only
    ''' converts this text.
    ''' </summary>
    <XmlElement("FirstDateHour")> Public Property FirstDateHourString As String
    <XmlElement("LastDateHour")> Public Property LastDateHourString As String
    Public Property OriginalCID As String Implements ILKAnalyzerUsagePeriod.OriginalCID
    Public Property LikeKindCID As String Implements ILKAnalyzerUsagePeriod.LikeKindCID
    Public Property UnitStackID As String Implements ILKAnalyzerUsagePeriod.UnitStackID

    <XmlIgnore()> Public Property FirstDateHour As DateTime Implements ILKAnalyzerUsagePeriod.FirstDateHour
        Get
            ' Blank text reads as DateTime.MinValue, not as an open end. Text in no accepted form
            ' makes DateTime.Parse throw FormatException.
            Return BreezeConfigDates.Parse(FirstDateHourString)
        End Get
        Set(ByVal value As DateTime)
            ' Format keeps only the hour, so minutes and seconds are lost: a value at 13:45 is
            ' written with hour 13 and reads back as 13:00.
            FirstDateHourString = BreezeConfigDates.Format(value)
        End Set
    End Property

    <XmlIgnore()> Public Property LastDateHour As DateTime Implements ILKAnalyzerUsagePeriod.LastDateHour
        Get
            Return BreezeConfigDates.Parse(LastDateHourString)
        End Get
        Set(ByVal value As DateTime)
            LastDateHourString = BreezeConfigDates.Format(value)
        End Set
    End Property

    ''' <summary>
    ''' MemberwiseClone is shallow, but every member is a String, so the copy shares only immutable
    ''' strings.
    ''' </summary>
    Public Function Clone2() As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod
        Return DirectCast(MemberwiseClone(), BreezeConfigFacilityUnitLKAnalyzerUsagePeriod)
    End Function
End Class

Public Class BreezeConfigFacilityUnitDataImportOverridePeriod
    Implements IDataImportOverridePeriod

    <XmlElement("FirstDateHour")> Public Property FirstDateHourString As String
    <XmlElement("LastDateHour")> Public Property LastDateHourString As String
    Public Property BreezeHourlyConfigItemName As String Implements IDataImportOverridePeriod.BreezeHourlyConfigItemName
    Public Property OverrideValue As String Implements IDataImportOverridePeriod.OverrideValue

    <XmlIgnore()> Public Property FirstDateHour As DateTime Implements IDataImportOverridePeriod.FirstDateHour
        Get
            ' Same conversion as the like-kind period: blank text is MinValue, unreadable text
            ' throws, and setting the value truncates it to the hour.
            Return BreezeConfigDates.Parse(FirstDateHourString)
        End Get
        Set(ByVal value As DateTime)
            FirstDateHourString = BreezeConfigDates.Format(value)
        End Set
    End Property

    <XmlIgnore()> Public Property LastDateHour As DateTime Implements IDataImportOverridePeriod.LastDateHour
        Get
            Return BreezeConfigDates.Parse(LastDateHourString)
        End Get
        Set(ByVal value As DateTime)
            LastDateHourString = BreezeConfigDates.Format(value)
        End Set
    End Property

    ''' <summary>
    ''' Shallow copy; every member is a String.
    ''' </summary>
    Public Function Clone2() As BreezeConfigFacilityUnitDataImportOverridePeriod
        Return DirectCast(MemberwiseClone(), BreezeConfigFacilityUnitDataImportOverridePeriod)
    End Function
End Class

''' <summary>
''' Subpart TTTT potential electric output of one unit for the years FirstYear to LastYear (a blank
''' LastYear is open-ended).
''' </summary>
Public Class BreezeConfigSubpartTTTTUnit
    Implements ISubpart4TAnnualPEO

    Public Property UnitID As String Implements ISubpart4TAnnualPEO.UnitID
    Public Property FirstYear As String Implements ISubpart4TAnnualPEO.FirstYear
    ''' <summary>
    ''' Not part of ISubpart4TAnnualPEO, so callers using only the interface see no end year.
    ''' </summary>
    Public Property LastYear As String
    Public Property PotentialElectricOutput As String Implements ISubpart4TAnnualPEO.PotentialElectricOutput

    ''' <summary>
    ''' Nothing when FirstYear is blank or not a whole number.
    ''' </summary>
    Public Function GetFirstYear() As Integer?
        Return ParseYear(FirstYear)
    End Function

    Public Function GetLastYear() As Integer?
        Return ParseYear(LastYear)
    End Function

    Private Shared Function ParseYear(ByVal text As String) As Integer?
        Dim year As Integer
        ' NumberStyles.Integer allows surrounding whitespace and a leading sign, so " 7 " gives 7,
        ' while "7.0", blank or Nothing give Nothing.
        If Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, year) Then Return year
        Return Nothing
    End Function

    Public Function Clone2() As BreezeConfigSubpartTTTTUnit
        Return DirectCast(MemberwiseClone(), BreezeConfigSubpartTTTTUnit)
    End Function
End Class

''' <summary>
''' Date text of the configuration file: written as "yyyy-MM-dd HH"; read in that form, as
''' "yyyy/MM/dd HH", or as any invariant date. Blank text is DateTime.MinValue.
''' </summary>
Friend Module BreezeConfigDates
    ''' <summary>
    ''' The order matters: Format always writes with the first entry.
    ''' </summary>
    Private ReadOnly mFormats As String() = {"yyyy-MM-dd HH", "yyyy/MM/dd HH"}

    Friend Function Parse(ByVal text As String) As DateTime
        ' Null, empty or whitespace-only text all map to MinValue without throwing.
        If String.IsNullOrWhiteSpace(text) Then Return DateTime.MinValue
        Dim result As DateTime
        ' Exact parsing runs on trimmed text and needs a two-digit 24-hour hour with no minutes.
        ' If that fails, the looser invariant DateTime.Parse is tried and throws FormatException
        ' when it also fails.
        If DateTime.TryParseExact(text.Trim(), mFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
        Return DateTime.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Friend Function Format(ByVal value As DateTime) As String
        ' Text read in the slash form is written back in the dash form after a round trip.
        Return value.ToString(mFormats(0), CultureInfo.InvariantCulture)
    End Function
End Module
