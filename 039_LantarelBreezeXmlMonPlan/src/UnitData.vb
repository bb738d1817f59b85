
''' <summary>
''' XmlRoot with an empty namespace lets a UnitData be read or written as a document root whose
''' elements are in no namespace. Serializable also admits binary serialization, which leaves out
''' the fields marked NonSerialized.
''' </summary>
<System.Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"),
 System.Diagnostics.DebuggerStepThrough(),
 System.ComponentModel.DesignerCategory("code"),
 System.Xml.Serialization.XmlType(AnonymousType:=True),
 System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False)>
Public Class UnitData
    Implements IUnitStackPipe

    Private nonLoadBasedIndicatorField As IndicatorType
    Private monitoringLocationAttribDataField As List(Of MonitoringLocationAttribData)
    Private unitCapacityDataField As List(Of UnitCapacityData)
    Private unitControlDataField As List(Of UnitControlData)
    Private unitFuelDataField As List(Of UnitFuelData)
    Private monitoringMethodDataField As List(Of MonitoringMethodData)
    Private supplementalMATSMonitoringMethodDataField As List(Of SupplementalMATSMonitoringMethodData)
    Private monitoringFormulaDataField As List(Of MonitoringFormulaData)
    Private monitoringDefaultDataField As List(Of MonitoringDefaultData)
    Private monitoringSpanDataField As List(Of MonitoringSpanData)
    Private rectangularDuctWAFDataField As List(Of RectangularDuctWAFData)
    Private monitoringLoadDataField As List(Of MonitoringLoadData)
    Private componentDataField As List(Of ComponentData)
    Private monitoringSystemDataField As List(Of MonitoringSystemData)
    Private monitoringQualificationDataField As List(Of MonitoringQualificationData)

    'What start date to use when looking for qualifying IN path parent unit for this unit benchmark hours
    <System.NonSerialized()>
    Protected mMDPStartDates As New MDPStartDates

    ''' <summary>
    ''' The dictionary is not written to the XML. The field is private, and its only public access,
    ''' CustomConfiguredItems_, is marked XmlIgnore.
    ''' </summary>
    Private mConfiguredItems As New Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data)

    ''' <summary>
    ''' NonSerialized keeps the identifier out of binary serialization. XmlSerializer skips it
    ''' anyway because the field is not public.
    ''' </summary>
    <System.NonSerialized()>
    Protected mUnitID As String

    ''' <summary>
    ''' This property has no XmlElement attribute, so it is read and written as an element named
    ''' after the property, NonLoadBasedIndicator.
    ''' </summary>
    Public Property NonLoadBasedIndicator() As IndicatorType
        Get
            Return Me.nonLoadBasedIndicatorField
        End Get
        Set(ByVal value As IndicatorType)
            Me.nonLoadBasedIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' With no wrapper element, XmlElement makes each list item a repeated
    ''' MonitoringLocationAttribData element directly under the unit element. The same layout
    ''' applies to every list property below.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("MonitoringLocationAttribData")>
    Public Property MonitoringLocationAttribData() As List(Of MonitoringLocationAttribData)
        Get
            Return Me.monitoringLocationAttribDataField
        End Get
        Set(ByVal value As List(Of MonitoringLocationAttribData))
            Me.monitoringLocationAttribDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here makes GetUnitCapacity_ and GetUnitCapacityDPAForQuarter_ throw when
    ''' they loop over the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("UnitCapacityData")>
    Public Property UnitCapacityData() As List(Of UnitCapacityData)
        Get
            Return Me.unitCapacityDataField
        End Get
        Set(ByVal value As List(Of UnitCapacityData))
            Me.unitCapacityDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here makes the HasAddOnNOxControls_ and HasAddOnSO2Controls_ overloads
    ''' throw when they loop over the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("UnitControlData")>
    Public Property UnitControlData() As List(Of UnitControlData)
        Get
            Return Me.unitControlDataField
        End Get
        Set(ByVal value As List(Of UnitControlData))
            Me.unitControlDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing here makes FindFuel_ and IsNonGasOilFuelDefined_ throw when they loop over
    ''' the list.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("UnitFuelData")>
    Public Property UnitFuelData() As List(Of UnitFuelData)
        Get
            Return Me.unitFuelDataField
        End Get
        Set(ByVal value As List(Of UnitFuelData))
            Me.unitFuelDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringMethodData")>
    Public Property MonitoringMethodData() As List(Of MonitoringMethodData)
        Get
            Return Me.monitoringMethodDataField
        End Get
        Set(ByVal value As List(Of MonitoringMethodData))
            Me.monitoringMethodDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("SupplementalMATSMonitoringMethodData")>
    Public Property SupplementalMATSMonitoringMethodData() As List(Of SupplementalMATSMonitoringMethodData)
        Get
            Return Me.supplementalMATSMonitoringMethodDataField
        End Get
        Set(ByVal value As List(Of SupplementalMATSMonitoringMethodData))
            Me.supplementalMATSMonitoringMethodDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringFormulaData")>
    Public Property MonitoringFormulaData() As List(Of MonitoringFormulaData)
        Get
            Return Me.monitoringFormulaDataField
        End Get
        Set(ByVal value As List(Of MonitoringFormulaData))
            Me.monitoringFormulaDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringDefaultData")>
    Public Property MonitoringDefaultData() As List(Of MonitoringDefaultData)
        Get
            Return Me.monitoringDefaultDataField
        End Get
        Set(ByVal value As List(Of MonitoringDefaultData))
            Me.monitoringDefaultDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringSpanData")>
    Public Property MonitoringSpanData() As List(Of MonitoringSpanData)
        Get
            Return Me.monitoringSpanDataField
        End Get
        Set(ByVal value As List(Of MonitoringSpanData))
            Me.monitoringSpanDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("RectangularDuctWAFData")>
    Public Property RectangularDuctWAFData() As List(Of RectangularDuctWAFData)
        Get
            Return Me.rectangularDuctWAFDataField
        End Get
        Set(ByVal value As List(Of RectangularDuctWAFData))
            Me.rectangularDuctWAFDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringLoadData")>
    Public Property MonitoringLoadData() As List(Of MonitoringLoadData)
        Get
            Return Me.monitoringLoadDataField
        End Get
        Set(ByVal value As List(Of MonitoringLoadData))
            Me.monitoringLoadDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("ComponentData")>
    Public Property ComponentData() As List(Of ComponentData)
        Get
            Return Me.componentDataField
        End Get
        Set(ByVal value As List(Of ComponentData))
            Me.componentDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringSystemData")>
    Public Property MonitoringSystemData() As List(Of MonitoringSystemData)
        Get
            Return Me.monitoringSystemDataField
        End Get
        Set(ByVal value As List(Of MonitoringSystemData))
            Me.monitoringSystemDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement("MonitoringQualificationData")>
    Public Property MonitoringQualificationData() As List(Of MonitoringQualificationData)
        Get
            Return Me.monitoringQualificationDataField
        End Get
        Set(ByVal value As List(Of MonitoringQualificationData))
            Me.monitoringQualificationDataField = value
        End Set
    End Property

    ''' <summary>
    ''' Every list starts empty. An XML plan with no elements of a kind yields an empty list, and
    ''' the For Each loops in this class then return False or Nothing instead of failing on Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.monitoringLocationAttribDataField = New List(Of MonitoringLocationAttribData)()
        Me.unitCapacityDataField = New List(Of UnitCapacityData)()
        Me.unitControlDataField = New List(Of UnitControlData)()
        Me.unitFuelDataField = New List(Of UnitFuelData)()
        Me.monitoringMethodDataField = New List(Of MonitoringMethodData)()
        Me.supplementalMATSMonitoringMethodDataField = New List(Of SupplementalMATSMonitoringMethodData)()
        Me.monitoringFormulaDataField = New List(Of MonitoringFormulaData)()
        Me.monitoringDefaultDataField = New List(Of MonitoringDefaultData)()
        Me.monitoringSpanDataField = New List(Of MonitoringSpanData)()
        Me.rectangularDuctWAFDataField = New List(Of RectangularDuctWAFData)()
        Me.monitoringLoadDataField = New List(Of MonitoringLoadData)()
        Me.componentDataField = New List(Of ComponentData)()
        Me.monitoringSystemDataField = New List(Of MonitoringSystemData)()
        Me.monitoringQualificationDataField = New List(Of MonitoringQualificationData)()
    End Sub

    'This routine is called within the MonitoringPlanDocument Read_Stream() routine after reading the main plan and 
    'all of its referenced plans.  It configures internal data items not serialized within the XML file.
    ' -- Note that the unitID will be the fileindex of the unit within the MonitoringPlanData with which it is 
    'associated.  For non-bogus units, this will be the first character of the unitID attribute.  For bogus
    'units, it will be the bogus unit identifier.  For example, if the unit "1" in PlantCode = 10, then the
    'unitID will be set to "1" in this call.  Then when the UnitID_() routine is called, it will properly return "10-1".
    'However, if UnitID_() is called for a bogus unit, since the look-up field starts with the charcters "BOGUS", you
    'will get back the look-up field for this "unit".
    Protected Friend Overloads Sub PostConstructorFixup_(ByVal unitID As String)
        ' mUnitID is set only here and is not read from the XML. UnitID_ and ID_ return Nothing
        ' until this fixup has run.
        Me.mUnitID = unitID
    End Sub

    Public Function UnitID_() As String
        Return Me.mUnitID
    End Function

    ''' <summary>
    ''' Code written against IUnitStackPipe uses these two flags to tell a unit from a stack or
    ''' pipe. A unit always answers IsStackPipe_ False and IsUnit_ True.
    ''' </summary>
    Private Function IUnitStackPipe_IsStackPipe_() As Boolean Implements IUnitStackPipe.IsStackPipe_
        Return False
    End Function

    Private Function IUnitStackPipe_IsUnit_() As Boolean Implements IUnitStackPipe.IsUnit_
        Return True
    End Function

    Public Overloads Function FindFuel_(ByVal fuelCode As String, ByVal tstamp As Date) As UnitFuelData
        Try
            ' Any exception is turned into Nothing, whether it comes from converting an unknown
            ' fuel code string or from the search itself. Callers therefore cannot tell a bad code
            ' from a fuel that is not in use at tstamp.
            Return FindFuel_(FuelCodes.StringToUnitFuelCodeType(fuelCode), tstamp)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Return the Fuel data in use at the given Timestamp for this unit.
    ''' </summary>
    Public Overloads Function FindFuel_(ByVal fuelCode As UnitFuelCodeType, ByVal tstamp As Date) As UnitFuelData
        ' Dates are inclusive at both ends, and the first matching record in list order wins.
        ' Overlapping records with the same fuel code resolve to the one listed first. The result
        ' is Nothing when no record matches or the list is empty.
        For Each ufd As UnitFuelData In Me.UnitFuelData
            If ufd.FuelCode = fuelCode AndAlso tstamp >= ufd.BeginDate AndAlso tstamp <= ufd.EndDateHour_() Then
                Return ufd
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Determine if this unit has non-gas, non-oil fuel defined.
    ''' </summary>
    ''' <param name="tstamp">The timestamp to consider.</param>
    ''' <returns>The return value is True if non-gas, non-oil fuel codes are defined.</returns>
    Public Function IsNonGasOilFuelDefined_(ByVal tstamp As DateTime) As Boolean
        For Each fuelData As UnitFuelData In Me.UnitFuelData
            ' The enum value is turned back into its name string because the FuelCodes checks are
            ' called with the string form. An empty fuel list gives False.
            Dim fuelCode As String = fuelData.FuelCode.ToString()
            If Not (FuelCodes.IsGas(fuelCode) OrElse FuelCodes.IsOil(fuelCode)) AndAlso
                tstamp >= fuelData.BeginDate AndAlso tstamp <= fuelData.EndDateHour_() Then
                Return True
            End If
        Next

        Return False

    End Function

    'Return true if oil mass flow (FFO) is reported between begin and end times for the given
    'oil fuel code, for this unit.  This method also returns true if any FFO data is 
    'reported within the given timerange, that may also imply that a mass flow monitoring
    'method code was in effect, even though the monitoring method may not explicitly be
    'recorded within the XML.
    Public Function IsOilMassFlowReported_(ByVal oilFuelCode As String, ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsOilMassFlowReported_
        ' Like most queries below, this forwards Me as the IUnitStackPipe argument to
        ' UnitStackPipeSharedMethods and returns its answer unchanged.
        Return UnitStackPipeSharedMethods.IsOilMassFlowReported_(Me, oilFuelCode, beginTStamp, endTStamp)
    End Function

    ''' <summary>
    ''' Answers whether the unit data defines the presence
    ''' of a given type of component at a given time. This 
    ''' information is obtained by examining ComponentData
    ''' within the Unit's stack-pipes.  Note that if there are
    ''' multiple components of given type (e.g. multiple-ranged
    ''' carbon monoxide measurement analyzers, or two different
    ''' 02 diluent monitors (one for wet and one for dry) this 
    ''' method will return true if any one of the diluent monitors
    ''' are available at the given time.
    ''' </summary>
    ''' <param name="componentTypeCode"></param>
    ''' <returns></returns>
    Public Function IsComponentActive_(ByVal componentTypeCode As ComponentTypeCodeType,
                                  ByVal beginTStamp As Date, ByVal endTStamp As Date,
                                  Optional ByVal moistureBasis As BasisCodeType = BasisCodeType.novalue) As Boolean Implements IUnitStackPipe.IsComponentActive_
        ' When the caller gives no basis, moistureBasis defaults to BasisCodeType.novalue.
        Return UnitStackPipeSharedMethods.IsComponentActive_(Me, componentTypeCode, beginTStamp, endTStamp, moistureBasis)
    End Function


    ''' <summary>
    ''' Answers whether monitoring data defines the presence
    ''' of a given type of system.
    ''' 
    ''' Examples:
    ''' (1) IsMonitoringSystemDefined_(SystemTypeCodeType.SO2R, "ALL") 
    ''' might provide different results from
    ''' (2) IsMonitoringSystemDefined_(SystemTypeCodeType.SO2R, "COL").
    ''' </summary>
    ''' <param name="systemTypeCode"></param>
    ''' <param name="beginTStamp"></param>
    ''' <param name="endTStamp"></param>
    ''' <returns>True if the system is active during the given time interval.</returns>
    Public Function IsMonitoringSystemDefined_(ByVal systemTypeCode As SystemTypeCodeType, ByVal fuelCode As String,
                                             ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonitoringSystemDefined_

        Return UnitStackPipeSharedMethods.IsMonitoringSystemDefined_(Me, systemTypeCode, fuelCode, beginTStamp, endTStamp)
    End Function

    ''' <summary>
    ''' Given a component id, find and return the ComponentData
    ''' object associated with this ID for this unit. 
    ''' This method searches through all of the components 
    ''' associated with each stack pipe.  This method will
    ''' never return component data for a bogus unit.
    ''' </summary>
    Public Function FindComponent_(ByVal cid As String) As ComponentData Implements IUnitStackPipe.FindComponent_
        Return UnitStackPipeSharedMethods.FindComponent_(Me, cid)
    End Function


    ''' <summary>
    ''' Return the Component data for a given component type (where type is associated with
    ''' the ComponentTypeCodeType code).  Note that units will *always* define just one 
    ''' 02 or C02 component, either wet or dry, but never both.  That is, if a unit reports
    ''' an 02 component, then the component will reflect one of the two codes: O2 (for dry)
    ''' or H2O-O2 (for wet). In these two cases the basis may be specified if the componentTypeCode
    ''' is either O2_D or O2_W (for dry or wet basis), and CO2_D or CO2_W (dry or wet basis).
    '''  To obtain the component for a unit
    ''' without specifying a basis, specify the code O2 for wet basis, dry basis, or unknown basis
    ''' components.
    ''' </summary>
    Public Function FindComponent_(ByVal componentTypeCode As ComponentTypeCodeType, ByVal tstamp As DateTime) As ComponentData Implements IUnitStackPipe.FindComponent_
        Return UnitStackPipeSharedMethods.FindComponent_(Me, componentTypeCode, tstamp)
    End Function


    Public Function FindMonSystem_(ByVal mid As String) As MonitoringSystemData Implements IUnitStackPipe.FindMonSystem_
        Return UnitStackPipeSharedMethods.FindMonSystem_(Me, mid)
    End Function

    'Create and return a DPA containing the MonitoringSystemData objects associated with the given MIDs.
    'If a MID is not associated with a MonSys or if the MonSys is defined only in a stack or pipe plan,
    'then the DPA value for the corresponding MIDdoes not change.
    Public Function FindMonSystemsDPA_(ByVal MIDs As Lantarel.Common.General.DPA(Of String)) As Lantarel.Common.General.DPA(Of MonitoringSystemData) Implements IUnitStackPipe.FindMonSystemsDPA_
        Return UnitStackPipeSharedMethods.FindMonSystemsDPA_(Me, MIDs)
    End Function

    ''' <summary>
    ''' Returns the primary monitoring system of a given monitoring system type
    ''' in use at the given time. If a bypass system of the given type is currently
    ''' in bypass at the given time, then this method will return the bypass system. If
    ''' the system identified is a duct load, stack flow, or pressure based flow rate  
    ''' system that has a primary and additional systems, then this method will return the primary 
    ''' system.
    ''' </summary>
    ''' <param name="systype"></param>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    Public Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As DateTime) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryMonSystem_

        Return UnitStackPipeSharedMethods.FindPrimaryMonSystem_(Me, systype, tstamp)

    End Function



    ''' <summary>
    ''' Return the primary monitoring system for a given systype, fuel code, and dateTime.
    ''' </summary>
    ''' <param name="systype">The requested system type.</param>
    ''' <param name="tstamp">The timestamp for the request.</param>
    ''' <param name="fuelCode">The fuel code for the request.</param>
    ''' <returns>MonitoringSystemData object as defined in this UnitData.</returns>
    Public Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As DateTime, ByVal fuelCode As String) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryMonSystem_
        Return UnitStackPipeSharedMethods.FindPrimaryMonSystem_(Me, systype, tstamp, fuelCode)
    End Function

    ''' <summary>
    ''' Answers the question: is this unit's monitoring plan defining a bypass stack that 
    ''' is in use (as opposed to not being used)? This answer depends upon the time stamp
    ''' given.  If the bypass stack is defined as "not used" as of the time stamp
    ''' in the monitoring plan file, then this method will return false.  Conversely,
    ''' the method will return true only if the bypass stack defined is indeed active 
    ''' as of the given time-stamp date.
    ''' </summary>
    ''' <param name="systype"></param>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    Public Function FindPrimaryBypassMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As DateTime) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryBypassMonSystem_

        Return UnitStackPipeSharedMethods.FindPrimaryBypassMonSystem_(Me, systype, tstamp)

    End Function

    Public Function FindComponentsInMonSystem_(ByVal mid As String, ByVal tstamp As DateTime) As ComponentData() Implements IUnitStackPipe.FindComponentsInMonSystem_

        Return UnitStackPipeSharedMethods.FindComponentsInMonSystem_(Me, mid, tstamp)

    End Function


    Public Function FindComponentsInUse_(ByVal tstamp As DateTime, ByVal componentType As ComponentTypeCodeType) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstamp, componentType)

    End Function


    Public Function FindComponentsInUse_(ByVal tstampFirst As DateTime, ByVal tstampLast As DateTime, ByVal componentType As ComponentTypeCodeType) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstampFirst, tstampLast, componentType)

    End Function
    Public Function FindComponentsInUse_(ByVal tstamp As DateTime, ByVal componentType As ComponentTypeCodeType,
                                          ByVal findDryBasis As Boolean, ByVal findWetBasis As Boolean, ByVal findNonBasis As Boolean) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstamp, componentType, findDryBasis, findWetBasis, findNonBasis)

    End Function


    ''' <summary>
    ''' Given a span component type (e.g. NOX, HCL, SO2, etc.) and a timestamp,
    ''' return the Span Data in effect at that time. Null values are returned when
    ''' either the given span component type is not defined, at the given 
    ''' time.
    ''' </summary>
    Public Function FindSpan_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal spanScaleCode As SpanScaleCodeType, ByVal tstamp As DateTime) As MonitoringSpanData Implements IUnitStackPipe.FindSpan_

        Return UnitStackPipeSharedMethods.FindSpan_(Me, componentTypeCode, spanScaleCode, tstamp)

    End Function


    ''' <summary>
    ''' Given a parameter code, answer the possibility of span information matches.
    ''' </summary>
    Public Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType) As List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentTypeCode)

    End Function

    Public Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal tstamp As DateTime) As List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentTypeCode, tstamp)

    End Function

    ''' <summary>
    ''' The overloads taking a String search by component ID, while those taking a
    ''' SpanComponentTypeCodeType search by span component type.
    ''' </summary>
    Public Function FindSpans_(ByVal componentID As String) As List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentID)

    End Function

    Public Function FindSpans_(ByVal componentID As String, ByVal tstamp As DateTime) As List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentID, tstamp)

    End Function


    ''' <summary>
    ''' Answers the question whether monitor range data is defined
    ''' for this unit for the given parameter code, over the
    ''' given date/time range.
    ''' </summary>
    Public Function IsSpanDefined_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal spanScaleCode As SpanScaleCodeType, ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime, Optional ByVal lookForDefaultHighRange As Boolean = False) As Boolean Implements IUnitStackPipe.IsSpanDefined_
        Return UnitStackPipeSharedMethods.IsSpanDefined_(Me, componentTypeCode, spanScaleCode, firstTStamp, lastTStamp, lookForDefaultHighRange)
    End Function

    Public Function AreBothO2WetAndDryComponentsDefined_(ByVal tstamp As DateTime) As Boolean
        Return UnitStackPipeSharedMethods.AreBothO2WetAndDryComponentsDefined_(Me, tstamp)
    End Function


    ''' <summary>
    ''' These explicit interface members hand out the same list objects as the public properties.
    ''' Changes made through IUnitStackPipe show up on this unit, and the reverse.
    ''' </summary>
    Private Function IUnitStackPipe_ComponentData() As List(Of ComponentData) Implements IUnitStackPipe.ComponentData
        Return Me.ComponentData
    End Function

    ''' <summary>
    ''' ID_ is the identifier from UnitID_, so it is Nothing until PostConstructorFixup_ has set it.
    ''' </summary>
    Public Function ID_() As String Implements IUnitStackPipe.ID_
        Return Me.UnitID_()
    End Function

    Private Function IUnitStackPipe_MonitoringDefaultData() As List(Of MonitoringDefaultData) Implements IUnitStackPipe.MonitoringDefaultData
        Return Me.MonitoringDefaultData
    End Function

    Private Function IUnitStackPipe_MonitoringFormulaData() As List(Of MonitoringFormulaData) Implements IUnitStackPipe.MonitoringFormulaData
        Return Me.MonitoringFormulaData
    End Function

    Private Function IUnitStackPipe_MonitoringLoadData() As List(Of MonitoringLoadData) Implements IUnitStackPipe.MonitoringLoadData
        Return Me.MonitoringLoadData
    End Function

    Private Function IUnitStackPipe_MonitoringLocationAttribData() As List(Of MonitoringLocationAttribData) Implements IUnitStackPipe.MonitoringLocationAttribData
        Return Me.MonitoringLocationAttribData
    End Function

    Private Function IUnitStackPipe_MonitoringMethodData() As List(Of MonitoringMethodData) Implements IUnitStackPipe.MonitoringMethodData
        Return Me.MonitoringMethodData
    End Function

    Private Function IUnitStackPipe_MonitoringQualificationData() As List(Of MonitoringQualificationData) Implements IUnitStackPipe.MonitoringQualificationData
        Return Me.MonitoringQualificationData
    End Function

    Private Function IUnitStackPipe_MonitoringSpanData() As List(Of MonitoringSpanData) Implements IUnitStackPipe.MonitoringSpanData
        Return Me.MonitoringSpanData
    End Function

    Private Function IUnitStackPipe_MonitoringSystemData() As List(Of MonitoringSystemData) Implements IUnitStackPipe.MonitoringSystemData
        Return Me.MonitoringSystemData
    End Function

    Private Function IUnitStackPipe_RectangularDuctWAFData() As List(Of RectangularDuctWAFData) Implements IUnitStackPipe.RectangularDuctWAFData
        Return Me.RectangularDuctWAFData
    End Function

    ''' <summary>
    ''' Answer whether the monitoring plan reflects a load-based 
    ''' unit or NOT. 
    ''' </summary>
    Public Function IsLoadBased_() As Boolean Implements IUnitStackPipe.IsLoadBased_
        ' Only IndicatorType.Value1 marks a unit as non-load-based. Every other indicator value
        ' counts as load-based.
        Return (Me.NonLoadBasedIndicator <> IndicatorType.Value1)
    End Function
    Public Function IsNonLoadBasedUnit_() As Boolean
        ' This is always the exact opposite of IsLoadBased_.
        Return Not Me.IsLoadBased_()
    End Function

    ''' <summary>
    ''' Convenience function for answering the question: 
    ''' is a given formula defined for some (aka, any) parameter code within the 
    ''' given category at a given time.
    ''' </summary>
    Public Overloads Function IsFormulaDefined_(ByVal category As FormulaCategory, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, category, tstamp)

    End Function
    ''' <summary>
    ''' Convenience function for answering the question: 
    ''' is a given formula defined for some (aka, any) parameter code within the 
    ''' given category at any time within the given time range.
    ''' </summary>
    Public Overloads Function IsFormulaDefined_(ByVal category As FormulaCategory, ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, category, firstTStamp, lastTStamp)

    End Function


    ''' <summary>
    ''' Answer the question: is a given formula defined at a
    ''' given time for *any* parameter code. Think of this as
    ''' checking something like this: is there a formula with formula id
    ''' of "CEMS_O2_FIELD"? NOTE that more than one formula ID can have the
    ''' same formula code so be careful when using this routine.
    ''' </summary>
    ''' <param name="equationCode"></param>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    Public Overloads Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, tstamp)

    End Function


    ''' <summary>
    ''' Answer the question: is a given formula defined at any time within
    ''' the given time-range for *any* parameter code. Think of this as
    ''' checking something like this: is there a formula with formula id
    ''' of "CEMS_O2_FIELD"? NOTE that more than one formula ID can have the
    ''' same formula code so be careful when using this routine.
    ''' </summary>
    ''' <param name="equationCode"></param>
    ''' <returns></returns>
    Public Overloads Function IsFormulaDefined_(ByVal equationCode As EquationCodeType,
                                                ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, beginTStamp, endTStamp)

    End Function


    ''' <summary>
    ''' Answer the question: is a given formula defined at a
    ''' given time for *a given* parameter code. Think of this as
    ''' checking something like this: is there a formula with 
    ''' formula code = DB (e.g. diluent cap and stack exhaust),
    ''' and parameter code = O2ConcAdjusted (non-corrected O2 CEMS concentrations.)
    ''' </summary>
    ''' <param name="equationCode"></param>
    ''' <param name="tstamp"></param>
    ''' <returns></returns>
    Public Overloads Function IsFormulaDefined_(ByVal equationCode As EquationCodeType,
                                                       ByVal parameterCode As FormulaParameterCodeType, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, parameterCode, tstamp)

    End Function

    ''' <summary>
    ''' Answer the question: is a given formula defined during any part of
    ''' a given time-range for a given parameter code. Think of this as
    ''' checking something like this: is there a formula with 
    ''' formula code = DB (e.g. diluent cap and stack exhaust),
    ''' and parameter code = O2ConcAdjusted (non-corrected O2 CEMS concentrations.)
    ''' </summary>
    ''' <param name="equationCode"></param>
    ''' <returns></returns>
    Public Overloads Function IsFormulaDefined_(ByVal equationCode As EquationCodeType,
                                                       ByVal parameterCode As FormulaParameterCodeType,
                                                       ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, parameterCode, beginTStamp, endTStamp)

    End Function


    Public Overloads Function FindFormula_(ByVal formulaID As String) As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, formulaID)

    End Function

    ''' <summary>
    ''' Find the formula of a given equation code type, if any, current
    ''' for this point in time.  NOTE: this routine may not produce deterministic results
    ''' for given data.  This routine should only be used to find out wheter a given
    ''' equation code is used at all within the unit, but should not 
    ''' be used (alone) to test whether a given particular formula is used.
    ''' </summary>
    Public Overloads Function FindFormula_(ByVal equationCode As EquationCodeType, ByVal tstamp As DateTime) As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, equationCode, tstamp)

    End Function
    ''' <summary>
    ''' Find the formula of a given equation code type and parameter code, if any, current
    ''' for this point in time.  NOTE: this routine may not produce deterministic results
    ''' for given data.  This routine should only be used to find out wheter a given
    ''' equation is used at all within the unit, but should not 
    ''' be used (alone) to test whether a given particular formula is actively used.
    ''' </summary>
    Public Overloads Function FindFormula_(ByVal equationCode As EquationCodeType, ByVal parameterCode As FormulaParameterCodeType, ByVal tstamp As DateTime) As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, equationCode, parameterCode, tstamp)

    End Function

    Public Function GetCO2Usage_(ByVal tstamp As DateTime) As CO2ConcUsage Implements IUnitStackPipe.GetCO2Usage_

        Return UnitStackPipeSharedMethods.GetCO2Usage_(Me, tstamp)
    End Function

    Public Function GetCO2Usage_(ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As CO2ConcUsage Implements IUnitStackPipe.GetCO2Usage_

        Return UnitStackPipeSharedMethods.GetCO2Usage_(Me, firstTStamp, lastTStamp)
    End Function

    Public Function GetO2Usage_(ByVal tstamp As DateTime) As O2ConcUsage Implements IUnitStackPipe.GetO2Usage_

        Return UnitStackPipeSharedMethods.GetO2Usage_(Me, tstamp)
    End Function

    Public Function GetO2Usage_(ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As O2ConcUsage Implements IUnitStackPipe.GetO2Usage_

        Return UnitStackPipeSharedMethods.GetO2Usage_(Me, firstTStamp, lastTStamp)
    End Function

    'Called as part of the initial setup of the Monitoring Plan document.  Return the MDPStartDates
    'object for this unit or Stack/Pipe.  This method is part of a series of steps by which the 
    'details monitoring objects (that rest within the XML Monitoring Plan document) are given a 
    'chance to configure any internal information they may need after the document is parsed and opened.
    '
    ' NOTE that currently, this routine is ONLY used by the UnitData class to find out the first
    ' accepted certification event date for the unit from within the benchmark and/or parent IN plan.
    ' Note that stack/pipe plans do not have MDP start values.
    Public Function MDPStartDates_() As MDPStartDates Implements IUnitStackPipe.MDPStartDates_
        ' This returns the object held in mMDPStartDates, not a copy, so changes a caller makes to
        ' it are seen by this unit. The value is not read from the XML.
        Return Me.mMDPStartDates
    End Function

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property CustomConfiguredItems_() As Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data) Implements IUnitStackPipe.CustomConfiguredItems_
        Get
            ' This returns the live dictionary rather than a copy, so entries a caller adds or
            ' removes change this unit's configuration.
            Return Me.mConfiguredItems
        End Get
    End Property
    ''' <summary>
    ''' Determine whether the given monitor defines a given fuel needed to be monitored by the ADSYS. 
    ''' This implemented as a thin wrapper for another, overloaded method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsADUsedForFuel_(ByVal fuelCode As String, ByVal tstamp As Date) As Boolean Implements IUnitStackPipe.IsADUsedForFuel_
        Return UnitStackPipeSharedMethods.IsADUsedForFuel(Me, fuelCode, tstamp)
    End Function
    ''' <summary>
    ''' Determine whether a given fuel code is listed as a fule for ignition
    ''' at a given point of time.
    ''' This implemented as a thin wrapper for another, overloaded method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsFuelForIgnitionOnly_(ByVal fuelCode As String, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFuelForIgnitionOnly_

        Return UnitStackPipeSharedMethods.IsFuelForIgnitionOnly(Me, fuelCode, tstamp)

    End Function

    ''' <summary>
    ''' Answer whether this unit's monitoring plan (or any of its referenced plan) define 
    ''' any add or retrofit controls used for the given modeling parameter at the given 
    ''' time.
    ''' </summary>
    ''' <param name="tstamp"></param>
    Public Function HasAddOnNOxControls_(ByVal tstamp As DateTime) As Boolean

        Dim retval As Boolean = False

        For Each control As UnitControlData In Me.UnitControlData
            ' Only NOx controls with one of the six control codes below count. A NOx control with
            ' any other code never makes this True, whatever its dates.
            If control.ParameterCode = UnitControlParameterCodeType.NOX Then
                'Use workaround until OptimizationDate constraint is rendered obselete (i.e. after 2014.)
                If control.ControlCode = ControlCodeType.DLNB OrElse
                    control.ControlCode = ControlCodeType.H2O OrElse
                    control.ControlCode = ControlCodeType.NH3 OrElse
                    control.ControlCode = ControlCodeType.SCR OrElse
                    control.ControlCode = ControlCodeType.SNCR OrElse
                    control.ControlCode = ControlCodeType.STM Then

                    ' Both ends are inclusive, so a tstamp equal to OptimizationDate_ or
                    ' RetireDate_ counts as covered. The loop stops at the first match and gives
                    ' False when no control qualifies or the list is empty.
                    If tstamp >= control.OptimizationDate_() AndAlso
                        tstamp <= control.RetireDate_() Then
                        Return True
                    End If
                End If
            End If
        Next

        Return retval
    End Function
    'Answer whether this unit's monitoring plan (or any of its reference plans) define 
    'any add or retrofit controls used for the given modeling parameter over any part of 
    'the given time-range.
    Public Function HasAddOnNOxControls_(ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean

        Dim retval As Boolean = False

        For Each control As UnitControlData In Me.UnitControlData
            ' The code filter is the same as in the point-in-time overload: only these six NOx
            ' control codes count toward the range answer.
            If control.ParameterCode = UnitControlParameterCodeType.NOX Then
                'Use workaround until OptimizationDate constraint is rendered obselete (i.e. after 2014.)
                If control.ControlCode = ControlCodeType.DLNB OrElse
                    control.ControlCode = ControlCodeType.H2O OrElse
                    control.ControlCode = ControlCodeType.NH3 OrElse
                    control.ControlCode = ControlCodeType.SCR OrElse
                    control.ControlCode = ControlCodeType.SNCR OrElse
                    control.ControlCode = ControlCodeType.STM Then

                    ' When OptimizationDate_ is not after RetireDate_, this test reduces to the
                    ' usual overlap check: RetireDate_ >= firstTStamp and OptimizationDate_ <=
                    ' lastTStamp. For example, a control active 1 June to 31 December of one year
                    ' fails for the range 1 to 31 January of that year, because neither date is on
                    ' or before 31 January. It passes for 1 to 31 July.
                    If (control.OptimizationDate_() >= firstTStamp OrElse control.RetireDate_() >= firstTStamp) AndAlso
                        (control.OptimizationDate_() <= lastTStamp OrElse control.RetireDate_() <= lastTStamp) Then

                        Return True
                    End If
                End If
            End If
        Next

        Return retval
    End Function

    Public Function HasAddOnSO2Controls_(ByVal tstamp As DateTime) As Boolean

        Dim retval As Boolean = False

        For Each control As UnitControlData In Me.UnitControlData
            If control.ParameterCode = UnitControlParameterCodeType.SO2 Then
                ' Every SO2 control counts regardless of its control code. The window is inclusive
                ' at both ends, and an empty control list gives False.
                If tstamp >= control.OptimizationDate_() AndAlso
                    tstamp <= control.RetireDate_() Then
                    Return True
                End If
            End If
        Next

        Return retval
    End Function

    'Answer whether this unit's monitoring plan (or any of its reference plans) define 
    'any add or retrofit controls used for the given modeling parameter over any part of
    'the given time-range.
    Public Function HasAddOnSO2Controls_(ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean

        Dim retval As Boolean = False

        For Each control As UnitControlData In Me.UnitControlData
            If control.ParameterCode = UnitControlParameterCodeType.SO2 Then
                ' This is the same overlap test as the NOx range overload, split into two nested
                ' conditions. Unlike that overload, any SO2 control counts here, whatever its
                ' control code.
                If control.OptimizationDate_() >= firstTStamp OrElse control.RetireDate_() >= firstTStamp Then
                    If control.OptimizationDate_() <= lastTStamp OrElse control.RetireDate_() <= lastTStamp Then
                        Return True
                    End If
                End If
            End If
        Next

        Return retval
    End Function

    Public Function GetMonitoringSystemFuelFlowDataDPAForQuarter(ByVal fuelCode As String, ByVal anyDateInQtr As DateTime _
    ) As Lantarel.Common.General.DPA(Of MonitoringSystemFuelFlowData) Implements IUnitStackPipe.GetMonitoringSystemFuelFlowDataDPAForQuarter

        ' fuelCode is forwarded unconverted, as a string.
        Return UnitStackPipeSharedMethods.GetMonitoringSystemFuelFlowDataDPAForQuarter(Me, fuelCode, anyDateInQtr)

    End Function


    Public Function IsMonMethodDefined_(ByVal category As MonMethodCategory, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, category, tstamp)

    End Function

    Public Function IsMonMethodDefined_(ByVal category As MonMethodCategory, ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, category, firstTStamp, lastTStamp)

    End Function

    Public Function IsMonMethodDefined_(ByVal paramCode As MethodParameterCodeType, ByVal methodCode As MethodCodeType, ByVal firstTStamp As DateTime, ByVal lastTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, paramCode, methodCode, firstTStamp, lastTStamp)

    End Function

    Public Function GetMonitoringDefault_(ByVal tstamp As DateTime, ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String _
                    , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
                    , ByVal operatingConditionCode As System.Nullable(Of OperatingConditionCodeType)) As MonitoringDefaultData Implements IUnitStackPipe.GetMonitoringDefault_

        ' fuelCode goes through as a string here, while the quarter overload and the defined
        ' checks convert it to a fuel code type first.
        Return UnitStackPipeSharedMethods.GetMonitoringDefault_(Me, tstamp, parameterCode, fuelCode, purposeCode, operatingConditionCode)

    End Function
    Public Function GetMonitoringDefaultDPAForQuarter_(ByVal anyDateInQtr As DateTime, ByVal parameterCode As DefaultParameterCodeType _
                            , ByVal fuelCode As String _
                            , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
                            , ByVal operatingConditionCode As System.Nullable(Of OperatingConditionCodeType)) As Lantarel.Common.General.DPA(Of MonitoringDefaultData) Implements IUnitStackPipe.GetMonitoringDefaultDPAForQuarter_

        ' The fuel code string is converted with StringToFuelCodeType, a different conversion from
        ' the StringToUnitFuelCodeType used by FindFuel_. Nothing here catches a failure of that
        ' conversion.
        Return UnitStackPipeSharedMethods.GetMonitoringDefaultDPAForQuarter_(Me, anyDateInQtr, parameterCode, FuelCodes.StringToFuelCodeType(fuelCode), purposeCode, operatingConditionCode)
    End Function

    Public Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String _
         , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
         , ByVal operatingConditionCode As System.Nullable(Of OperatingConditionCodeType) _
         , ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonitoringDefaultDefined_

        ' One timestamp is passed as both begin and end, which turns the point query into a range
        ' query covering a single instant.
        Return UnitStackPipeSharedMethods.IsMonitoringDefaultDefined_(Me, parameterCode, FuelCodes.StringToFuelCodeType(fuelCode), purposeCode, operatingConditionCode, tstamp, tstamp)

    End Function

    Public Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String _
         , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
         , ByVal operatingConditionCode As System.Nullable(Of OperatingConditionCodeType) _
         , ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsMonitoringDefaultDefined_

        ' Fuel code is used as a qualifier for the default.  Most defaults do not require a fuel code, but
        ' when they do, adding fuel code as an optional qualifier is useful in cases where it is known.  
        ' Besides for the parameter code DEFAULT_CODE, most other default parameter codes (such as HF, IE ...) 
        ' specify a data value, but some others (such as MD, DA ..) only specify whether a given default 
        ' code value is applicable.  
        '
        ' An example:  if called with parameter code DEFAULT_CODE, fuel code NG, purpose code SB and op condition code MAXO2
        '         the method would return true if the plan defines a default with tags for CH4, ID and VALUES 
        '         such that CH4 = Y, ID = NG-MAXO2-SB and VALUES = A

        Return UnitStackPipeSharedMethods.IsMonitoringDefaultDefined_(Me, parameterCode, FuelCodes.StringToFuelCodeType(fuelCode), purposeCode, operatingConditionCode, beginTStamp, endTStamp)

    End Function


    Public Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As DateTime _
                , ByVal componentType As ComponentTypeCodeType, ByVal scaleCode As SpanScaleCodeType) As Lantarel.Common.General.DPA(Of MonitoringSpanData) Implements IUnitStackPipe.GetMonitoringSpanDPAForQuarter_

        ' This overload and the next differ only in the enum type of the second argument:
        ' ComponentTypeCodeType here, SpanComponentTypeCodeType in the next. The argument's
        ' declared type decides which one runs.
        Return UnitStackPipeSharedMethods.GetMonitoringSpanDPAForQuarter_(Me, anyDateInQtr, componentType, scaleCode)

    End Function
    Public Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As DateTime _
                , ByVal parameterCode As SpanComponentTypeCodeType, ByVal scaleCode As SpanScaleCodeType) As Lantarel.Common.General.DPA(Of MonitoringSpanData) Implements IUnitStackPipe.GetMonitoringSpanDPAForQuarter_

        Return UnitStackPipeSharedMethods.GetMonitoringSpanDPAForQuarter_(Me, anyDateInQtr, parameterCode, scaleCode)

    End Function


    Public Function FindMonitorLoad_(ByVal tstamp As DateTime) As MonitoringLoadData Implements IUnitStackPipe.FindMonitorLoad_

        Return UnitStackPipeSharedMethods.FindMonitorLoad_(Me, tstamp)

    End Function


    Public Function GetMonitoringLoadDPAForQuarter_(ByVal anyDateInQtr As DateTime _
                    ) As Lantarel.Common.General.DPA(Of MonitoringLoadData) Implements IUnitStackPipe.GetMonitoringLoadDPAForQuarter_

        Return UnitStackPipeSharedMethods.GetMonitoringLoadDPAForQuarter_(Me, anyDateInQtr)

    End Function

    Public Function GetUnitCapacity_(ByVal tstamp As DateTime) As UnitCapacityData
        For Each ucd As UnitCapacityData In Me.UnitCapacityData
            ' Dates are inclusive at both ends, and the first capacity record in list order that
            ' covers tstamp is returned, so overlapping records resolve to the one listed first.
            ' The result is Nothing when none covers tstamp or the list is empty.
            If ucd.BeginDate <= tstamp AndAlso
                    ucd.EndDateHour_() >= tstamp Then
                Return ucd
            End If
        Next
        Return Nothing
    End Function

    Public Function GetUnitCapacityDPAForQuarter_(ByVal anyDateInQtr As DateTime _
                ) As Lantarel.Common.General.DPA(Of UnitCapacityData)

        Dim beginTStamp As DateTime = Lantarel.Common.General.CalendarRoutines.GetFirstDateInQuarter(anyDateInQtr)
        ' The quarter end is derived from the computed quarter start, not from anyDateInQtr. Both
        ' bounds therefore come from the same quarter, whatever day of it the caller passes.
        Dim endTStamp As DateTime = Lantarel.Common.General.CalendarRoutines.GetLastDateTimeInQuarter(beginTStamp)

        ' The DPA starts at the quarter start with Nothing as its initial value.
        Dim retval As New Lantarel.Common.General.DPA(Of UnitCapacityData)("[BXMP-0010]", beginTStamp, Nothing)

        For Each ucd As UnitCapacityData In Me.UnitCapacityData
            ' A record overlaps the quarter when it starts on or before the quarter end and ends
            ' on or after the quarter start. A record ending exactly at beginTStamp still counts.
            If ucd.BeginDate <= endTStamp AndAlso
                    ucd.EndDateHour_() >= beginTStamp Then
                ' Each overlapping record is written over its own full BeginDate to EndDateHour_
                ' span, not clipped to the quarter here. Records are applied in list order.
                retval.SetValues(ucd.BeginDate, ucd.EndDateHour_(), ucd, False)
            End If
        Next

        Return retval

    End Function

    Public Function DoesMonSystemTypeUseComponentType_(ByVal anyDateInQtr As DateTime _
            , ByVal monSysType As SystemTypeCodeType, ByVal monSysFilter As MonSysFilter _
            , ByVal componentType As ComponentTypeCodeType _
            , ByVal componentBasis As System.Nullable(Of BasisCodeType) _
                ) As Boolean Implements IUnitStackPipe.DoesMonSystemTypeUseComponentType_

        Return UnitStackPipeSharedMethods.DoesMonSystemTypeUseComponentType_(Me, anyDateInQtr, monSysType, monSysFilter, componentType, componentBasis)

    End Function

    Public Function GetFuelsInMonitorDefaultData_(ByVal parameterCode As Lantarel.Breeze.XmlMonPlan.DefaultParameterCodeType _
                , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
                , ByVal opConditionCode As System.Nullable(Of OperatingConditionCodeType) _
                ) As List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, parameterCode, purposeCode, opConditionCode)

    End Function
    Public Function GetFuelsInMonitorDefaultData_(ByVal tstamp As DateTime _
                    , ByVal parameterCode As Lantarel.Breeze.XmlMonPlan.DefaultParameterCodeType _
                    , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
                    , ByVal opConditionCode As System.Nullable(Of OperatingConditionCodeType) _
                    ) As List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, tstamp, parameterCode, purposeCode, opConditionCode)

    End Function
    Public Function GetFuelsInMonitorDefaultData_(ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime _
                    , ByVal parameterCode As Lantarel.Breeze.XmlMonPlan.DefaultParameterCodeType _
                    , ByVal purposeCode As System.Nullable(Of DefaultPurposeCodeType) _
                    , ByVal opConditionCode As System.Nullable(Of OperatingConditionCodeType) _
                    ) As List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, beginTStamp, endTStamp, parameterCode, purposeCode, opConditionCode)

    End Function

    Public Function IsNonGasOilFuelMissingDataDefaultDefined_(ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean Implements IUnitStackPipe.IsNonGasOilFuelMissingDataDefaultDefined_
        Return UnitStackPipeSharedMethods.IsNonGasOilFuelMissingDataDefaultDefined_(Me, beginTStamp, endTStamp)
    End Function
End Class
