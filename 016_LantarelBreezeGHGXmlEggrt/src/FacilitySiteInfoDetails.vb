''' <summary>
''' PLEASE NOTE: This schema is externally defined.  Do not modify this data type to bring it to up Abstract standards unless
'''           the corresponding program is also modified to match.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteInfoDetails
    Inherits System.Object

    ''' <summary>
    ''' Starts with the fixed certification wording set in the constructor; callers may replace it.
    ''' </summary>
    Private certificationStatementField As String

    ''' <summary>
    ''' Kept as text but written as an element typed gYear, so it is expected to hold a bare
    ''' four-digit year.
    ''' </summary>
    Private reportingYearField As String

    ''' <summary>
    ''' Created in the constructor, so a new instance has a details object ready to fill.
    ''' </summary>
    Private facilitySiteDetailsField As FacilitySiteAllDetails

    ''' <summary>
    ''' Stays Nothing until set; AbbreviatedReportSpecified decides whether it is written.
    ''' </summary>
    Private abbreviatedReportField As FacilitySiteInfoDetailsAbbreviatedReport

    Private calculationMethodologyChangesDescriptionField As String

    ' VIPER ID 2302844 Obsolete the bestAvailableMonitoringMethodsUsedField and create corresponding property in SubpartBAMMDetailsDataType
    Private bestAvailableMonitoringMethodsUsedField As String

    ''' <summary>
    ''' StartDate and EndDate have no Specified flag, so they are always written. An unset value
    ''' goes out as the minimum Date.
    ''' </summary>
    Private startDateField As Date

    Private endDateField As Date

    ''' <summary>
    ''' No date-only type is given, so this is written with its time portion. It is omitted while it
    ''' holds the default Date.
    ''' </summary>
    Private dateTimeReportGeneratedField As Date

    ''' <summary>
    ''' Omitted from the XML while it holds the default Date value.
    ''' </summary>
    Private dateSubmittedField As Date

    ' VIPER ID 2302844 Obsolete the bAMMUseStartDateField and create corresponding property in SubpartBAMMDetailsDataType
    Private bAMMUseStartDateField As Date

    ' VIPER ID 2302844 Obsolete the bAMMUseEndDateField and create corresponding property in SubpartBAMMDetailsDataType
    Private bAMMUseEndDateField As Date

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    Private subpartBAMMDetailsField As New System.Collections.Generic.List(Of SubpartBAMMDetailsDataType)

    ''' <summary>
    ''' Prepares a report ready to fill. The site details object is created so FacilitySiteDetails
    ''' is not Nothing, and the certification statement gets its standard text, which later
    ''' assignments can override.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.facilitySiteDetailsField = New FacilitySiteAllDetails
        Me.certificationStatementField = "The designated representative or alternate designated representative must sign (i.e., agree to) this certification statement. If you are an agent and you click on  ""SUBMIT"", you are not agreeing to the certification statement, but are submitting the certification statement on behalf of the designated  representative or alternate designated representative who is agreeing to the certification statement. An agent is only authorized to make the electronic submission on behalf of the designated representative, not to sign (i.e., agree to) the certification statement."
    End Sub

    Public Property CertificationStatement() As String
        Get
            Return Me.certificationStatementField
        End Get
        Set(ByVal Value As String)
            Me.certificationStatementField = Value
        End Set
    End Property


    <System.Xml.Serialization.XmlElementAttribute(DataType:="gYear")>  _
    Public Property ReportingYear() As String
        Get
            Return Me.reportingYearField
        End Get
        Set(ByVal Value As String)
            Me.reportingYearField = Value
        End Set
    End Property

    Public Property FacilitySiteDetails() As FacilitySiteAllDetails
        Get
            Return Me.facilitySiteDetailsField
        End Get
        Set(ByVal Value As FacilitySiteAllDetails)
            Me.facilitySiteDetailsField = Value
        End Set
    End Property

    Public Property AbbreviatedReport() As FacilitySiteInfoDetailsAbbreviatedReport
        Get
            Return Me.abbreviatedReportField
        End Get
        Set(ByVal Value As FacilitySiteInfoDetailsAbbreviatedReport)
            Me.abbreviatedReportField = Value
        End Set
    End Property

    ''' <summary>
    ''' The serializer writes AbbreviatedReport only when this is True. A missing report object, or
    ''' one whose Value is IndicatorDataType.blank, drops the element; any other value keeps it. The
    ''' setter does nothing, so a flag read from XML cannot override this rule.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property AbbreviatedReportSpecified() As Boolean
        Get
            If (Me.abbreviatedReportField Is Nothing OrElse Me.abbreviatedReportField.Value = IndicatorDataType.blank) Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property CalculationMethodologyChangesDescription() As String
        Get
            Return Me.calculationMethodologyChangesDescriptionField
        End Get
        Set(ByVal Value As String)
            Me.calculationMethodologyChangesDescriptionField = Value
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails.")> Public Property BestAvailableMonitoringMethodsUsed() As String
        Get
            Return Me.bestAvailableMonitoringMethodsUsedField
        End Get
        Set(ByVal Value As String)
            Me.bestAvailableMonitoringMethodsUsedField = Value
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails."), System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property BestAvailableMonitoringMethodsUsedSpecified() As Boolean
        Get
            ' Returns False unconditionally, so BestAvailableMonitoringMethodsUsed is never
            ' written to XML whatever it holds. The per-subpart SubpartBAMMDetails entries carry
            ' this information instead.
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Written as a date-only element, with the time dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property StartDate() As Date
        Get
            Return Me.startDateField
        End Get
        Set(ByVal Value As Date)
            Me.startDateField = Value
        End Set
    End Property

    ''' <summary>
    ''' Same as StartDate: date-only and always written, even when never assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property EndDate() As Date
        Get
            Return Me.endDateField
        End Get
        Set(ByVal Value As Date)
            Me.endDateField = Value
        End Set
    End Property

    Public Property DateTimeReportGenerated() As Date
        Get
            Return Me.dateTimeReportGeneratedField
        End Get
        Set(ByVal Value As Date)
            Me.dateTimeReportGeneratedField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property DateTimeReportGeneratedSpecified() As Boolean
        Get
            ' Date is a value type, so comparing with Nothing tests for the default value. A
            ' report with no generation time set therefore produces no element.
            Return (Me.dateTimeReportGeneratedField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property DateSubmitted() As Date
        Get
            Return Me.dateSubmittedField
        End Get
        Set(ByVal Value As Date)
            Me.dateSubmittedField = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DateSubmittedSpecified() As Boolean
        Get
            ' Uses the same test as DateTimeReportGeneratedSpecified: any date other than the
            ' default makes DateSubmitted appear.
            Return (Me.dateSubmittedField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails.")>  _
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BAMMUseStartDate() As Date
        Get
            Return Me.bAMMUseStartDateField
        End Get
        Set(ByVal Value As Date)
            Me.bAMMUseStartDateField = Value
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails."), System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BAMMUseStartDateSpecified() As Boolean
        Get
            ' The report-level BAMM dates follow the same default-means-absent rule, so they stay
            ' out of the XML unless something assigns them.
            Return (Me.bAMMUseStartDateField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails.")>  _
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BAMMUseEndDate() As Date
        Get
            Return Me.bAMMUseEndDateField
        End Get
        Set(ByVal Value As Date)
            Me.bAMMUseEndDateField = Value
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Obsolete("This field has been superseded by SubpartBAMMDetails.")>  <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property BAMMUseEndDateSpecified() As Boolean
        Get
            Return (Me.bAMMUseEndDateField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' VIPER ID 2302844 BAMM fields moved to Subpart BAMM Details
    <System.Xml.Serialization.XmlElementAttribute("SubpartBAMMDetails")>  _
    Public Property SubpartBAMMDetails() As System.Collections.Generic.List(Of SubpartBAMMDetailsDataType)
        Get
            ' Each list entry is written as its own SubpartBAMMDetails element directly under this
            ' one, with no wrapping element. The list is created with the object, so an empty list
            ' writes nothing and callers can add entries without a null check.
            Return Me.subpartBAMMDetailsField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of SubpartBAMMDetailsDataType))
            Me.subpartBAMMDetailsField = value
        End Set
    End Property
End Class


<System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()> _
Public Class SubpartBAMMDetailsDataType

    ''' <summary>
    ''' Names the subpart this entry covers; nothing here checks for duplicate subparts in the
    ''' parent list.
    ''' </summary>
    Private subpartNameField As String

    ''' <summary>
    ''' Held as text rather than Boolean, so any wording is accepted and written as is.
    ''' </summary>
    Private wasBAMMUsedField As String

    Private bAMMUsedDescriptionField As String

    Private bAMMUseStartDateField As Date

    Private bAMMUseEndDateField As Date

    Public Property SubpartName() As String
        Get
            Return Me.subpartNameField
        End Get
        Set(ByVal Value As String)
            Me.subpartNameField = Value
        End Set
    End Property

    Public Property WasBAMMUsed() As String
        Get
            Return Me.wasBAMMUsedField
        End Get
        Set(ByVal Value As String)
            Me.wasBAMMUsedField = Value
        End Set
    End Property

    Public Property BAMMUsedDescription() As String
        Get
            Return Me.bAMMUsedDescriptionField
        End Get
        Set(ByVal Value As String)
            Me.bAMMUsedDescriptionField = Value
        End Set
    End Property

    ''' <summary>
    ''' Date-only element, written only when BAMMUseStartDateSpecified finds a non-default value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BAMMUseStartDate() As Date
        Get
            Return Me.bAMMUseStartDateField
        End Get
        Set(ByVal Value As Date)
            Me.bAMMUseStartDateField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property BAMMUseStartDateSpecified() As Boolean
        Get
            ' A default Date means no start date was given, so the element is omitted. An entry
            ' whose dates were never assigned writes neither date element.
            Return (Me.bAMMUseStartDateField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BAMMUseEndDate() As Date
        Get
            Return Me.bAMMUseEndDateField
        End Get
        Set(ByVal Value As Date)
            Me.bAMMUseEndDateField = Value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute(), _
   System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Property BAMMUseEndDateSpecified() As Boolean
        Get
            ' Same default-value test as the start date, applied to the end date.
            Return (Me.bAMMUseEndDateField <> Nothing)
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
