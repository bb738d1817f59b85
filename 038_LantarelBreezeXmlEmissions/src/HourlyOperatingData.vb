' Holds one hour of operating data for a unit or a stack/pipe, together with the monitored,
' derived, fuel-flow and GFM records that belong to that hour, in a shape XmlSerializer can read
' and write. HourlyOperatingData owns six child lists. MonitorHourlyValueData,
' MATSMonitorHourlyValueData and MATSDerivedHourlyValueData are the item types of three of those
' lists. Scalar values are kept as the text read from or written to XML, and underscore-suffixed
' properties marked XmlIgnore convert that text to and from Date, Decimal and enum values for
' program use. AreEnumValuesOK_ is a separate check that reports enum fields holding undeclared
' numbers through MessageRaising. Option Strict Off lets the code assign an Integer to a String,
' or a CInt result to a Nullable(Of Decimal), without explicit casts.
Option Strict Off

''' <summary>
''' Serialized as a root element with an empty namespace. Every String getter in this class returns
''' "" for a field that was never set or was cleared, so neither callers nor the serializer ever get
''' Nothing from those properties.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class HourlyOperatingData
    
    ''' <summary>
    ''' Holds either a unit ID or a stack/pipe ID. USPIDElementName works out from this text which
    ''' of the two XML element names is used.
    ''' </summary>
    Private uspidField As String
    
    ''' <summary>
    ''' Only the date part reaches the XML, because [Date] is mapped to the xs:date type. Any time
    ''' of day stored here is not written out; DateHour_ carries the hour separately through Hour.
    ''' </summary>
    Private dateField As Date

    ''' <summary>
    ''' Text of an xs:integer. DateHour_ parses it and adds it to the date as a number of hours.
    ''' </summary>
    Private hourField As String
    
    ''' <summary>
    ''' Because OperatingTime is declared IsNullable true, Nothing here is written as an element
    ''' marked xsi:nil rather than being left out.
    ''' </summary>
    Private operatingTimeField As System.Nullable(Of Decimal)
    
    Private hourLoadField As String
    
    ''' <summary>
    ''' Enum fields start at their enum's zero value when the object is created. They are not
    ''' nullable, so the serializer writes one for every hour.
    ''' </summary>
    Private loadUnitsOfMeasureCodeField As LoadUnitsOfMeasureCodeType
    
    Private mATSHourLoadField As String
    
    Private loadRangeField As String
    
    Private commonStackLoadRangeField As String
    
    ''' <summary>
    ''' The three factors are kept as text and read as numbers through FcFactor_, FdFactor_ and
    ''' FwFactor_.
    ''' </summary>
    Private fcFactorField As String
    
    Private fdFactorField As String
    
    Private fwFactorField As String
    
    Private fuelCodeField As HourlyOperatingFuelCodeType
    
    Private mATSStartupShutdownFlagField As MATSStartupShutdownFlagType
    
    ''' <summary>
    ''' The six child lists are created along with the object, so their getters return an empty list
    ''' rather than Nothing until a setter replaces it. On deserialization, XmlSerializer adds items
    ''' to the list the getter returns.
    ''' </summary>
    Private monitorHourlyValueDataField As New List(Of MonitorHourlyValueData)
    
    Private mATSMonitorHourlyValueDataField As New List(Of MATSMonitorHourlyValueData)
    
    Private derivedHourlyValueDataField As New List(Of DerivedHourlyValueData)
    
    Private mATSDerivedHourlyValueDataField As New List(Of MATSDerivedHourlyValueData)
    
    Private hourlyFuelFlowDataField As New List(Of HourlyFuelFlowData)
    
    Private hourlyGFMDataField As New List(Of HourlyGFMData)
    
    ''' <summary>
    ''' The two XmlElement attributes let the same string appear as either a StackPipeID or a UnitID
    ''' element. XmlChoiceIdentifier makes the serializer read USPIDElementName to decide which of
    ''' the two to write.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)),  _
     System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)),  _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")>  _
    Public Property USPID() As String
        Get
            Return Me.uspidField
        End Get
        Set(ByVal value As String)
            Me.uspidField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps this helper out of the XML content itself. The serializer still consults it
    ''' through the choice identifier on USPID.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            'We must figure out the stack/pipe type from the USPID string
            If Breeze.General.UnitStackPipeIDFunctions.IsStackOrPipeID(USPID) Then
                ' The result depends only on the text of USPID. Changing USPID or UnitStackPipeID_
                ' therefore also changes the element name that gets written, and anything the
                ' serializer passes to the setter below has no effect.
                Return USPIDChoiceType.StackPipeID
            Else
                Return USPIDChoiceType.UnitID
            End If
        End Get
        Set(ByVal value As USPIDChoiceType)
            'Dummy setter for serialization
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property [Date]() As Date
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As Date)
            Me.dateField = value
        End Set
    End Property

    ''' <summary>
    ''' The xs:integer data type is one XmlSerializer requires to be held in a String property,
    ''' which is why Hour is text rather than a number.
    ''' </summary>
    <Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property Hour() As String
        Get
            ' An unset hour reads as "", which DateHour_ treats as hour 0.
            If hourField Is Nothing Then Return ""
            Return Me.hourField
        End Get
        Set(ByVal value As String)
            Me.hourField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
    Public Property OperatingTime() As System.Nullable(Of Decimal)
        Get
            Return Me.operatingTimeField
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            Me.operatingTimeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property HourLoad() As String
        Get
            ' With IsNullable false, a Nothing value would be left out of the XML. This getter
            ' turns Nothing into "", so the serializer sees an empty string instead.
            If hourLoadField Is Nothing Then Return ""
            Return Me.hourLoadField
        End Get
        Set(ByVal value As String)
            Me.hourLoadField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property LoadUnitsOfMeasureCode() As LoadUnitsOfMeasureCodeType
        Get
            Return Me.loadUnitsOfMeasureCodeField
        End Get
        Set(ByVal value As LoadUnitsOfMeasureCodeType)
            Me.loadUnitsOfMeasureCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MATSHourLoad() As String
        Get
            If mATSHourLoadField Is Nothing Then Return ""
            Return Me.mATSHourLoadField
        End Get
        Set(ByVal value As String)
            Me.mATSHourLoadField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property LoadRange() As String
        Get
            If loadRangeField Is Nothing Then Return ""
            Return Me.loadRangeField
        End Get
        Set(ByVal value As String)
            Me.loadRangeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property CommonStackLoadRange() As String
        Get
            If commonStackLoadRangeField Is Nothing Then Return ""
            Return Me.commonStackLoadRangeField
        End Get
        Set(ByVal value As String)
            Me.commonStackLoadRangeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FcFactor() As String
        Get
            If fcFactorField Is Nothing Then Return ""
            Return Me.fcFactorField
        End Get
        Set(ByVal value As String)
            Me.fcFactorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FdFactor() As String
        Get
            If fdFactorField Is Nothing Then Return ""
            Return Me.fdFactorField
        End Get
        Set(ByVal value As String)
            Me.fdFactorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FwFactor() As String
        Get
            If fwFactorField Is Nothing Then Return ""
            Return Me.fwFactorField
        End Get
        Set(ByVal value As String)
            Me.fwFactorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FuelCode() As HourlyOperatingFuelCodeType
        Get
            Return Me.fuelCodeField
        End Get
        Set(ByVal value As HourlyOperatingFuelCodeType)
            Me.fuelCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MATSStartupShutdownFlag() As MATSStartupShutdownFlagType
        Get
            Return Me.mATSStartupShutdownFlagField
        End Get
        Set(ByVal value As MATSStartupShutdownFlagType)
            Me.mATSStartupShutdownFlagField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each item is written as a repeated MonitorHourlyValueData element directly inside this
    ''' element, with no wrapping element. This is because XmlElement, not XmlArray, is used on the
    ''' list; the other five lists behave the same way.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MonitorHourlyValueData")>  _
    Public Property MonitorHourlyValueData() As List(Of MonitorHourlyValueData)
        Get
            Return Me.monitorHourlyValueDataField
        End Get
        Set(ByVal value As List(Of MonitorHourlyValueData))
            Me.monitorHourlyValueDataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("MATSMonitorHourlyValueData")>  _
    Public Property MATSMonitorHourlyValueData() As List(Of MATSMonitorHourlyValueData)
        Get
            Return Me.mATSMonitorHourlyValueDataField
        End Get
        Set(ByVal value As List(Of MATSMonitorHourlyValueData))
            Me.mATSMonitorHourlyValueDataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DerivedHourlyValueData")>  _
    Public Property DerivedHourlyValueData() As List(Of DerivedHourlyValueData)
        Get
            Return Me.derivedHourlyValueDataField
        End Get
        Set(ByVal value As List(Of DerivedHourlyValueData))
            Me.derivedHourlyValueDataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("MATSDerivedHourlyValueData")> _
    Public Property MATSDerivedHourlyValueData() As List(Of MATSDerivedHourlyValueData)
        Get
            Return Me.mATSDerivedHourlyValueDataField
        End Get
        Set(ByVal value As List(Of MATSDerivedHourlyValueData))
            Me.mATSDerivedHourlyValueDataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("HourlyFuelFlowData")>  _
    Public Property HourlyFuelFlowData() As List(Of HourlyFuelFlowData)
        Get
            Return Me.hourlyFuelFlowDataField
        End Get
        Set(ByVal value As List(Of HourlyFuelFlowData))
            Me.hourlyFuelFlowDataField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("HourlyGFMData")>  _
    Public Property HourlyGFMData() As List(Of HourlyGFMData)
        Get
            Return Me.hourlyGFMDataField
        End Get
        Set(ByVal value As List(Of HourlyGFMData))
            Me.hourlyGFMDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Checks that each enum-typed property holds a declared member. Problems are reported as
    ''' messages instead of exceptions, and the result tells the caller whether the hour passed.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim ret As Boolean = True
        ' Enum.IsDefined fails when the field holds a number that has no declared name. Such a
        ' number can arrive by a cast from an integer, or from Enum.Parse given a numeric string.
        ' Named values always pass.
        If Not [Enum].IsDefined(GetType(HourlyOperatingFuelCodeType), FuelCode) Then
            ' Each failure raises its own Error message with a distinct code, the class name and
            ' the caller's errorDesc. Checking then continues, so one call can report up to four
            ' problems.
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0014", String.Format("FuelCode has illegal value '{0}'.", FuelCode), Me.GetType.Name, errorDesc)
            ret = False
        End If
        If Not [Enum].IsDefined(GetType(USPIDChoiceType), USPIDElementName) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0015", String.Format("ItemElementName has illegal value '{0}'.", USPIDElementName), Me.GetType.Name, errorDesc)
            ret = False
        End If
        If Not [Enum].IsDefined(GetType(LoadUnitsOfMeasureCodeType), LoadUnitsOfMeasureCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0016", String.Format("LoadUnitsOfMeasureCode has illegal value '{0}'.", LoadUnitsOfMeasureCode), Me.GetType.Name, errorDesc)
            ret = False
        End If
        If Not [Enum].IsDefined(GetType(MATSStartupShutdownFlagType), MATSStartupShutdownFlag) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0042", String.Format("MATSStartupShutdownFlag has illegal value '{0}'.", MATSStartupShutdownFlag), Me.GetType.Name, errorDesc)
            ret = False
        End If
        ' Returns True only when none of the four checks failed.
        Return ret
    End Function

    ''' <summary>
    ''' Combines [Date] and Hour into one Date value in both directions; it is not serialized.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property DateHour_() As Date
        Get
            Dim ret As Date = [Date]
            Dim hr As Integer = 0
            ' TryParse leaves hr at 0 when Hour is "" or not an integer, so such a row reads as
            ' midnight on Date.
            Integer.TryParse(Hour, hr)
            ' AddHours lets the hour roll over into the next day. Hour "13" gives 13:00 on Date,
            ' and Hour "25" gives 01:00 on the following day.
            ret = ret.AddHours(hr)
            Return ret
        End Get
        Set(ByVal value As Date)
            ' Minutes and seconds of value are dropped: a time of 14:45 stores the date and Hour
            ' "14". With Option Strict Off, the Integer hour is converted to String when assigned.
            [Date] = value.Date
            Hour = value.Hour
        End Set
    End Property

    ''' <summary>
    ''' Alias of USPID. Setting it also decides whether StackPipeID or UnitID is written.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnitStackPipeID_() As String
        Get
            Return USPID
        End Get
        Set(ByVal value As String)
            USPID = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FcFactor_() As System.Nullable(Of Decimal)
        Get
            ' IsNumeric screens out "" and other non-numeric text first. Decimal.Parse is reached
            ' only for numeric text, so a missing factor comes back as Nothing instead of
            ' throwing.
            If IsNumeric(FcFactor) Then
                Return Decimal.Parse(FcFactor, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                ' Writes invariant text, so 1.5 is stored as "1.5" whatever the current culture.
                ' Setting Nothing clears the field, after which FcFactor reads "" and FcFactor_
                ' reads Nothing.
                FcFactor = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                FcFactor = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FdFactor_() As System.Nullable(Of Decimal)
        Get
            ' Same text-to-Decimal rules as FcFactor_, applied to FdFactor.
            If IsNumeric(FdFactor) Then
                Return Decimal.Parse(FdFactor, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                ' Invariant text again, so the value written here parses back to the same Decimal
                ' in the getter above.
                FdFactor = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                FdFactor = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FwFactor_() As System.Nullable(Of Decimal)
        Get
            ' Same text-to-Decimal rules as FcFactor_, applied to FwFactor.
            If IsNumeric(FwFactor) Then
                Return Decimal.Parse(FwFactor, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                FwFactor = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                FwFactor = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FuelCode_() As String
        Get
            ' novalue marks the absence of a fuel code, and it comes back as Nothing rather than
            ' as its name. Any other value comes back as its member name.
            If FuelCode = HourlyOperatingFuelCodeType.novalue Then
                Return Nothing
            Else
                Return FuelCode.ToString
            End If
        End Get
        Set(ByVal value As String)
            ' Nothing and "" both map to novalue, so a Nothing read from the getter can be written
            ' back unchanged.
            If String.IsNullOrEmpty(value) Then
                FuelCode = HourlyOperatingFuelCodeType.novalue
                Return
            End If
            Try
                ' Parsing ignores letter case, so a member name in any case is accepted. A numeric
                ' string also parses, even one that matches no member; AreEnumValuesOK_ reports
                ' that case later.
                FuelCode = CType(System.Enum.Parse(GetType(HourlyOperatingFuelCodeType), value, True), HourlyOperatingFuelCodeType)
            Catch ex As Exception
                ' Text that does not parse raises a Warning instead of throwing and leaves
                ' FuelCode at novalue. Assignment from bad input therefore never fails here.
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BXEM-0010", String.Format("'{0}' is not a valid HourlyOperatingFuelCodeType.", value))
                FuelCode = HourlyOperatingFuelCodeType.novalue
            End Try
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property HourLoad_() As System.Nullable(Of Decimal)
        Get
            ' Empty or non-numeric HourLoad gives Nothing. Numeric text is converted through CInt,
            ' so the Decimal returned holds a whole number.
            If IsNumeric(HourLoad) Then
                Return CInt(HourLoad)
            End If
            Return Nothing
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                ' Setting Nothing clears the field, after which HourLoad reads "" and HourLoad_
                ' reads Nothing.
                HourLoad = value.ToString
            Else
                HourLoad = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property LoadUnitsOfMeasureCode_() As String
        Get
            ' Unlike FuelCode_, novalue is returned as its name rather than as Nothing. Setting
            ' that name back parses to novalue again.
            Return LoadUnitsOfMeasureCode.ToString
        End Get
        Set(ByVal value As String)
            ' Empty input and unparsable names both end at novalue; the unparsable case also
            ' raises Warning BXEM-0011.
            If String.IsNullOrEmpty(value) Then
                LoadUnitsOfMeasureCode = LoadUnitsOfMeasureCodeType.novalue
                Return
            End If
            Try
                LoadUnitsOfMeasureCode = CType(System.Enum.Parse(GetType(LoadUnitsOfMeasureCodeType), value, True), LoadUnitsOfMeasureCodeType)
            Catch ex As Exception
                Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Warning, "BXEM-0011", String.Format("'{0}' is not a valid LoadUnitsOfMeasureCodeType.", value))
                LoadUnitsOfMeasureCode = LoadUnitsOfMeasureCodeType.novalue
            End Try
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property MATSHourLoad_() As System.Nullable(Of Decimal)
        Get
            ' Same text-to-number rules as HourLoad_, applied to MATSHourLoad.
            If IsNumeric(MATSHourLoad) Then
                Return CInt(MATSHourLoad)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                MATSHourLoad = value.ToString
            Else
                MATSHourLoad = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property LoadRange_() As System.Nullable(Of Decimal)
        Get
            ' Same text-to-number rules as HourLoad_, applied to LoadRange.
            If IsNumeric(LoadRange) Then
                Return CInt(LoadRange)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                LoadRange = value.ToString
            Else
                LoadRange = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CommonStackLoadRange_() As System.Nullable(Of Decimal)
        Get
            ' Same text-to-number rules as HourLoad_, applied to CommonStackLoadRange.
            If IsNumeric(CommonStackLoadRange) Then
                Return CInt(CommonStackLoadRange)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                CommonStackLoadRange = value.ToString
            Else
                CommonStackLoadRange = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes OperatingTime through unchanged in both directions; Nothing stays Nothing and a value
    ''' stays the same Decimal.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property OperatingTime_() As System.Nullable(Of Decimal)
        Get
            If OperatingTime.HasValue Then
                Return OperatingTime.Value
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                OperatingTime = value.Value
            Else
                OperatingTime = Nothing
            End If
        End Set
    End Property

End Class

''' <summary>
''' One monitored value for the hour and one item of HourlyOperatingData.MonitorHourlyValueData. The
''' raw and adjusted values are kept as text, with typed accessors below.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class MonitorHourlyValueData
    
    ''' <summary>
    ''' Starts at the enum's zero value; AreEnumValuesOK_ checks it along with MODCCode and
    ''' MoistureBasis.
    ''' </summary>
    Private parameterCodeField As MonitorHourlyParameterCodeType

    ''' <summary>
    ''' The unadjusted and adjusted values are stored as text and read as numbers through
    ''' UnadjustedHourlyValue_ and AdjustedHourlyValue_.
    ''' </summary>
    Private unadjustedHourlyValueField As String
    
    Private adjustedHourlyValueField As String
    
    Private mODCCodeField As MODCCodeType
    
    Private monitoringSystemIDField As String
    
    Private componentIDField As String
    
    Private percentAvailableField As String
    
    Private moistureBasisField As MoistureBasisType
    
    ''' <summary>
    ''' ParameterCode has no XmlElement attribute, so it is written under its own property name with
    ''' the serializer's default settings.
    ''' </summary>
    Public Property ParameterCode() As MonitorHourlyParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As MonitorHourlyParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property UnadjustedHourlyValue() As String
        Get
            ' An unset value reads as "", which the typed accessor then turns into Nothing.
            If unadjustedHourlyValueField Is Nothing Then Return ""
            Return Me.unadjustedHourlyValueField
        End Get
        Set(ByVal value As String)
            Me.unadjustedHourlyValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property AdjustedHourlyValue() As String
        Get
            If adjustedHourlyValueField Is Nothing Then Return ""
            Return Me.adjustedHourlyValueField
        End Get
        Set(ByVal value As String)
            Me.adjustedHourlyValueField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MODCCode() As MODCCodeType
        Get
            Return Me.mODCCodeField
        End Get
        Set(ByVal value As MODCCodeType)
            Me.mODCCodeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MonitoringSystemID() As String
        Get
            If monitoringSystemIDField Is Nothing Then Return ""
            Return Me.monitoringSystemIDField
        End Get
        Set(ByVal value As String)
            Me.monitoringSystemIDField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property ComponentID() As String
        Get
            If componentIDField Is Nothing Then Return ""
            Return Me.componentIDField
        End Get
        Set(ByVal value As String)
            Me.componentIDField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property PercentAvailable() As String
        Get
            If percentAvailableField Is Nothing Then Return ""
            Return Me.percentAvailableField
        End Get
        Set(ByVal value As String)
            Me.percentAvailableField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MoistureBasis() As MoistureBasisType
        Get
            Return Me.moistureBasisField
        End Get
        Set(ByVal value As MoistureBasisType)
            Me.moistureBasisField = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as HourlyOperatingData.AreEnumValuesOK_. All three checks run, each
    ''' raising its own coded Error, and the result is False if any of them failed.
    ''' </summary>
    Public Function AreEnumValuesOK_(Optional ByVal errorDesc As String = Nothing) As Boolean
        Dim ret As Boolean = True
        If Not [Enum].IsDefined(GetType(MODCCodeType), MODCCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0039", String.Format("MODCCode has illegal value '{0}'.", MODCCode), Me.GetType.Name, errorDesc)
            ret = False
        End If
        If Not [Enum].IsDefined(GetType(MoistureBasisType), MoistureBasis) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0040", String.Format("MoistureBasis has illegal value '{0}'.", MoistureBasis), Me.GetType.Name, errorDesc)
            ret = False
        End If
        ' ParameterCode is checked last, so its message follows any MODCCode or MoistureBasis
        ' messages raised by the same call.
        If Not [Enum].IsDefined(GetType(MonitorHourlyParameterCodeType), ParameterCode) Then
            Lantarel.Common.General.MessageRaising.RaiseMessage(Lantarel.Common.General.SeverityLevel.Error, "BXEM-0041", String.Format("ParameterCode has illegal value '{0}'.", ParameterCode), Me.GetType.Name, errorDesc)
            ret = False
        End If
        Return ret
    End Function

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnadjustedHourlyValue_() As System.Nullable(Of Decimal)
        Get
            ' Empty or non-numeric text gives Nothing. Numeric text is parsed with the invariant
            ' culture, so "12.5" gives 12.5.
            If IsNumeric(UnadjustedHourlyValue) Then
                Return Decimal.Parse(UnadjustedHourlyValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                ' The Decimal is written as text in the invariant culture.
                UnadjustedHourlyValue = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                ' Setting Nothing clears the value, so UnadjustedHourlyValue reads "" and this
                ' property reads Nothing.
                UnadjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AdjustedHourlyValue_() As System.Nullable(Of Decimal)
        Get
            ' Same rules as UnadjustedHourlyValue_, applied to the adjusted value.
            If IsNumeric(AdjustedHourlyValue) Then
                Return Decimal.Parse(AdjustedHourlyValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                ' Invariant text, so the value written here parses back to the same Decimal in the
                ' getter above.
                AdjustedHourlyValue = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                AdjustedHourlyValue = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property PercentAvailable_() As System.Nullable(Of Decimal)
        Get
            ' PercentAvailable follows the same text-to-number rules as the two hourly values.
            If IsNumeric(PercentAvailable) Then
                Return Decimal.Parse(PercentAvailable, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As System.Nullable(Of Decimal))
            If value.HasValue Then
                PercentAvailable = value.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            Else
                ' Setting Nothing clears the field, after which both PercentAvailable getters
                ' report no value.
                PercentAvailable = Nothing
            End If
        End Set
    End Property

End Class

''' <summary>
''' One MATS monitored value for the hour, one item of
''' HourlyOperatingData.MATSMonitorHourlyValueData. Values are kept as text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class MATSMonitorHourlyValueData

    ''' <summary>
    ''' Enum members start at their zero value and are written for every item. The string members
    ''' read back as "" when unset.
    ''' </summary>
    Private parameterCodeField As MATSMonitorHourlyParameterCodeType

    Private unadjustedHourlyValueField As String

    Private mODCCodeField As MODCCodeType

    Private monitoringSystemIDField As String

    Private componentIDField As String

    Private percentAvailableField As String

    ''' <summary>
    ''' Like the other item types, ParameterCode uses the serializer's default element naming.
    ''' </summary>
    Public Property ParameterCode() As MATSMonitorHourlyParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As MATSMonitorHourlyParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property UnadjustedHourlyValue() As String
        Get
            ' Nothing reads as "" here, as in the other classes.
            If unadjustedHourlyValueField Is Nothing Then Return ""
            Return Me.unadjustedHourlyValueField
        End Get
        Set(ByVal value As String)
            Me.unadjustedHourlyValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MODCCode() As MODCCodeType
        Get
            Return Me.mODCCodeField
        End Get
        Set(ByVal value As MODCCodeType)
            Me.mODCCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MonitoringSystemID() As String
        Get
            If monitoringSystemIDField Is Nothing Then Return ""
            Return Me.monitoringSystemIDField
        End Get
        Set(ByVal value As String)
            Me.monitoringSystemIDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property ComponentID() As String
        Get
            If componentIDField Is Nothing Then Return ""
            Return Me.componentIDField
        End Get
        Set(ByVal value As String)
            Me.componentIDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property PercentAvailable() As String
        Get
            If percentAvailableField Is Nothing Then Return ""
            Return Me.percentAvailableField
        End Get
        Set(ByVal value As String)
            Me.percentAvailableField = value
        End Set
    End Property

End Class

''' <summary>
''' One MATS derived value for the hour, one item of
''' HourlyOperatingData.MATSDerivedHourlyValueData. The value is kept as text, often in
''' scientific notation such as "1.23E+3".
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class MATSDerivedHourlyValueData

    ''' <summary>
    ''' ParameterCode and MODCCode are enums that start at their zero value. The value and the
    ''' formula identifier are text.
    ''' </summary>
    Private parameterCodeField As MATSDerivedHourlyParameterCodeType

    Private unadjustedHourlyValueField As String

    Private mODCCodeField As MODCCodeType

    ''' <summary>
    ''' Plain text with no typed accessor; an unset identifier reads as "".
    ''' </summary>
    Private formulaIdentifierField As String

    Public Property ParameterCode() As MATSDerivedHourlyParameterCodeType
        Get
            Return Me.parameterCodeField
        End Get
        Set(ByVal value As MATSDerivedHourlyParameterCodeType)
            Me.parameterCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property UnadjustedHourlyValue() As String
        Get
            If unadjustedHourlyValueField Is Nothing Then Return ""
            Return Me.unadjustedHourlyValueField
        End Get
        Set(ByVal value As String)
            Me.unadjustedHourlyValueField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property MODCCode() As MODCCodeType
        Get
            Return Me.mODCCodeField
        End Get
        Set(ByVal value As MODCCodeType)
            Me.mODCCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=false)>  _
    Public Property FormulaIdentifier() As String
        Get
            If formulaIdentifierField Is Nothing Then Return ""
            Return Me.formulaIdentifierField
        End Get
        Set(ByVal value As String)
            Me.formulaIdentifierField = value
        End Set
    End Property

    ''' <summary>
    ''' Empty or non-numeric text gives Nothing; "1.23E+3" gives 1230.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property UnadjustedHourlyValue_() As System.Nullable(Of Decimal)
        Get
            ' IsNumeric screens the text first, so Decimal.Parse, which accepts exponents under
            ' NumberStyles.Any, is reached only for numeric text and never throws on an empty
            ' value.
            If IsNumeric(UnadjustedHourlyValue) Then
                Return Decimal.Parse(UnadjustedHourlyValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
