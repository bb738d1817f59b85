' Two XML-serializable classes map the formula and load-range elements of a plan document, keeping
' most values as raw text as read from XML. Helper functions ending in an underscore turn that
' text into typed values on demand. Begin and end dates combine with their hour fields into one
' timestamp, and an unparseable date gives DateTime.MaxValue, which acts as an open end. The
' numeric helpers return a nullable Decimal, which is Nothing when the text is not numeric.
' Callers read the underscore helpers, while the XmlSerializer fills and writes only the
' properties.
Imports System.Xml.Serialization
Imports System.Globalization

''' <summary>
''' Part of plan document with information about formula FormulaCode
''' </summary>
''' <remarks>Element MonitoringFormulaData</remarks>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),
System.SerializableAttribute(),
System.Diagnostics.DebuggerStepThroughAttribute(),
System.ComponentModel.DesignerCategoryAttribute("code"),
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class MonitoringFormulaData
    Inherits Object

    ''' <summary>
    ''' The identifier and the date and hour values are held as strings, so bad input survives
    ''' deserialization and is only checked in the helper functions.
    ''' </summary>
    Private formulaIDField As String

    Private parameterCodeField As FormulaParameterCodeType

    Private formulaCodeField As EquationCodeType

    Private formulaTextField As String

    Private beginDateField As String

    Private beginHourField As String

    Private endDateField As String

    Private endHourField As String

    ''' <summary>
    ''' Gives the start moment of the formula as BeginDate plus BeginHour hours, for example
    ''' BeginHour "14" gives 14:00 on that date.
    ''' </summary>
    Public Function BeginDateHour_() As Date

        ' An unset or unparseable BeginDate leaves this value, so callers see the start as never
        ' reached rather than getting an exception.
        BeginDateHour_ = DateTime.MaxValue

        Dim Dt As Date
        Dim BeginHourVal As Integer = 0
        ' TryParse reads the text with the current culture, so the accepted date forms depend on
        ' the machine settings.
        If DateTime.TryParse(BeginDate, Dt) Then
            ' A missing or non-integer hour leaves BeginHourVal at 0, so the start falls on
            ' midnight of the date.
            Integer.TryParse(BeginHour, BeginHourVal)
            BeginDateHour_ = Dt.AddHours(BeginHourVal)
        End If

    End Function

    ''' <summary>
    ''' Gives the inclusive end moment of the formula, or DateTime.MaxValue when EndDate is missing
    ''' or unparseable, which makes the range open-ended.
    ''' </summary>
    Public Function EndDateHour_() As Date

        EndDateHour_ = DateTime.MaxValue

        Dim Dt As Date
        Dim EndHourVal As Integer = 0
        If DateTime.TryParse(EndDate, Dt) Then
            Integer.TryParse(EndHour, EndHourVal)
            ' Adding 59 minutes covers the whole end hour, for example EndHour "23" gives 23:59 on
            ' the end date. An hour big enough to go past the Date range makes AddHours throw.
            EndDateHour_ = Dt.AddHours(EndHourVal).AddMinutes(59)
        End If

    End Function

    ''' <remarks/>
    Public Property FormulaID() As String
        Get
            Return Me.formulaIDField
        End Get
        Set(value As String)
            Me.formulaIDField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property ParameterCode() As FormulaParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(value As FormulaParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property FormulaCode() As EquationCodeType
        Get
            Return Me.formulaCodeField
        End Get
        Set(value As EquationCodeType)
            Me.formulaCodeField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property FormulaText() As String
        Get
            Return Me.formulaTextField
        End Get
        Set(value As String)
            Me.formulaTextField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property BeginDate() As String
        Get
            Return Me.beginDateField
        End Get
        Set(value As String)
            Me.beginDateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set(value As String)
            Me.beginHourField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set(value As String)
            Me.endDateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set(value As String)
            Me.endHourField = value
        End Set
    End Property

End Class

''' <summary>
''' Part of plan document with information about LoadRange
''' </summary>
''' <remarks>Element MonitoringLoadData</remarks>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),
System.SerializableAttribute(),
System.Diagnostics.DebuggerStepThroughAttribute(),
System.ComponentModel.DesignerCategoryAttribute("code"),
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class MonitoringLoadData
    Inherits Object

    ''' <summary>
    ''' The load value and the two boundaries stay as text here and are converted by the functions
    ''' ending in an underscore.
    ''' </summary>
    Private maximumLoadValueField As String

    Private maximumLoadUnitsOfMeasureCodeField As MaximumLoadUnitsOfMeasureCodeType

    Private lowerOperationBoundaryField As String
    Private upperOperationBoundaryField As String

    Private normalLevelCodeField As LevelCodeType

    Private secondLevelCodeField As LevelCodeType

    Private secondNormalIndicatorField As IndicatorType

    Private loadAnalysisDateField As String

    ''' <summary>
    ''' Unlike the other date fields this one is a typed Date, filled by the serializer from an
    ''' xsd:date element.
    ''' </summary>
    Private beginDateField As Date

    Private beginHourField As String

    Private endDateField As String

    Private endHourField As String

    ''' <summary>
    ''' Needs no date parsing because BeginDate is already a Date. An unset BeginDate is the default
    ''' Date value, and only the hours are added to it.
    ''' </summary>
    Public Function BeginDateHour_() As Date

        BeginDateHour_ = BeginDate

        Dim BeginHourVal As Integer = 0
        ' A non-integer or missing BeginHour leaves 0, so the start is midnight of BeginDate.
        Integer.TryParse(BeginHour, BeginHourVal)
        BeginDateHour_ = BeginDateHour_.AddHours(BeginHourVal)

    End Function

    ''' <summary>
    ''' Works like the end calculation of the formula data: an unparseable EndDate gives
    ''' DateTime.MaxValue, and otherwise the result is the end hour plus 59 minutes.
    ''' </summary>
    Public Function EndDateHour_() As Date

        EndDateHour_ = DateTime.MaxValue

        Dim Dt As Date

        Dim EndHourVal As Integer = 0
        If DateTime.TryParse(EndDate, Dt) Then
            Integer.TryParse(EndHour, EndHourVal)
            EndDateHour_ = Dt.AddHours(EndHourVal).AddMinutes(59)
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing when the text is not numeric, because the return value is never assigned on
    ''' that path. Text "12.5" returns 12.5.
    ''' </summary>
    Public Function MaximumLoadValue_() As Decimal?

        Dim parsedValue As Decimal
        If IsNumeric(MaximumLoadValue) Then
            ' NumberStyles.Any with the invariant culture takes a period as the decimal separator
            ' and also allows signs, thousands separators and currency symbols.
            parsedValue = Decimal.Parse(MaximumLoadValue, NumberStyles.Any, CultureInfo.InvariantCulture)
            MaximumLoadValue_ = parsedValue
        End If

    End Function

    ''' <summary>
    ''' Same conversion as the maximum load value, applied to the upper boundary text, giving
    ''' Nothing when the text is not numeric.
    ''' </summary>
    Public Function UpperOperationBoundary_() As Decimal?

        Dim parsedValue As Decimal
        If IsNumeric(UpperOperationBoundary) Then
            parsedValue = Decimal.Parse(UpperOperationBoundary, NumberStyles.Any, CultureInfo.InvariantCulture)
            UpperOperationBoundary_ = parsedValue
        End If

    End Function

    ''' <summary>
    ''' Same conversion again for the lower boundary, so a blank boundary gives Nothing, which
    ''' callers can treat as unbounded.
    ''' </summary>
    Public Function LowerOperationBoundary_() As Decimal?

        Dim parsedValue As Decimal
        If IsNumeric(LowerOperationBoundary) Then
            parsedValue = Decimal.Parse(LowerOperationBoundary, NumberStyles.Any, CultureInfo.InvariantCulture)
            LowerOperationBoundary_ = parsedValue
        End If

    End Function


    ''' <summary>
    ''' With IsNullable False, a Nothing value leaves the element out of the XML instead of writing
    ''' an xsi:nil element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property MaximumLoadValue() As String
        Get
            Return Me.maximumLoadValueField
        End Get
        Set(value As String)
            Me.maximumLoadValueField = value
        End Set
    End Property


    Public Property MaximumLoadUnitsOfMeasureCode() As MaximumLoadUnitsOfMeasureCodeType
        Get
            Return Me.maximumLoadUnitsOfMeasureCodeField
        End Get
        Set(value As MaximumLoadUnitsOfMeasureCodeType)
            Me.maximumLoadUnitsOfMeasureCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property LowerOperationBoundary() As String
        Get
            Return Me.lowerOperationBoundaryField
        End Get
        Set(value As String)
            Me.lowerOperationBoundaryField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property UpperOperationBoundary() As String
        Get
            Return Me.upperOperationBoundaryField
        End Get
        Set(value As String)
            Me.upperOperationBoundaryField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property NormalLevelCode() As LevelCodeType
        Get
            Return Me.normalLevelCodeField
        End Get
        Set(value As LevelCodeType)
            Me.normalLevelCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property SecondLevelCode() As LevelCodeType
        Get
            Return Me.secondLevelCodeField
        End Get
        Set(value As LevelCodeType)
            Me.secondLevelCodeField = value
        End Set
    End Property

    ''' <remarks/>
    Public Property SecondNormalIndicator() As IndicatorType
        Get
            Return Me.secondNormalIndicatorField
        End Get
        Set(value As IndicatorType)
            Me.secondNormalIndicatorField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property LoadAnalysisDate() As String
        Get
            Return Me.loadAnalysisDateField
        End Get
        Set(value As String)
            Me.loadAnalysisDateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>
    Public Property BeginDate() As Date
        Get
            ' The serializer writes this as xsd:date, so only the date part goes into the XML and
            ' any time of day is dropped.
            Return Me.beginDateField
        End Get
        Set(value As Date)
            Me.beginDateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=True)>
    Public Property BeginHour() As String
        Get
            ' Although this is a String, the serializer treats it as xsd:integer, and a Nothing
            ' value is written as an element marked xsi:nil.
            Return Me.beginHourField
        End Get
        Set(value As String)
            Me.beginHourField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set(value As String)
            Me.endDateField = value
        End Set
    End Property

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)>
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set(value As String)
            Me.endHourField = value
        End Set
    End Property

End Class
