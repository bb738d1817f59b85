Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Xml

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NSPS4TFourthQuarterData
    
    ''' <summary>
    ''' Numeric quantities are held as text here; this class does no parsing, range or format check
    ''' on them.
    ''' </summary>
    Private annualEnergySoldField As String
    
    ''' <summary>
    ''' An unset enum field holds the member whose value is 0, and it is written like any value that
    ''' was set; it cannot be left out.
    ''' </summary>
    Private annualEnergySoldTypeCodeField As NSPS4TElectricalLoadCodeType
    
    ''' <summary>
    ''' Held as text, like AnnualEnergySold, and read back through the same getter that turns
    ''' Nothing into "".
    ''' </summary>
    Private annualPotentialElectricOutputField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AnnualEnergySold() As String
        Get
            ' A Nothing field reads back as "". With IsNullable:=False the element is then still
            ' written, empty, instead of being left out, and callers never get Nothing from these
            ' string getters.
            Return If((Me.annualEnergySoldField Is Nothing),"",Me.annualEnergySoldField)
        End Get
        Set
            ' Stores the value as given, Nothing included. Because the getter turns Nothing into
            ' "", assigning Nothing and assigning "" read back the same.
            Me.annualEnergySoldField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AnnualEnergySoldTypeCode() As NSPS4TElectricalLoadCodeType
        Get
            ' For this type the 0 member is novalue, whose XmlEnumAttribute text is empty, so an
            ' unset code is written as an empty element.
            Return Me.annualEnergySoldTypeCodeField
        End Get
        Set
            ' Any number cast to the enum is stored as is; nothing here checks it against the
            ' members novalue (0) and N (1).
            Me.annualEnergySoldTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AnnualPotentialElectricOutput() As String
        Get
            ' Same rule as AnnualEnergySold: a Nothing field reads back as "".
            Return If((Me.annualPotentialElectricOutputField Is Nothing),"",Me.annualPotentialElectricOutputField)
        End Get
        Set
            Me.annualPotentialElectricOutputField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NSPS4TCompliancePeriodData
    
    ''' <summary>
    ''' Year held as text. Nothing checks that it is numeric or that it does not come after EndYear.
    ''' </summary>
    Private beginYearField As String
    
    ''' <summary>
    ''' MonthType numbers its members 1 to 12 and has no 0 member, so an unset month holds 0, which
    ''' matches no name; set it before writing.
    ''' </summary>
    Private beginMonthField As MonthType
    
    Private endYearField As String
    
    ''' <summary>
    ''' Same as beginMonthField: the field is 0 until set, and 0 is not a MonthType member.
    ''' </summary>
    Private endMonthField As MonthType
    
    ''' <summary>
    ''' Rate held as text and never parsed here.
    ''' </summary>
    Private averageCO2EmissionRateField As String
    
    ''' <summary>
    ''' An unset field holds novalue (0), whose XML text is empty; KgPerMegawattHour is the only
    ''' other member.
    ''' </summary>
    Private cO2EmissionRateUOMCodeField As NSPS4TCO2EmissionRateUOMCodeType
    
    ''' <summary>
    ''' Percent held as text; nothing limits it to 0 through 100.
    ''' </summary>
    Private percentValidOpHoursField As String
    
    ''' <summary>
    ''' Defaults to value0, which is written as "0". It does not default to novalue, which
    ''' IndicatorType numbers -1.
    ''' </summary>
    Private violationOfCO2StandardIndicatorField As IndicatorType
    
    Private violationOfCO2StandardCommentField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property BeginYear() As String
        Get
            Return If((Me.beginYearField Is Nothing),"",Me.beginYearField)
        End Get
        Set
            Me.beginYearField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property BeginMonth() As MonthType
        Get
            ' Returns 0 if BeginMonth was never set.
            Return Me.beginMonthField
        End Get
        Set
            ' No range check: CType(13, MonthType) is stored unchanged.
            Me.beginMonthField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndYear() As String
        Get
            Return If((Me.endYearField Is Nothing),"",Me.endYearField)
        End Get
        Set
            Me.endYearField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndMonth() As MonthType
        Get
            ' Nothing compares EndYear and EndMonth with BeginYear and BeginMonth, so an end
            ' before the begin is kept.
            Return Me.endMonthField
        End Get
        Set
            Me.endMonthField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AverageCO2EmissionRate() As String
        Get
            Return If((Me.averageCO2EmissionRateField Is Nothing),"",Me.averageCO2EmissionRateField)
        End Get
        Set
            Me.averageCO2EmissionRateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property CO2EmissionRateUOMCode() As NSPS4TCO2EmissionRateUOMCodeType
        Get
            Return Me.cO2EmissionRateUOMCodeField
        End Get
        Set
            Me.cO2EmissionRateUOMCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property PercentValidOpHours() As String
        Get
            Return If((Me.percentValidOpHoursField Is Nothing),"",Me.percentValidOpHoursField)
        End Get
        Set
            Me.percentValidOpHoursField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property ViolationOfCO2StandardIndicator() As IndicatorType
        Get
            ' Pass, OffLine and Item0 also equal value0 (0), so an indicator that was never set
            ' compares equal to each of them.
            Return Me.violationOfCO2StandardIndicatorField
        End Get
        Set
            ' Setting novalue stores -1, whose XmlEnumAttribute text is empty.
            Me.violationOfCO2StandardIndicatorField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property ViolationOfCO2StandardComment() As String
        Get
            ' A Nothing field reads back as "" here too.
            Return If((Me.violationOfCO2StandardCommentField Is Nothing),"",Me.violationOfCO2StandardCommentField)
        End Get
        Set
            Me.violationOfCO2StandardCommentField = value
        End Set
    End Property
End Class
