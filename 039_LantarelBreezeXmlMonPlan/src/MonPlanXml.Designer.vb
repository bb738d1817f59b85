Option Strict On
Option Explicit On

Imports System.Xml.Serialization


'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringDefaultData
    
    Private parameterCodeField As DefaultParameterCodeType
    
    Private defaultValueField As Decimal
    
    Private defaultUnitsOfMeasureCodeField As DefaultUnitsOfMeasureCodeType
    
    Private defaultPurposeCodeField As DefaultPurposeCodeType
    
    Private fuelCodeField As FuelCodeType
    
    Private operatingConditionCodeField As OperatingConditionCodeType
    
    Private defaultSourceCodeField As DefaultSourceCodeType
    
    Private groupIDField As String
    
    Private beginDateField As Date
    
    Private beginHourField As String
    
    Private endDateField As String
    
    Private endHourField As String
    
    '''<remarks/>
    Public Property ParameterCode() As DefaultParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set
            Me.parameterCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DefaultValue() As Decimal
        Get
            Return Me.defaultValueField
        End Get
        Set
            Me.defaultValueField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DefaultUnitsOfMeasureCode() As DefaultUnitsOfMeasureCodeType
        Get
            Return Me.defaultUnitsOfMeasureCodeField
        End Get
        Set
            Me.defaultUnitsOfMeasureCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DefaultPurposeCode() As DefaultPurposeCodeType
        Get
            Return Me.defaultPurposeCodeField
        End Get
        Set
            Me.defaultPurposeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property FuelCode() As FuelCodeType
        Get
            Return Me.fuelCodeField
        End Get
        Set
            Me.fuelCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property OperatingConditionCode() As OperatingConditionCodeType
        Get
            Return Me.operatingConditionCodeField
        End Get
        Set
            Me.operatingConditionCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property DefaultSourceCode() As DefaultSourceCodeType
        Get
            Return Me.defaultSourceCodeField
        End Get
        Set
            Me.defaultSourceCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property GroupID() As String
        Get
            Return Me.groupIDField
        End Get
        Set
            Me.groupIDField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BeginDate() As Date
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set
            Me.beginHourField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set
            Me.endHourField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringLocationData
    
    Private uspidField As String
    
    Private stackPipeDataField As List(Of StackPipeData)
    
    Private unitDataField As List(Of UnitData)
    
    Public Sub New()
        MyBase.New
        Me.stackPipeDataField = New List(Of StackPipeData)()
        Me.unitDataField = New List(Of UnitData)()
    End Sub
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")>  _
    Public Property USPID() As String
        Get
            Return Me.uspidField
        End Get
        Set
            Me.uspidField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeData")>  _
    Public Property StackPipeData() As List(Of StackPipeData)
        Get
            Return Me.stackPipeDataField
        End Get
        Set
            Me.stackPipeDataField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("UnitData")>  _
    Public Property UnitData() As List(Of UnitData)
        Get
            Return Me.unitDataField
        End Get
        Set
            Me.unitDataField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringMethodData
    
    Private parameterCodeField As MethodParameterCodeType
    
    Private monitoringMethodCodeField As MethodCodeType
    
    Private substituteDataCodeField As SubstituteDataCodeType
    
    Private bypassApproachCodeField As BypassApproachCodeType
    
    Private beginDateField As Date
    
    Private beginHourField As String
    
    Private endDateField As String
    
    Private endHourField As String
    
    '''<remarks/>
    Public Property ParameterCode() As MethodParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set
            Me.parameterCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property MonitoringMethodCode() As MethodCodeType
        Get
            Return Me.monitoringMethodCodeField
        End Get
        Set
            Me.monitoringMethodCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SubstituteDataCode() As SubstituteDataCodeType
        Get
            Return Me.substituteDataCodeField
        End Get
        Set
            Me.substituteDataCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property BypassApproachCode() As BypassApproachCodeType
        Get
            Return Me.bypassApproachCodeField
        End Get
        Set
            Me.bypassApproachCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BeginDate() As Date
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set
            Me.beginHourField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set
            Me.endHourField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringQualificationData
    
    Private qualificationTypeCodeField As QualTypeCodeType
    
    Private beginDateField As Date
    
    Private endDateField As String
    
    Private itemsField As ArrayList
    
    Public Sub New()
        MyBase.New
        Me.itemsField = New ArrayList()
    End Sub
    
    '''<remarks/>
    Public Property QualificationTypeCode() As QualTypeCodeType
        Get
            Return Me.qualificationTypeCodeField
        End Get
        Set
            Me.qualificationTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BeginDate() As Date
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("MonitoringQualLEEData", GetType(MonitoringQualLEEData)),  _
     System.Xml.Serialization.XmlElementAttribute("MonitoringQualLMEData", GetType(MonitoringQualLMEData)),  _
     System.Xml.Serialization.XmlElementAttribute("MonitoringQualPercentData", GetType(MonitoringQualPercentData))>  _
    Public Property Items() As ArrayList
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringQualPercentData
    
    Private qualificationYearField As String
    
    Private averagePercentValueField As String
    
    Private yr1QualificationDataYearField As String
    
    Private yr1QualificationDataTypeCodeField As QualDataTypeCodeType
    
    Private yr1PercentageValueField As String
    
    Private yr2QualificationDataYearField As String
    
    Private yr2QualificationDataTypeCodeField As QualDataTypeCodeType
    
    Private yr2PercentageValueField As String
    
    Private yr3QualificationDataYearField As String
    
    Private yr3QualificationDataTypeCodeField As QualDataTypeCodeType
    
    Private yr3PercentageValueField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property QualificationYear() As String
        Get
            Return Me.qualificationYearField
        End Get
        Set
            Me.qualificationYearField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AveragePercentValue() As String
        Get
            Return Me.averagePercentValueField
        End Get
        Set
            Me.averagePercentValueField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr1QualificationDataYear() As String
        Get
            Return Me.yr1QualificationDataYearField
        End Get
        Set
            Me.yr1QualificationDataYearField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Yr1QualificationDataTypeCode() As QualDataTypeCodeType
        Get
            Return Me.yr1QualificationDataTypeCodeField
        End Get
        Set
            Me.yr1QualificationDataTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr1PercentageValue() As String
        Get
            Return Me.yr1PercentageValueField
        End Get
        Set
            Me.yr1PercentageValueField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr2QualificationDataYear() As String
        Get
            Return Me.yr2QualificationDataYearField
        End Get
        Set
            Me.yr2QualificationDataYearField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Yr2QualificationDataTypeCode() As QualDataTypeCodeType
        Get
            Return Me.yr2QualificationDataTypeCodeField
        End Get
        Set
            Me.yr2QualificationDataTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr2PercentageValue() As String
        Get
            Return Me.yr2PercentageValueField
        End Get
        Set
            Me.yr2PercentageValueField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr3QualificationDataYear() As String
        Get
            Return Me.yr3QualificationDataYearField
        End Get
        Set
            Me.yr3QualificationDataYearField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Yr3QualificationDataTypeCode() As QualDataTypeCodeType
        Get
            Return Me.yr3QualificationDataTypeCodeField
        End Get
        Set
            Me.yr3QualificationDataTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property Yr3PercentageValue() As String
        Get
            Return Me.yr3PercentageValueField
        End Get
        Set
            Me.yr3PercentageValueField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringSpanData
    
    Private componentTypeCodeField As SpanComponentTypeCodeType
    
    Private spanScaleCodeField As SpanScaleCodeType
    
    Private spanMethodCodeField As SpanMethodCodeType
    
    Private mECValueField As String
    
    Private mPCValueField As String
    
    Private mPFValueField As String
    
    Private spanValueField As String
    
    Private fullScaleRangeField As String
    
    Private spanUnitsOfMeasureCodeField As SpanUnitsOfMeasureCodeType
    
    Private scaleTransitionPointField As String
    
    Private defaultHighRangeField As String
    
    Private flowSpanValueField As String
    
    Private flowFullScaleRangeField As String
    
    Private beginDateField As Date
    
    Private beginHourField As String
    
    Private endDateField As String
    
    Private endHourField As String
    
    '''<remarks/>
    Public Property ComponentTypeCode() As SpanComponentTypeCodeType
        Get
            Return Me.componentTypeCodeField
        End Get
        Set
            Me.componentTypeCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SpanScaleCode() As SpanScaleCodeType
        Get
            Return Me.spanScaleCodeField
        End Get
        Set
            Me.spanScaleCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SpanMethodCode() As SpanMethodCodeType
        Get
            Return Me.spanMethodCodeField
        End Get
        Set
            Me.spanMethodCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
      Public Property MECValue() As String
        Get
            Return Me.mECValueField
        End Get
        Set
            Me.mECValueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MPCValue() As String
        Get
            Return Me.mPCValueField
        End Get
        Set
            Me.mPCValueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MPFValue() As String
        Get
            Return Me.mPFValueField
        End Get
        Set
            Me.mPFValueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property SpanValue() As String
        Get
            Return Me.spanValueField
        End Get
        Set
            Me.spanValueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FullScaleRange() As String
        Get
            Return Me.fullScaleRangeField
        End Get
        Set
            Me.fullScaleRangeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SpanUnitsOfMeasureCode() As SpanUnitsOfMeasureCodeType
        Get
            Return Me.spanUnitsOfMeasureCodeField
        End Get
        Set
            Me.spanUnitsOfMeasureCodeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property ScaleTransitionPoint() As String
        Get
            Return Me.scaleTransitionPointField
        End Get
        Set
            Me.scaleTransitionPointField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property DefaultHighRange() As String
        Get
            Return Me.defaultHighRangeField
        End Get
        Set
            Me.defaultHighRangeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FlowSpanValue() As String
        Get
            Return Me.flowSpanValueField
        End Get
        Set
            Me.flowSpanValueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FlowFullScaleRange() As String
        Get
            Return Me.flowFullScaleRangeField
        End Get
        Set
            Me.flowFullScaleRangeField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
    Public Property BeginDate() As Date
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set
            Me.beginHourField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set
            Me.endHourField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Partial Public Class MonitoringSystemFuelFlowData
    
    Private maximumFuelFlowRateField As Decimal
    
    Private systemFuelFlowUOMCodeField As SystemFuelFlowUOMCodeType
    
    Private maximumFuelFlowRateSourceCodeField As MaxRateSourceCodeType
    
    Private beginDateField As String
    
    Private beginHourField As String
    
    Private endDateField As String
    
    Private endHourField As String
    
    '''<remarks/>
    Public Property MaximumFuelFlowRate() As Decimal
        Get
            Return Me.maximumFuelFlowRateField
        End Get
        Set
            Me.maximumFuelFlowRateField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property SystemFuelFlowUOMCode() As SystemFuelFlowUOMCodeType
        Get
            Return Me.systemFuelFlowUOMCodeField
        End Get
        Set
            Me.systemFuelFlowUOMCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property MaximumFuelFlowRateSourceCode() As MaxRateSourceCodeType
        Get
            Return Me.maximumFuelFlowRateSourceCodeField
        End Get
        Set
            Me.maximumFuelFlowRateSourceCodeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property BeginDate() As String
        Get
            Return Me.beginDateField
        End Get
        Set
            Me.beginDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property BeginHour() As String
        Get
            Return Me.beginHourField
        End Get
        Set
            Me.beginHourField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndDate() As String
        Get
            Return Me.endDateField
        End Get
        Set
            Me.endDateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property EndHour() As String
        Get
            Return Me.endHourField
        End Get
        Set
            Me.endHourField = value
        End Set
    End Property
End Class
