' Defines XML-serializable classes for test run data, test qualification data, air emission
' testing data, QA/certification events and test extensions/exemptions, together with the code
' enumerations their members use. Each class keeps one private field per element and exposes it
' through a property. The property attributes tell XmlSerializer the element's schema type and
' whether a Nothing value is left out or written as nil. Enum members map to element text either
' by their own name or by an XmlEnum string, and extra members with "=" give callers further names
' for an existing value. The two USPID properties pick their element name from the ID's content
' each time they are written.
Option Strict On
Option Explicit On


Namespace Lantarel.Breeze.XmlQACert
    
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Partial Public Class UnitDefaultTestRunData
        
        ''' <summary>
        ''' Dates, hours, minutes, times and values in this class are held as strings. The
        ''' serializer writes whatever text is stored, with no check that it forms a valid date or
        ''' number.
        ''' </summary>
        Private operatingLevelForRunField As String
        
        ''' <summary>
        ''' RunNumber is a Decimal value type, so a run that was never numbered holds 0 and that 0
        ''' is written rather than left out.
        ''' </summary>
        Private runNumberField As Decimal
        
        Private beginDateField As String
        
        Private beginHourField As String
        
        Private beginMinuteField As String
        
        Private endDateField As String
        
        Private endHourField As String
        
        Private endMinuteField As String
        
        Private responseTimeField As String
        
        Private referenceValueField As String
        
        ''' <summary>
        ''' An enum field starts at value 0, which for IndicatorType is Blank, so a new instance
        ''' carries the empty indicator until a caller assigns one.
        ''' </summary>
        Private runUsedIndicatorField As IndicatorType
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property OperatingLevelForRun() As String
            Get
                ' The element is declared as an XML schema integer but the value is kept as a
                ' String, so callers assign and read it as text.
                Return Me.operatingLevelForRunField
            End Get
            Set
                Me.operatingLevelForRunField = value
            End Set
        End Property
        
        '<remarks/>
        Public Property RunNumber() As Decimal
            Get
                Return Me.runNumberField
            End Get
            Set
                Me.runNumberField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property BeginDate() As String
            Get
                ' IsNullable:=False means a Nothing value produces no element at all, rather than
                ' an element marked xsi:nil. This holds for each string member marked the same way
                ' below.
                Return Me.beginDateField
            End Get
            Set
                Me.beginDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property BeginHour() As String
            Get
                Return Me.beginHourField
            End Get
            Set
                Me.beginHourField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property BeginMinute() As String
            Get
                Return Me.beginMinuteField
            End Get
            Set
                Me.beginMinuteField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property EndDate() As String
            Get
                Return Me.endDateField
            End Get
            Set
                Me.endDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property EndHour() As String
            Get
                Return Me.endHourField
            End Get
            Set
                Me.endHourField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property EndMinute() As String
            Get
                Return Me.endMinuteField
            End Get
            Set
                Me.endMinuteField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ResponseTime() As String
            Get
                Return Me.responseTimeField
            End Get
            Set
                Me.responseTimeField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ReferenceValue() As String
            Get
                Return Me.referenceValueField
            End Get
            Set
                Me.referenceValueField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property RunUsedIndicator() As IndicatorType
            Get
                Return Me.runUsedIndicatorField
            End Get
            Set
                ' The value is written as the enum member's XML text. Blank maps to "", "0" maps
                ' to Item0 and "1" maps to Item1 when reading.
                Me.runUsedIndicatorField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Test qualification data
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Partial Public Class TestQualificationData
        
        ''' <summary>
        ''' TestClaimCode is an enum value type with no nil option, so an instance that never set it
        ''' still carries and writes the member whose value is 0.
        ''' </summary>
        Private testClaimCodeField As TestClaimCodeType
        
        Private beginDateField As String
        
        Private endDateField As String
        
        ''' <summary>
        ''' The three load percentages are stored as text. The TestQualificationData properties
        ''' ending in an underscore parse and format them with the invariant culture, so a decimal
        ''' point rather than a comma is used.
        ''' </summary>
        Private highLoadPercentageField As String
        
        Private midLoadPercentageField As String
        
        Private lowLoadPercentageField As String
        
        '<remarks/>
        Public Property TestClaimCode() As TestClaimCodeType
            Get
                Return Me.testClaimCodeField
            End Get
            Set
                Me.testClaimCodeField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property BeginDate() As String
            Get
                ' BeginDate and EndDate stay as plain strings here. BeginDate_ and EndDate_
                ' provide the Date? view of them, and an empty string there means no date.
                Return Me.beginDateField
            End Get
            Set
                Me.beginDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property EndDate() As String
            Get
                Return Me.endDateField
            End Get
            Set
                Me.endDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property HighLoadPercentage() As String
            Get
                Return Me.highLoadPercentageField
            End Get
            Set
                Me.highLoadPercentageField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property MidLoadPercentage() As String
            Get
                Return Me.midLoadPercentageField
            End Get
            Set
                Me.midLoadPercentageField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property LowLoadPercentage() As String
            Get
                Return Me.lowLoadPercentageField
            End Get
            Set
                Me.lowLoadPercentageField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Air emission testing data
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Partial Public Class AirEmissionTestingData
        
        Private qILastNameField As String
        
        Private qIFirstNameField As String
        
        Private qIMiddleInitialField As String
        
        Private aETBNameField As String
        
        Private aETBPhoneNumberField As String
        
        Private aETBEmailField As String
        
        ''' <summary>
        ''' Unlike the other members of this class, the exam date is a Date value type, so when
        ''' never assigned it holds Date's default value and is still written.
        ''' </summary>
        Private examDateField As Date
        
        Private providerNameField As String
        
        Private providerEmailField As String
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property QILastName() As String
            Get
                Return Me.qILastNameField
            End Get
            Set
                Me.qILastNameField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property QIFirstName() As String
            Get
                Return Me.qIFirstNameField
            End Get
            Set
                Me.qIFirstNameField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property QIMiddleInitial() As String
            Get
                Return Me.qIMiddleInitialField
            End Get
            Set
                Me.qIMiddleInitialField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property AETBName() As String
            Get
                Return Me.aETBNameField
            End Get
            Set
                Me.aETBNameField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property AETBPhoneNumber() As String
            Get
                Return Me.aETBPhoneNumberField
            End Get
            Set
                Me.aETBPhoneNumberField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property AETBEmail() As String
            Get
                Return Me.aETBEmailField
            End Get
            Set
                Me.aETBEmailField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property ExamDate() As Date
            Get
                ' DataType "date" writes only the calendar date in schema date form. Any time of
                ' day on the value is dropped when writing and is midnight after reading.
                Return Me.examDateField
            End Get
            Set
                Me.examDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ProviderName() As String
            Get
                Return Me.providerNameField
            End Get
            Set
                Me.providerNameField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ProviderEmail() As String
            Get
                Return Me.providerEmailField
            End Get
            Set
                Me.providerEmailField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''QA Cert event data
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
    Partial Public Class QACertificationEventData
        
        ''' <summary>
        ''' Holds either a unit ID or a stack/pipe ID in one field. USPIDElementName decides which
        ''' element name the serializer uses for it.
        ''' </summary>
        Private uspidField As String
        
        Private monitoringSystemIDField As String
        
        Private componentIDField As String
        
        Private qACertEventCodeField As QACertEventCodeType
        
        Private qACertEventDateField As Date
        
        Private qACertEventHourField As String
        
        Private requiredTestCodeField As RequiredTestCodeType
        
        Private conditionalBeginDateField As String
        
        Private conditionalBeginHourField As String
        
        Private completionTestDateField As String
        
        Private completionTestHourField As String
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)),  _
         System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)),  _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")>  _
        Public Property USPID() As String
            Get
                ' The two XmlElement attributes let this one value appear in XML as either a
                ' StackPipeID or a UnitID element. XmlChoiceIdentifier names the member the
                ' serializer consults to decide which of the two to emit.
                Return Me.uspidField
            End Get
            Set
                Me.uspidField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the choice member itself out of the XML. The getter recomputes the
        ''' element name from USPID on each call, so the name always matches the ID's content. The
        ''' empty setter stores nothing, so the element name found while reading is discarded and is
        ''' derived again when writing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>  _
        Public Property USPIDElementName() As USPIDChoiceType
            Get
                ' The element name depends only on IsStackOrPipeID. Any USPID for which it returns
                ' False, whatever its text, is written as a UnitID element.
                If Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(Me.USPID) Then
                    Return USPIDChoiceType.StackPipeID
                Else
                    Return USPIDChoiceType.UnitID
                End If
            End Get
            Set
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property MonitoringSystemID() As String
            Get
                Return Me.monitoringSystemIDField
            End Get
            Set
                Me.monitoringSystemIDField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ComponentID() As String
            Get
                Return Me.componentIDField
            End Get
            Set
                Me.componentIDField = value
            End Set
        End Property
        
        '<remarks/>
        Public Property QACertEventCode() As QACertEventCodeType
            Get
                ' An enum value type, so an event whose code was never set writes the code whose
                ' value is 0.
                Return Me.qACertEventCodeField
            End Get
            Set
                Me.qACertEventCodeField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property QACertEventDate() As Date
            Get
                ' Written in schema date form, so any time of day is lost. The hour of the event
                ' is kept separately in QACertEventHour.
                Return Me.qACertEventDateField
            End Get
            Set
                Me.qACertEventDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property QACertEventHour() As String
            Get
                ' Unlike the other string members, this one has IsNullable:=True. A Nothing hour
                ' is written as an empty element with xsi:nil="true" instead of being left out,
                ' and such an element reads back as Nothing.
                Return Me.qACertEventHourField
            End Get
            Set
                Me.qACertEventHourField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property RequiredTestCode() As RequiredTestCodeType
            Get
                Return Me.requiredTestCodeField
            End Get
            Set
                Me.requiredTestCodeField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ConditionalBeginDate() As String
            Get
                ' The conditional and completion dates and hours are plain strings with
                ' IsNullable:=False, so leaving them Nothing omits each element from the output
                ' independently.
                Return Me.conditionalBeginDateField
            End Get
            Set
                Me.conditionalBeginDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property ConditionalBeginHour() As String
            Get
                Return Me.conditionalBeginHourField
            End Get
            Set
                Me.conditionalBeginHourField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property CompletionTestDate() As String
            Get
                Return Me.completionTestDateField
            End Get
            Set
                Me.completionTestDateField = value
            End Set
        End Property
        
        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
        Public Property CompletionTestHour() As String
            Get
                Return Me.completionTestHourField
            End Get
            Set
                Me.completionTestHourField = value
            End Set
        End Property
    End Class
    
    '''<summary>
    '''Test extension/exemption data
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)> _
    Partial Public Class TestExtensionExemptionData

        ''' <summary>
        ''' This class uses the same USPID and USPIDElementName pairing as QACertificationEventData,
        ''' so an ID's content decides whether it is written as StackPipeID or UnitID.
        ''' </summary>
        Private uspidField As String

        ''' <summary>
        ''' The year is kept as text with no range check, and any string assigned is written as is.
        ''' </summary>
        Private yearField As String

        Private quarterField As QuarterType

        Private monitoringSystemIDField As String

        Private componentIDField As String

        Private hoursUsedField As String

        Private spanScaleCodeField As SpanScaleCodeType

        Private fuelCodeField As TestExtensionExemptionFuelCodeType

        Private extensionOrExemptionCodeField As ExtensionExemptionCodeType

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)), _
         System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)), _
         System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
        Public Property USPID() As String
            Get
                Return Me.uspidField
            End Get
            Set(ByVal value As String)
                Me.uspidField = value
            End Set
        End Property

        ''' <summary>
        ''' Derived from USPID on each read, and its setter discards assignments, in the same way as
        ''' QACertificationEventData.USPIDElementName.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Property USPIDElementName() As USPIDChoiceType
            Get
                If Lantarel.Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(Me.USPID) Then
                    Return USPIDChoiceType.StackPipeID
                Else
                    Return USPIDChoiceType.UnitID
                End If
            End Get
            Set(ByVal value As USPIDChoiceType)
            End Set
        End Property

        '<remarks/>
        Public Property Year() As String
            Get
                Return Me.yearField
            End Get
            Set(ByVal value As String)
                Me.yearField = value
            End Set
        End Property

        '<remarks/>
        Public Property Quarter() As QuarterType
            Get
                ' The quarter is an enum value type with no Blank handling shown here, so an
                ' unassigned record writes the quarter code whose value is 0.
                Return Me.quarterField
            End Get
            Set(ByVal value As QuarterType)
                Me.quarterField = value
            End Set
        End Property

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
        Public Property MonitoringSystemID() As String
            Get
                Return Me.monitoringSystemIDField
            End Get
            Set(ByVal value As String)
                Me.monitoringSystemIDField = value
            End Set
        End Property

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
        Public Property ComponentID() As String
            Get
                Return Me.componentIDField
            End Get
            Set(ByVal value As String)
                Me.componentIDField = value
            End Set
        End Property

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
        Public Property HoursUsed() As String
            Get
                Return Me.hoursUsedField
            End Get
            Set(ByVal value As String)
                ' HoursUsed is text, so values such as "720" are stored and written exactly as
                ' assigned, without numeric parsing.
                Me.hoursUsedField = value
            End Set
        End Property

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
        Public Property SpanScaleCode() As SpanScaleCodeType
            Get
                Return Me.spanScaleCodeField
            End Get
            Set(ByVal value As SpanScaleCodeType)
                Me.spanScaleCodeField = value
            End Set
        End Property

        '<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)> _
        Public Property FuelCode() As TestExtensionExemptionFuelCodeType
            Get
                Return Me.fuelCodeField
            End Get
            Set(ByVal value As TestExtensionExemptionFuelCodeType)
                Me.fuelCodeField = value
            End Set
        End Property

        '<remarks/>
        Public Property ExtensionOrExemptionCode() As ExtensionExemptionCodeType
            Get
                ' ExtensionExemptionCodeType has no Blank member and FLOWEXP comes first with
                ' value 0. An unassigned record therefore carries FLOWEXP and writes it.
                Return Me.extensionOrExemptionCodeField
            End Get
            Set(ByVal value As ExtensionExemptionCodeType)
                Me.extensionOrExemptionCodeField = value
            End Set
        End Property

    End Class


End Namespace

#Region " Emum types "

Namespace Lantarel.Breeze.XmlQACert

    '''<summary>
    '''Accuracy Method codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum AccuracyMethodType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        ACT

        '''<remarks/>
        AGA3

        '''<remarks/>
        SUM
    End Enum

    '''<summary>
    '''Accuracy Test Method codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum AccuracyTestMethodCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        AGA7

        '''<remarks/>
        API

        '''<remarks/>
        ASME

        '''<remarks/>
        ILMMF

        '''<remarks/>
        ILMML

        '''<remarks/>
        ISO

        '''<remarks/>
        LCRM

        '''<remarks/>
        NIST
    End Enum

    '''<summary>
    '''APS code types
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum APSCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Item
        
        '''<remarks/>
        PS15
        
        '''<remarks/>
        PS18
    End Enum

    '''<summary>
    '''CO2 or O2 Reference Method types
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum CO2OrO2ReferenceMethodType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3A")>  _
        Item3A

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3B")>  _
        Item3B

        ' Caller spellings of the members above.
        NA = Blank
        ''' <summary>
        ''' Each alias has the same underlying value as the member it names. For example, M3 equals
        ''' Item3, so M3 = Item3 compares True, and assigning M3 stores exactly what Item3 stores.
        ''' Enum.ToString on such a value may return either name, so code should compare values, not
        ''' names.
        ''' </summary>
        M3 = Item3
        M3A = Item3A
        M3B = Item3B
        None = Blank
        ''' <summary>
        ''' None, NOTSET, _0 and NA all equal Blank, the member whose XML text is the empty string.
        ''' Blank is also the default of an unassigned field of this type.
        ''' </summary>
        NOTSET = Blank
        _0 = Blank
    End Enum

    '''<summary>
    '''Calibration injection gas level codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum CalibrationInjectionGasLevelCodeType

        '''<remarks/>
        HIGH

        '''<remarks/>
        ZERO
    End Enum

    '''<summary>
    '''Test density unit of measure codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum DensityUnitsOfMeasureCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        LBBBL

        '''<remarks/>
        LBGAL

        '''<remarks/>
        LBM3

        '''<remarks/>
        LBSCF

        ' Caller spellings of the members above.
        Not_Used = Blank
    End Enum

    '''<summary>
    '''Extension Exemption codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum ExtensionExemptionCodeType

        '''<remarks/>
        FLOWEXP

        '''<remarks/>
        F2LEXP

        '''<remarks/>
        LOWSQTR

        '''<remarks/>
        LOWSYTD

        '''<remarks/>
        NONQADB

        '''<remarks/>
        NONQAOS

        '''<remarks/>
        NONQAPB

        '''<remarks/>
        NRB720

        '''<remarks/>
        RANGENU
    End Enum

    '''<summary>
    '''Operating Level codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum FlowToLoadCheckOperatingLevelCodeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank
        
        '''<remarks/>
        H
        
        '''<remarks/>
        L
        
        '''<remarks/>
        M
        
        '''<remarks/>
        N

        ' Caller spellings of the members above.
        UNKNOWN = Blank
    End Enum

    '''<summary>
    '''Fuel flow to load baseline unit of measure codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum FuelFlowToLoadBaselineUnitsOfMeasureCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1")>  _
        Item1

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("2")>  _
        Item2

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("3")>  _
        Item3

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("4")>  _
        Item4

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("5")>  _
        Item5

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("6")>  _
        Item6

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("7")>  _
        Item7

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("8")>  _
        Item8

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("9")>  _
        Item9

        ' Caller spellings of the members above.
        None = Blank
        ''' <summary>
        ''' None, NullValue, NoCodeApplies and _UNDEFINED are all equal to Blank (value 0). None of
        ''' them matches one of the numeric codes "1" to "9", which are Item1 through Item9.
        ''' </summary>
        NullValue = Blank
        NoCodeApplies = Blank
        _UNDEFINED = Blank
    End Enum

    '''<summary>
    '''GCV unit of measure codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum GCVUnitsOfMeasureCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        BTUBBL

        '''<remarks/>
        BTUGAL

        '''<remarks/>
        BTULB

        '''<remarks/>
        BTUM3

        '''<remarks/>
        BTUSCF
    End Enum

    '''<summary>
    '''GHR unit of measure codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum GHRUnitsOfMeasureCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        BTUKBTU

        '''<remarks/>
        BTUKWH

        '''<remarks/>
        BTULB

        ' Caller spellings of the members above.
        Fuel_Btu_Load_kbtu = BTUKBTU
        ''' <summary>
        ''' Two spellings each refer to BTUKBTU and BTUKWH, and one to BTULB, so a test such as code
        ''' = GHRUnitsOfMeasureCodeType.kWh is True for BTUKWH. The last four aliases equal Blank.
        ''' </summary>
        MMBtuperMMBtu = BTUKBTU
        Fuel_Btu_Load_KW = BTUKWH
        kWh = BTUKWH
        Fuel_Btu_Load_lb = BTULB
        None = Blank
        NullValue = Blank
        NoCodeApplies = Blank
        _UNDEFINED = Blank
    End Enum

    '''<summary>
    '''Gas level codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum GasLevelCodeType

        '''<remarks/>
        HIGH

        '''<remarks/>
        LOW

        '''<remarks/>
        MID

        ' Caller spellings of the members above.
        CAL_H = HIGH
        ''' <summary>
        ''' GasLevelCodeType has no Blank member and HIGH is first with value 0. An unassigned gas
        ''' level is therefore HIGH, which is the same value as CAL_H.
        ''' </summary>
        CAL_L = LOW
        CAL_M = MID
    End Enum

    '''<summary>
    '''0 or 1 indicator
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum IndicatorType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("0")>  _
        Item0

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1")>  _
        Item1

        ' Caller spellings of the members above.
        X0 = Item0
        ''' <summary>
        ''' X0, N, No, False and Passed all equal Item0 (XML "0"), while _1, X1, Indicator_1, Y,
        ''' Yes, True and Failed all equal Item1 (XML "1"). So Passed is stored as 0 and Failed as
        ''' 1. For example, setting RunUsedIndicator to IndicatorType.Yes stores the same value as
        ''' Item1.
        ''' </summary>
        N = Item0
        No = Item0
        [False] = Item0
        Passed = Item0
        _1 = Item1
        X1 = Item1
        Indicator_1 = Item1
        Y = Item1
        Yes = Item1
        [True] = Item1
        Failed = Item1
        ''' <summary>
        ''' These four equal Blank (value 0, XML ""). Blank is also what an unassigned IndicatorType
        ''' field such as runUsedIndicatorField holds.
        ''' </summary>
        NA = Blank
        NoCodeApplies = Blank
        NoValue = Blank
        Missing = Blank
    End Enum

    '''<summary>
    '''Injection protocol codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum InjectionProtocolCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        HGE

        '''<remarks/>
        HGO
    End Enum

    '''<summary>
    '''Unit or stack/pipe ID choice
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType1

        '''<remarks/>
        StackPipeID

        '''<remarks/>
        UnitID
    End Enum

    '''<summary>
    '''Unit or stack/pipe ID choice
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType2

        '''<remarks/>
        StackPipeID

        '''<remarks/>
        UnitID
    End Enum

    '''<summary>
    '''Operating Level codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum OperatingLevelCodeType

        '''<remarks/>
        H

        '''<remarks/>
        L

        '''<remarks/>
        M

        '''<remarks/>
        N

        ' Caller spellings of the members above.
        High = H
        ''' <summary>
        ''' This enum has no Blank member, so H at value 0 is the default of any unassigned field of
        ''' this type. High and HighRange both equal H, and in the same way each pair below maps to
        ''' L, M or N.
        ''' </summary>
        HighRange = H
        Low = L
        LowRange = L
        Mid = M
        Medium = M
        Normal = N
        NormalLoad = N
    End Enum

    '''<summary>
    '''Pressure measure codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum PressureMeasureCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        ELEC

        '''<remarks/>
        FLUID

        '''<remarks/>
        MECH

        ' Caller spellings of the members above.
        InclinedMan = FLUID
        ''' <summary>
        ''' InclinedMan equals FLUID. Unknown equals Blank, which is value 0, the default, and the
        ''' empty XML text.
        ''' </summary>
        Unknown = Blank
    End Enum

    '''<summary>
    '''Probe type codes
    '''</summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
     System.SerializableAttribute()>  _
    Public Enum ProbeTypeCodeType

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("")>  _
        Blank

        '''<remarks/>
        PRANDT1

        '''<remarks/>
        PRISM

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("PRISM-T")>  _
        PRISMT

        '''<remarks/>
        SPHERE

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("TYPE-SA")>  _
        TYPESA

        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("TYPE-SM")>  _
        TYPESM

        ' Caller spellings of the members above.
        SA = TYPESA
        ''' <summary>
        ''' SA and SM are short names for TYPESA and TYPESM, whose XML text is "TYPE-SA" and
        ''' "TYPE-SM". NotApplicable equals Blank, which maps to the empty string.
        ''' </summary>
        SM = TYPESM
        NotApplicable = Blank
    End Enum

End Namespace

#End Region
