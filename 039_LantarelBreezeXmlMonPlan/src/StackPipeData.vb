Option Strict On
Option Explicit On

Imports C = Lantarel.Common.General
Imports Lantarel.Common.Extensions
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.General.ProgressionUtils
Imports System.ComponentModel
Imports System.Xml.Serialization


''' <summary>
''' Holds one stack or pipe's monitoring plan records and answers questions about the plan. Nearly
''' every query passes Me to UnitStackPipeSharedMethods, so the search rules live there and a change
''' in behaviour belongs there. The stack/pipe ID is not part of the XML and has to be supplied
''' through PostConstructorFixup_.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class StackPipeData
    Implements IUnitStackPipe

    Private activeDateField As Date

    Private retireDateField As String

    ''' <summary>
    ''' Each list property carries XmlElement with the item name, so items appear as repeated
    ''' sibling elements with no wrapper element. Every list is created in New, so a plan with no
    ''' records of a kind reads back as an empty list rather than Nothing. Assigning Nothing through
    ''' a setter removes that guarantee for every query below.
    ''' </summary>
    Private monitoringLocationAttribDataField As System.Collections.Generic.List(Of MonitoringLocationAttribData)

    Private monitoringMethodDataField As System.Collections.Generic.List(Of MonitoringMethodData)

    Private supplementalMATSMonitoringMethodDataField As System.Collections.Generic.List(Of SupplementalMATSMonitoringMethodData)

    Private monitoringFormulaDataField As System.Collections.Generic.List(Of MonitoringFormulaData)

    Private monitoringDefaultDataField As System.Collections.Generic.List(Of MonitoringDefaultData)

    Private monitoringSpanDataField As System.Collections.Generic.List(Of MonitoringSpanData)

    Private rectangularDuctWAFDataField As System.Collections.Generic.List(Of RectangularDuctWAFData)

    Private monitoringLoadDataField As System.Collections.Generic.List(Of MonitoringLoadData)

    Private componentDataField As System.Collections.Generic.List(Of ComponentData)

    Private monitoringSystemDataField As System.Collections.Generic.List(Of MonitoringSystemData)

    Private monitoringQualificationDataField As System.Collections.Generic.List(Of MonitoringQualificationData)

    ''' <summary>
    ''' NonSerialized affects only binary serialization; XmlSerializer skips this field anyway
    ''' because it is not public. Binary deserialization does not run New, so after it this field is
    ''' Nothing.
    ''' </summary>
    <NonSerialized()> _
    Protected mMDPStartDates As MDPStartDates

    ''' <summary>
    ''' Not marked NonSerialized, so binary serialization carries this dictionary. XML does not,
    ''' because it is private and exposed only through an XmlIgnore property.
    ''' </summary>
    Private mConfiguredItems As System.Collections.Generic.Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data)

    <System.Xml.Serialization.XmlElementAttribute(DataType:="date")> _
    Public Property ActiveDate() As Date
        Get
            Return Me.activeDateField
        End Get
        Set(ByVal value As Date)
            Me.activeDateField = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text so the element can be absent. With IsNullable:=False, a Nothing value omits it
    ''' instead of writing xsi:nil.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property RetireDate() As String
        Get
            Return Me.retireDateField
        End Get
        Set(ByVal value As String)
            Me.retireDateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringLocationAttribData")> _
    Public Property MonitoringLocationAttribData() As System.Collections.Generic.List(Of MonitoringLocationAttribData)
        Get
            Return Me.monitoringLocationAttribDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringLocationAttribData))
            Me.monitoringLocationAttribDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringMethodData")> _
    Public Property MonitoringMethodData() As System.Collections.Generic.List(Of MonitoringMethodData)
        Get
            Return Me.monitoringMethodDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringMethodData))
            Me.monitoringMethodDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("SupplementalMATSMonitoringMethodData")> _
    Public Property SupplementalMATSMonitoringMethodData() As System.Collections.Generic.List(Of SupplementalMATSMonitoringMethodData)
        Get
            Return Me.supplementalMATSMonitoringMethodDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of SupplementalMATSMonitoringMethodData))
            Me.supplementalMATSMonitoringMethodDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringFormulaData")> _
    Public Property MonitoringFormulaData() As System.Collections.Generic.List(Of MonitoringFormulaData)
        Get
            Return Me.monitoringFormulaDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringFormulaData))
            Me.monitoringFormulaDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringDefaultData")> _
    Public Property MonitoringDefaultData() As System.Collections.Generic.List(Of MonitoringDefaultData)
        Get
            Return Me.monitoringDefaultDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringDefaultData))
            Me.monitoringDefaultDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringSpanData")> _
    Public Property MonitoringSpanData() As System.Collections.Generic.List(Of MonitoringSpanData)
        Get
            Return Me.monitoringSpanDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringSpanData))
            Me.monitoringSpanDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("RectangularDuctWAFData")> _
    Public Property RectangularDuctWAFData() As System.Collections.Generic.List(Of RectangularDuctWAFData)
        Get
            Return Me.rectangularDuctWAFDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of RectangularDuctWAFData))
            Me.rectangularDuctWAFDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringLoadData")> _
    Public Property MonitoringLoadData() As System.Collections.Generic.List(Of MonitoringLoadData)
        Get
            Return Me.monitoringLoadDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringLoadData))
            Me.monitoringLoadDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("ComponentData")> _
    Public Property ComponentData() As System.Collections.Generic.List(Of ComponentData)
        Get
            Return Me.componentDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of ComponentData))
            Me.componentDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringSystemData")> _
    Public Property MonitoringSystemData() As System.Collections.Generic.List(Of MonitoringSystemData)
        Get
            Return Me.monitoringSystemDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringSystemData))
            Me.monitoringSystemDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringQualificationData")> _
    Public Property MonitoringQualificationData() As System.Collections.Generic.List(Of MonitoringQualificationData)
        Get
            Return Me.monitoringQualificationDataField
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of MonitoringQualificationData))
            Me.monitoringQualificationDataField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor and then adds parsed items to the lists
    ''' created here. The ID is deliberately not set here.
    ''' </summary>
    Public Sub New()
        Me.monitoringLocationAttribDataField = New System.Collections.Generic.List(Of MonitoringLocationAttribData)()
        Me.monitoringMethodDataField = New System.Collections.Generic.List(Of MonitoringMethodData)()
        Me.supplementalMATSMonitoringMethodDataField = New System.Collections.Generic.List(Of SupplementalMATSMonitoringMethodData)()
        Me.monitoringFormulaDataField = New System.Collections.Generic.List(Of MonitoringFormulaData)()
        Me.monitoringDefaultDataField = New System.Collections.Generic.List(Of MonitoringDefaultData)()
        Me.monitoringSpanDataField = New System.Collections.Generic.List(Of MonitoringSpanData)()
        Me.rectangularDuctWAFDataField = New System.Collections.Generic.List(Of RectangularDuctWAFData)()
        Me.monitoringLoadDataField = New System.Collections.Generic.List(Of MonitoringLoadData)()
        Me.componentDataField = New System.Collections.Generic.List(Of ComponentData)()
        Me.monitoringSystemDataField = New System.Collections.Generic.List(Of MonitoringSystemData)()
        Me.monitoringQualificationDataField = New System.Collections.Generic.List(Of MonitoringQualificationData)()
        ' Neither of these comes from the XML, so each plan object starts with its own empty
        ' instances.
        mMDPStartDates = New MDPStartDates
        mConfiguredItems = New Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data)
    End Sub

    ''' <summary>
    ''' Supplies the ID that the XML does not carry. Until this runs, ID_, StackPipeID_ and
    ''' IsLoadBased_ all see Nothing, both after an XML load and after binary deserialization. A
    ''' second call replaces the ID.
    ''' </summary>
    Protected Friend Sub PostConstructorFixup_(ByVal stackPipeID As String)
        mStackPipeID = stackPipeID

    End Sub

    ''' <summary>
    ''' Returns the same field as ID_, which is the interface member.
    ''' </summary>
    Function StackPipeID_() As String
        Return mStackPipeID
    End Function

#Region "IUnitStackPipe Interface"

    ''' <summary>
    ''' Fixed answers let a caller holding only an IUnitStackPipe tell a stack or pipe from a unit
    ''' without a type check.
    ''' </summary>
    Private Function IUnitStackPipe_IsStackPipe_() As Boolean Implements IUnitStackPipe.IsStackPipe_
        Return True
    End Function

    Private Function IUnitStackPipe_IsUnit_() As Boolean Implements IUnitStackPipe.IsUnit_
        Return False
    End Function
#End Region



#Region "Component Functions"

    '' <summary>
    ''' Takes an oil/fuel code and matches on the ReportedFuelCode of the MonitoringSystemData objects. If found
    ''' returns true. Return false is not.
    ''' </summary>
    ''' <param name="oilFuelCode">Oil-fuel code as string. May not be empty</param>
    ''' <returns>True if found. False otheriwse.</returns>
    Public Function IsOilMassFlowReported_(ByVal oilFuelCode As String, ByVal beginTStamp As Date, ByVal endTStamp As Date) As Boolean Implements IUnitStackPipe.IsOilMassFlowReported_
        Return UnitStackPipeSharedMethods.IsOilMassFlowReported_(Me, oilFuelCode, beginTStamp, endTStamp)
    End Function
    ''' <summary>
    ''' moistureBasis defaults to BasisCodeType.novalue, so every caller that omits it sends that
    ''' same enum value.
    ''' </summary>
    Public Function IsComponentActive_(ByVal componentTypeCode As ComponentTypeCodeType, _
                                       ByVal beginTStamp As Date, _
                                       ByVal endTStamp As Date, _
                                       Optional ByVal moistureBasis As BasisCodeType = BasisCodeType.novalue) _
                                      As Boolean Implements IUnitStackPipe.IsComponentActive_

        Return UnitStackPipeSharedMethods.IsComponentActive_(Me, componentTypeCode, beginTStamp, endTStamp, moistureBasis)
    End Function

    ''' <summary>
    ''' Is a monitoring system of the given type and fuel defined to at least one date in the time period.
    ''' Designed to be version independent.
    ''' </summary>
    ''' <param name="systemTypeCode">Monitoring system code to look for.</param>
    ''' <param name="fuelCode">Part of system definition. Could be "empty string" for some system types. May not be null.</param>
    ''' <param name="beginTStamp">Begin of search period (inclusive)</param>
    ''' <param name="endTStamp">End of search period (inclusive)</param>
    ''' <remarks>The fuel may be the primary or a reported alternative fuel. Just needs
    ''' to exist for one day</remarks>
    Public Function IsMonitoringSystemDefined_(ByVal systemTypeCode As SystemTypeCodeType, _
                                               ByVal fuelCode As String, _
                                               ByVal beginTStamp As Date, _
                                               ByVal endTStamp As Date) _
                                              As Boolean Implements IUnitStackPipe.IsMonitoringSystemDefined_

        Return UnitStackPipeSharedMethods.IsMonitoringSystemDefined_(Me, systemTypeCode, fuelCode, beginTStamp, endTStamp)
    End Function


    ''' <summary>
    ''' Find a component by ID. Version Independent
    ''' </summary>
    ''' <param name="cid">ID of component</param>
    ''' <returns>ComponentData if found, Nothing otherwise.</returns>
    Public Function FindComponent_(ByVal cid As String) As ComponentData Implements IUnitStackPipe.FindComponent_

        ' The two FindComponent_ overloads are chosen by argument type. A String searches by ID
        ' with no time, while a ComponentTypeCodeType also needs a time.
        Return UnitStackPipeSharedMethods.FindComponent_(Me, cid)
    End Function

    ''' <summary>
    ''' Search for a component of a given type and return if found at time given.
    ''' </summary>
    ''' <param name="componentTypeCode">Type to look for.</param>
    ''' <param name="tstamp">Should be hour. Cannot be hour "0" for version 3 and later.</param>
    ''' <returns>ComponentData if found. Null otherwise.</returns>
    Public Function FindComponent_(ByVal componentTypeCode As ComponentTypeCodeType, ByVal tstamp As DateTime) As ComponentData Implements IUnitStackPipe.FindComponent_

        Return UnitStackPipeSharedMethods.FindComponent_(Me, componentTypeCode, tstamp)
    End Function

#End Region


#Region "MonitoringSystemData functions"

    ''' <summary>
    ''' Find a monitoring system by ID.
    ''' </summary>
    ''' <param name="mid">ID to search for.</param>
    ''' <returns>MonitoringSystemData if found. Nullreference otherwise.</returns>
    Public Function FindMonSystem_(ByVal mid As String) As MonitoringSystemData Implements IUnitStackPipe.FindMonSystem_
        Return UnitStackPipeSharedMethods.FindMonSystem_(Me, mid)
    End Function


    ''' <summary>
    ''' Finds references to MonitoringSystems given an DPA of their IDs. The order of the IDs will be preserved.
    ''' </summary>
    ''' <returns>Returns a DPA of references to Monitoring systems. Will be Nothing if fails. DPA will be short if some cannot be found</returns>
    Public Function FindMonSystemsDPA_(ByVal MIDs As C.DPA(Of String)) As C.DPA(Of MonitoringSystemData) Implements IUnitStackPipe.FindMonSystemsDPA_
        Return UnitStackPipeSharedMethods.FindMonSystemsDPA_(Me, MIDs)
    End Function

    ''' <summary>
    ''' Find the primary monitor system that applies to the specified time regardless of fuel.
    ''' </summary>
    ''' <param name="systype">System type to look for. I.e. FG for Flow</param>
    ''' <param name="tstamp">TimeStamp must identify an hour (for versions >= 3). Must not be default element with (minutes=0).</param>
    ''' <returns>MonitoringSystemData if found. Nothing if not found.</returns>
    Public Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As Date) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryMonSystem_
        ' This overload takes no fuel and makes a separate shared call. It is not the same query
        ' as passing an empty fuelCode to the overload below.
        Return UnitStackPipeSharedMethods.FindPrimaryMonSystem_(Me, systype, tstamp)

    End Function

    ''' <summary>
    ''' Find the primary monitor system that applies to the specified time and fuel.
    ''' </summary>
    ''' <param name="systype">System type to look for. I.e. FG for Flow</param>
    ''' <param name="tstamp">TimeStamp must identify an hour (for versions >= 3). Must not be default element with (minutes=0).</param>
    ''' <param name="fuelCode">Fuel code if applicable to system type. Else use EmptyString. null is same as EmptyString.</param>
    ''' <returns>MonitoringSystemData if found. Nothing if not found.</returns>
    Public Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As Date, ByVal fuelCode As String) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryMonSystem_

        Return UnitStackPipeSharedMethods.FindPrimaryMonSystem_(Me, systype, tstamp, fuelCode)
    End Function

    ''' <summary>
    ''' Search for a primary bypass monitoring system by type (i.e. FG or FD) at given time.
    ''' </summary>
    ''' <param name="systype">Monitoring system type</param>
    ''' <param name="tstamp">Time must specify an hour after V2. hour 0 is no longer valid</param>
    ''' <returns>Bypass MonSystem if found. Null Reference if not.</returns>
    Public Function FindPrimaryBypassMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As DateTime) As MonitoringSystemData Implements IUnitStackPipe.FindPrimaryBypassMonSystem_

        Return UnitStackPipeSharedMethods.FindPrimaryBypassMonSystem_(Me, systype, tstamp)


    End Function

    ''' <summary>
    ''' Finds all the ComponentData found in a monitoring system at a given time.
    ''' </summary>
    ''' <param name="mid">String ID of monitoring system.</param>
    ''' <param name="tstamp">Time to look for. Should specify an hour. Unreliable if default date.</param>
    ''' <returns>Array of Components found. Array length is 0 if none found.</returns>
    Public Function FindComponentsInMonSystem_(ByVal mid As String, ByVal tstamp As Date) As ComponentData() Implements IUnitStackPipe.FindComponentsInMonSystem_

        Return UnitStackPipeSharedMethods.FindComponentsInMonSystem_(Me, mid, tstamp)
    End Function

    ''' <summary>
    ''' Find all the Components of the given type used on the unit on a given date (against Primary and Backup systems). 
    ''' </summary>
    ''' <param name="tstamp">Must identify a clock hour after v2.</param>
    ''' <param name="componentType">Type to look for.</param>
    ''' <returns>Array of ComponentData objects.  Length will be zero if none are found.</returns>
    Public Function FindComponentsInUse_(ByVal tstamp As Date, ByVal componentType As ComponentTypeCodeType) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstamp, componentType)
    End Function

    ''' <summary>
    ''' Same function as FindComponentsInUse_() but finds components over a range of time.
    ''' </summary>
    Public Function FindComponentsInUse_(ByVal tstampFirst As Date, ByVal tstampLast As Date, ByVal componentType As ComponentTypeCodeType) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        ' The order here is first time, last time, then type. Both times are Date, so swapping
        ' them still compiles.
        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstampFirst, tstampLast, componentType)
    End Function


    ''' <summary>
    ''' Finds all the ComponentData based on 'moisture basis' or 'O2 dilution basis'. The 'moisture basis' is
    ''' also broken down by 'wet/as measured' versus 'dry'.
    ''' This function goes against the combination of Primary and Backup monitoring Systems.
    ''' </summary>
    ''' <param name="componentType">Moisture (H2O) or Oxygen (O2)</param>
    ''' <param name="findDryBasis">Set to TRUE if you want to search for DRY Basis.</param>
    ''' <param name="findWetBasis">When TRUE, both "wet/as measured" and "dry" data will be returned.</param>
    ''' <param name="findNonBasis">When TRUE, this returns all the data Not on basis, plus also 
    ''' all "wet/as measured" found, if "findWetBasis" is TRUE.</param>
    ''' <returns>Array populated with pointers to the Components. Empty array if none found.</returns>
    Public Function FindComponentsInUse_(ByVal tstamp As Date, _
                                         ByVal componentType As ComponentTypeCodeType, _
                                         ByVal findDryBasis As Boolean, _
                                         ByVal findWetBasis As Boolean, _
                                         ByVal findNonBasis As Boolean) As ComponentData() Implements IUnitStackPipe.FindComponentsInUse_

        Return UnitStackPipeSharedMethods.FindComponentsInUse_(Me, tstamp, componentType, findDryBasis, findWetBasis, findNonBasis)
    End Function

#End Region

#Region "MonitoringSpanData functions"

    ''' <summary>
    ''' Find a specific version InspectionRecord span based on component and scale.
    ''' </summary>
    ''' <param name="componentTypeCode">Type of component to search for SO2, NOx etc.. (not O2 or CO2)</param>
    ''' <param name="spanScaleCode">Emission scale of the component Low, Mid, High. See SpanScaleCode enum</param>
    ''' <param name="tstamp">Date in question.</param>
    ''' <returns>Version independet InspectionRecord if found, or NULL otherwise</returns>
    Public Function FindSpan_(ByVal componentTypeCode As SpanComponentTypeCodeType, _
                              ByVal spanScaleCode As SpanScaleCodeType, _
                              ByVal tstamp As Date) _
                             As MonitoringSpanData Implements IUnitStackPipe.FindSpan_

        Return UnitStackPipeSharedMethods.FindSpan_(Me, componentTypeCode, spanScaleCode, tstamp)
    End Function

    ''' <summary>
    ''' Finds references to Span Records on the InspectionPlan of a given version that match a given code.
    ''' </summary>
    ''' <param name="componentTypeCode">Code to look for.</param>
    Public Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType) As Generic.List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentTypeCode)
    End Function

    ''' <summary>
    ''' Finds references to Span Records on the InspectionPlan of a given version that match a given code.
    ''' Uses record begin/end date to filter results.
    ''' </summary>
    ''' <param name="componentTypeCode">Code to look for.</param>
    Public Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal tstamp As Date) As Generic.List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentTypeCode, tstamp)
    End Function

    ''' <summary>
    ''' Only the component-ID overloads of FindSpans_ implement IUnitStackPipe. Code that holds just
    ''' the interface can search spans by component ID but not by SpanComponentTypeCodeType.
    ''' </summary>
    Public Function FindSpans_(componentID As String) As Generic.List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentID)
    End Function

    Public Function FindSpans_(componentID As String, tstamp As Date) As Generic.List(Of MonitoringSpanData) Implements IUnitStackPipe.FindSpans_

        Return UnitStackPipeSharedMethods.FindSpans_(Me, componentID, tstamp)
    End Function

    ' this flavor accepts the pseudo componenttype
    Public Function IsSpanDefined_( _
                      ByVal componentTypeCode As SpanComponentTypeCodeType, _
                      ByVal spanScaleCode As SpanScaleCodeType, _
                      ByVal firstTStamp As Date, _
                      ByVal lastTStamp As Date, _
                      Optional ByVal lookForDefaultHighRange As Boolean = False) _
                    As Boolean Implements IUnitStackPipe.IsSpanDefined_

        Return UnitStackPipeSharedMethods.IsSpanDefined_(Me, componentTypeCode, spanScaleCode, firstTStamp, lastTStamp, lookForDefaultHighRange)
    End Function


    ''' <summary>
    ''' Check to see if BOTH a Dry and Wet O2 MON-121 cmppnt code are defined.
    ''' </summary>
    Public Function AreBothO2WetAndDryComponentsDefined_(ByVal tstamp As DateTime) As Boolean

        Return UnitStackPipeSharedMethods.AreBothO2WetAndDryComponentsDefined_(Me, tstamp)
    End Function

#End Region


    ''' <summary>
    ''' Returns the list this object holds, not a copy, as do the interface accessors below. Items
    ''' added or removed through the interface change this plan and its XML output.
    ''' </summary>
    Private Function IUnitStackPipe_ComponentData() As System.Collections.Generic.List(Of ComponentData) Implements IUnitStackPipe.ComponentData
        Return Me.ComponentData
    End Function


    ''' <summary>
    ''' Returns Nothing until PostConstructorFixup_ has run.
    ''' </summary>
    Public Function ID_() As String Implements IUnitStackPipe.ID_
        Return mStackPipeID
    End Function

    Private Function IUnitStackPipe_MonitoringDefaultData() As System.Collections.Generic.List(Of MonitoringDefaultData) Implements IUnitStackPipe.MonitoringDefaultData
        Return Me.MonitoringDefaultData
    End Function

    Private Function IUnitStackPipe_MonitoringFormulaData() As System.Collections.Generic.List(Of MonitoringFormulaData) Implements IUnitStackPipe.MonitoringFormulaData
        Return Me.MonitoringFormulaData
    End Function

    Private Function IUnitStackPipe_MonitoringLoadData() As System.Collections.Generic.List(Of MonitoringLoadData) Implements IUnitStackPipe.MonitoringLoadData
        Return Me.MonitoringLoadData
    End Function

    Private Function IUnitStackPipe_MonitoringLocationAttribData() As System.Collections.Generic.List(Of MonitoringLocationAttribData) Implements IUnitStackPipe.MonitoringLocationAttribData
        Return Me.MonitoringLocationAttribData
    End Function

    Private Function IUnitStackPipe_MonitoringMethodData() As System.Collections.Generic.List(Of MonitoringMethodData) Implements IUnitStackPipe.MonitoringMethodData
        Return Me.MonitoringMethodData
    End Function

    Private Function IUnitStackPipe_MonitoringQualificationData() As System.Collections.Generic.List(Of MonitoringQualificationData) Implements IUnitStackPipe.MonitoringQualificationData
        Return Me.MonitoringQualificationData
    End Function

    Private Function IUnitStackPipe_MonitoringSpanData() As System.Collections.Generic.List(Of MonitoringSpanData) Implements IUnitStackPipe.MonitoringSpanData
        Return Me.MonitoringSpanData
    End Function

    Private Function IUnitStackPipe_MonitoringSystemData() As System.Collections.Generic.List(Of MonitoringSystemData) Implements IUnitStackPipe.MonitoringSystemData
        Return Me.MonitoringSystemData
    End Function

    Private Function IUnitStackPipe_RectangularDuctWAFData() As System.Collections.Generic.List(Of RectangularDuctWAFData) Implements IUnitStackPipe.RectangularDuctWAFData
        Return Me.RectangularDuctWAFData
    End Function

    ''' <summary>
    ''' Decided purely from the ID text, not from any plan record. The result therefore depends on
    ''' PostConstructorFixup_ having set the ID.
    ''' </summary>
    Public Function IsLoadBased_() As Boolean Implements IUnitStackPipe.IsLoadBased_

        Return UnitStackPipeIDFunctions.IsStackID(ID_())

    End Function

    ''' <summary>
    ''' Look for a given formula in effect at a given time. Both flavors call the same internal code.
    ''' </summary>
    ''' <param name="tstamp">Time stamp to look for. Not a default date.</param>
    Function IsFormulaDefined_(ByVal category As FormulaCategory, ByVal tstamp As Date) As Boolean Implements IUnitStackPipe.IsFormulaDefined_
        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, category, tstamp)
    End Function


    ''' <summary>
    ''' Look for a given formula in effect at a given time. Both flavors call the same internal code.
    ''' </summary>
    ''' <param name="firstTStamp">Time stamp to look for. Not a default date.</param>
    ''' <param name="lastTStamp">Last Time stamp to look for. Not a default date. Should be >= firstTStamp.</param>
    Function IsFormulaDefined_(ByVal category As FormulaCategory, _
                               ByVal firstTStamp As Date, _
                               ByVal lastTStamp As Date) _
                              As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, category, firstTStamp, lastTStamp)

    End Function


    ''' <summary>
    ''' Look for a given formula in effect at a given time. Both flavors call the same internal code.
    ''' </summary>
    ''' <param name="tstamp">Time stamp to look for. Not a default date. Hours to exact minute must be significant.</param>
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        ' In VB, Date and DateTime are the same type. The IsFormulaDefined_ overloads are
        ' therefore told apart only by the type of the first argument (FormulaCategory or
        ' EquationCodeType), by the type of the second argument, and by the argument count.
        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, tstamp)

    End Function

    ''' <summary>
    ''' Look for a given formula in effect between two given times.
    ''' </summary>
    ''' <param name="beginTStamp">Time stamp to look for. Not a default date. Hours to exact minute must be significant.</param>
    ''' <param name="endTStamp">Last time stamp to look for. Not a default date. Should be >= first time. 
    ''' Hours to exact minute must be significant.</param>
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal beginTStamp As DateTime, ByVal endTStamp As Date) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, beginTStamp, endTStamp)

    End Function

    ''' <param name="parameterCode">Particular parameter code to look for. 
    ''' When FormulaParam.Blank (0), looks for ANY param for the sereies code passed in.
    ''' </param>
    ''' <param name="tstamp">Time stamp to look for. Not a default date. Hours to exact minute must be significant.</param>
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal parameterCode As FormulaParameterCodeType, ByVal tstamp As DateTime) As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, parameterCode, tstamp)

    End Function


    ''' <param name="parameterCode">Particular parameter code to look for. 
    ''' When FormulaParam.Blank (0), looks for ANY param for the sereies code passed in.
    ''' </param>
    ''' <param name="beginTStamp">Time stamp to look for. Not a default date. Hours to exact minute must be significant.</param>
    ''' <param name="endTStamp">Last time stamp to look for. 
    ''' Not a default date. Should be >= first time. Hours to exact minute must be significant.</param>
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, _
                               ByVal parameterCode As FormulaParameterCodeType, _
                               ByVal beginTStamp As DateTime, _
                               ByVal endTStamp As Date) _
                              As Boolean Implements IUnitStackPipe.IsFormulaDefined_

        Return UnitStackPipeSharedMethods.IsFormulaDefined_(Me, equationCode, parameterCode, beginTStamp, endTStamp)

    End Function

    ''' <summary>
    ''' A String here is a formula ID and takes no time. The EquationCodeType overloads below also
    ''' need a time stamp.
    ''' </summary>
    Function FindFormula_(ByVal formulaID As String) As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, formulaID)

    End Function


    ''' <param name="tstamp">Time stamp to look for. 
    ''' Should specify an hour. Unreliable if default date.</param>
    Function FindFormula_(ByVal equationCode As EquationCodeType, ByVal tstamp As Date) As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, equationCode, tstamp)

    End Function


    ''' <param name="parameterCode">Particular parameter code to look for. 
    ''' When FormulaParam.Blank (0), looks for ANY param for the series code passed in.
    ''' </param>
    ''' <param name="tstamp">Time stamp to look for. 
    ''' Should specify an hour. Unreliable if default date.</param>
    Function FindFormula_(ByVal equationCode As EquationCodeType, _
                          ByVal parameterCode As FormulaParameterCodeType, _
                          ByVal tstamp As Date) _
                         As MonitoringFormulaData Implements IUnitStackPipe.FindFormula_

        Return UnitStackPipeSharedMethods.FindFormula_(Me, equationCode, parameterCode, tstamp)

    End Function


#Region "Data Assessment function"

    ''' <summary>
    ''' Returns a CO2ConcUsage enumerator that represents which if any CO2 concentration data
    ''' is found in effect at least once in the input time.
    ''' </summary>
    ''' <param name="tstamp">Cannot be the default date.</param>
    ''' <returns>Returns a bitfield of CO2ConcUsage enumerators indicating the found usage found at the input time.</returns>
    Public Function GetCO2Usage_(ByVal tstamp As Date) As CO2ConcUsage Implements IUnitStackPipe.GetCO2Usage_

        Return UnitStackPipeSharedMethods.GetCO2Usage_(Me, tstamp)
    End Function

    ''' <summary>
    ''' Like the form above, but checks for use over a range of times (days).
    ''' </summary>
    Public Function GetCO2Usage_(ByVal firstTStamp As Date, ByVal lastTStamp As Date) As CO2ConcUsage Implements IUnitStackPipe.GetCO2Usage_

        Return UnitStackPipeSharedMethods.GetCO2Usage_(Me, firstTStamp, lastTStamp)

    End Function


    ''' <param name="tstamp">Cannot be the default date.</param>
    Public Function GetO2Usage_(ByVal tstamp As Date) As O2ConcUsage Implements IUnitStackPipe.GetO2Usage_

        Return UnitStackPipeSharedMethods.GetO2Usage_(Me, tstamp)
    End Function

    ''' <summary>
    ''' Like the form above, but checks for use over a range of times (days).
    ''' </summary>
    Public Function GetO2Usage_(ByVal firstTStamp As Date, ByVal lastTStamp As Date) As O2ConcUsage Implements IUnitStackPipe.GetO2Usage_

        Return UnitStackPipeSharedMethods.GetO2Usage_(Me, firstTStamp, lastTStamp)
    End Function


#End Region

    ''' <summary>
    ''' When running within the extractor, the StackPipe object will use the stack id
    ''' from inside the accompanying request class object. When running standalone, the
    ''' static UnitStackPipe discovery functions will pass it to the constructor when creating
    ''' a fully functioning StackPipe object.
    ''' </summary>
    <NonSerialized()> _
    Protected mStackPipeID As String

    Function MDPStartDates_() As MDPStartDates Implements IUnitStackPipe.MDPStartDates_
        Return Me.mMDPStartDates
    End Function


    ''' <summary>
    ''' XmlIgnore is required because XmlSerializer cannot handle a Dictionary and would throw when
    ''' building a serializer for this class. The property is read-only, so callers change the
    ''' contents rather than replace it.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property CustomConfiguredItems_() As System.Collections.Generic.Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data) Implements IUnitStackPipe.CustomConfiguredItems_
        Get
            Return Me.mConfiguredItems
        End Get

    End Property


    Public Function GetMonitoringSystemFuelFlowDataDPAForQuarter( _
                                        ByVal fuelCode As String, _
                                        ByVal anyDateInQtr As DateTime) _
                                        As C.DPA(Of MonitoringSystemFuelFlowData) Implements IUnitStackPipe.GetMonitoringSystemFuelFlowDataDPAForQuarter

        Return UnitStackPipeSharedMethods.GetMonitoringSystemFuelFlowDataDPAForQuarter(Me, fuelCode, anyDateInQtr)

    End Function

    ''' <param name="tstamp">TStamp cannot be Default date at 00:00.</param>
    Public Function IsADUsedForFuel_(ByVal fuelCode As String, ByVal tstamp As Date) As Boolean Implements IUnitStackPipe.IsADUsedForFuel_

        Return UnitStackPipeSharedMethods.IsADUsedForFuel(Me, fuelCode, tstamp)
    End Function


    Public Function IsFuelForIgnitionOnly_(ByVal fuelCode As String, ByVal tstamp As Date) As Boolean Implements IUnitStackPipe.IsFuelForIgnitionOnly_

        Return UnitStackPipeSharedMethods.IsFuelForIgnitionOnly(Me, fuelCode, tstamp)
    End Function

#Region "Monitoring Method search"
    ''' <summary>
    ''' Look for a given method in effect at a given time. Both flavors call the same internal code.
    ''' </summary>
    ''' <param name="category">Category of method being searched for.</param>
    ''' <param name="tstamp">Date to validate.</param>
    Public Function IsMonMethodDefined_(ByVal category As MonMethodCategory, _
                                        ByVal tstamp As Date) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, category, tstamp)
    End Function

    ''' <summary>
    ''' Look for at least one given method in effect at ANY time within the inputted time period.
    ''' </summary>
    ''' <param name="category">Category of method being searched for.</param>
    Public Function IsMonMethodDefined_(ByVal category As MonMethodCategory, _
                                        ByVal firstTStamp As Date, _
                                        ByVal lastTStamp As Date) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, category, firstTStamp, lastTStamp)
    End Function


    ''' <summary>
    ''' Look for at least one given method in effect at ANY time within the inputted time period.
    ''' </summary>
    ''' <param name="paramCode">The parameter code of the method being seared fore.</param>
    ''' <param name="methodCode">The method in question.</param>
    ''' <param name="firstTStamp">Starting time to be checked. Has to be a valid hour.</param>
    ''' <param name="lastTStamp">End time to be checked. Has to be a valid hour. over a range of constant versions.</param>
    Public Function IsMonMethodDefined_(ByVal paramCode As MethodParameterCodeType, _
                                        ByVal methodCode As MethodCodeType, _
                                        ByVal firstTStamp As Date, _
                                        ByVal lastTStamp As Date) As Boolean Implements IUnitStackPipe.IsMonMethodDefined_

        Return UnitStackPipeSharedMethods.IsMonMethodDefined_(Me, paramCode, methodCode, firstTStamp, lastTStamp)
    End Function

#End Region


#Region "Monitor Default Retrieval."

    ''' <summary>
    ''' Searches for and returns a matching MonitoringDefaultData instance, if found. Returns Nothing if not found.
    ''' </summary>
    ''' <param name="tstamp">TimeStamp for which the data is valid. Hour must be defined.</param>
    ''' <param name="parameterCode">ParameterCode as string. See DefaultParameterCodeType enum for allowed values.</param>
    ''' <param name="fuelCode">FuelCode as string. Must be valid. see FuelCodeType enum. If not applicable use "AAAAAA".</param>
    ''' <param name="purposeCode">Purpose code. Not applicable to all <paramref name="parameterCode"/> values.
    ''' Set to Nothing if N/A.</param>
    ''' <param name="operatingConditionCode">Operating Condition code. Not applicable to
    ''' all <paramref name="parameterCode"/> values. Set to Nothing if N/A.</param>
    ''' <returns>Reference to MonitoringDefaultData or Nothing if not found.</returns>
    Function GetMonitoringDefault_( _
              ByVal tstamp As DateTime, _
              ByVal parameterCode As DefaultParameterCodeType, _
              ByVal fuelCode As String, _
              ByVal purposeCode As DefaultPurposeCodeType?, _
              ByVal operatingConditionCode As OperatingConditionCodeType?) _
              As MonitoringDefaultData Implements IUnitStackPipe.GetMonitoringDefault_

        ' Unlike the quarter search and IsMonitoringDefaultDefined_, this call passes the fuel
        ' code through as the raw string. Those other calls convert it with
        ' FuelCodes.StringToFuelCodeType before searching.
        Return UnitStackPipeSharedMethods.GetMonitoringDefault_(Me, tstamp, parameterCode, fuelCode, purposeCode, operatingConditionCode)
    End Function

    ''' <summary>
    ''' Exhaustively searches for and returns ALL the matching MonitoringDefaultData instances that are effective
    ''' at least on ONE hour during the whole quarter.
    ''' </summary>
    ''' <param name="parameterCode">ParameterCode as string. See DefaultParameterCodeType enum for allowed values.</param>
    ''' <param name="fuelCode">FuelCode as string. Must be valid if required by <paramref name="parameterCode"/>. 
    ''' See FuelCodeType enum. If not applicable use "AAAAAA".</param>
    ''' <param name="purposeCode">Purpose code. Not applicable to all <paramref name="parameterCode"/> values.
    ''' Set to Nothing if N/A.</param>
    ''' <param name="operatingConditionCode">Operating Condition code. Not applicable to
    ''' all <paramref name="parameterCode"/> values. Set to Nothing if N/A.</param>
    ''' <returns>DPA instance populated with quarterly data. DPA could be empty if nothing is found.</returns>
    Function GetMonitoringDefaultDPAForQuarter_( _
                    ByVal anyDateInQtr As DateTime, _
                    ByVal parameterCode As DefaultParameterCodeType, _
                    ByVal fuelCode As String, _
                    ByVal purposeCode As DefaultPurposeCodeType?, _
                    ByVal operatingConditionCode As OperatingConditionCodeType?) _
                    As C.DPA(Of MonitoringDefaultData) Implements IUnitStackPipe.GetMonitoringDefaultDPAForQuarter_

        ' The fuel text is converted here, so the shared method receives a fuel code type, not the
        ' string.
        Return UnitStackPipeSharedMethods.GetMonitoringDefaultDPAForQuarter_(
            Me, anyDateInQtr, parameterCode, FuelCodes.StringToFuelCodeType(fuelCode), purposeCode, operatingConditionCode)
    End Function


    ''' <summary>
    ''' Look for a Monitoring default record a matching: paramCode, fuelCode,
    ''' purposeCode and OpCondCode. Also need to match failsafe purpose code if specified.
    ''' </summary>
    ''' <param name="parameterCode">Parameter code to look for</param>
    ''' <param name="fuelCode">Must not be AAAAAA.</param>
    ''' <param name="purposeCode">Nothing will match to NA-1700.</param>
    ''' <param name="tstamp">Tstamp to look within. must not be default date (dates with minute=0).</param> 
    ''' <returns>True is matching default found. </returns>
    Public Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, _
                                                ByVal fuelCode As String, _
                                                ByVal purposeCode As DefaultPurposeCodeType?, _
                                                ByVal operatingConditionCode As OperatingConditionCodeType?, _
                                                ByVal tstamp As Date) _
                                               As Boolean Implements IUnitStackPipe.IsMonitoringDefaultDefined_

        ' The single time is passed as both begin and end, making this the range overload narrowed
        ' to one instant. Keep the two overloads in step.
        Return UnitStackPipeSharedMethods.IsMonitoringDefaultDefined_(Me, parameterCode, _
                                                                      FuelCodes.StringToFuelCodeType(fuelCode), _
                                                                      purposeCode, operatingConditionCode, _
                                                                      tstamp, tstamp)

    End Function

    ''' <summary>
    ''' Look for a Monitoring default record a matching: paramCode, fuelCode, purposeCode,
    ''' OpCondCode and overlapping date rang. Also need to match failsafe purpose code if specified.
    ''' </summary>
    ''' <param name="fuelCode">Must not be AAAAAA.</param>
    ''' <param name="purposeCode">Nothing will match to NA-1700.</param>
    ''' <param name="beginTStamp">Tstamp to look within. Both begin-end must not be default date (dates with minute=0)</param>
    ''' <param name="endTStamp">Tstamp to look within. Both begin-end must not be default date (dates with minutes = 0)</param>
    ''' <returns>True is matching default found. </returns>
    Public Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, _
                                               ByVal fuelCode As String, _
                                               ByVal purposeCode As DefaultPurposeCodeType?, _
                                               ByVal operatingConditionCode As OperatingConditionCodeType?, _
                                               ByVal beginTStamp As Date, ByVal endTStamp As Date) _
                                              As Boolean Implements IUnitStackPipe.IsMonitoringDefaultDefined_

        Return UnitStackPipeSharedMethods.IsMonitoringDefaultDefined_(Me, parameterCode, _
                                                                     FuelCodes.StringToFuelCodeType(fuelCode), _
                                                                     purposeCode, operatingConditionCode, _
                                                                     beginTStamp, endTStamp)


    End Function


#End Region


#Region "Monitoring Span Retrieval"

    ''' <summary>
    ''' Exhaustively search for CalibSpanData instances matching the unitstackpipeID, ParamCode,
    ''' ComponentID, and ScaleCode and date range.
    ''' </summary>
    ''' <param name="componentType">Cannot be O2. No support for legacy Average components.</param>
    ''' <returns>
    ''' DPA instance populated with quarterly data. DPA could be empty if nothing found.
    ''' </returns>
    Public Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As Date, _
                                                    ByVal componentType As ComponentTypeCodeType, _
                                                    ByVal scaleCode As SpanScaleCodeType) As C.DPA(Of MonitoringSpanData) Implements IUnitStackPipe.GetMonitoringSpanDPAForQuarter_

        ' Both overloads take a Date, an enum and a SpanScaleCodeType. Only the enum type of the
        ' second argument (ComponentTypeCodeType here, SpanComponentTypeCodeType below) chooses
        ' between them.
        Return UnitStackPipeSharedMethods.GetMonitoringSpanDPAForQuarter_(Me, anyDateInQtr, componentType, scaleCode)
    End Function


    ''' <summary>
    ''' Exhaustively search for CalibSpanData instances matching the unitstackpipeID, ParamCode,
    ''' ComponentID, and ScaleCode and date range.
    ''' </summary>
    ''' <returns>
    ''' DPA instance populated with quarterly data. DPA could be empty if nothing found.
    ''' </returns>
    Public Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As Date, _
                                                    ByVal parameterCode As SpanComponentTypeCodeType, _
                                                    ByVal scaleCode As SpanScaleCodeType) As C.DPA(Of MonitoringSpanData) Implements IUnitStackPipe.GetMonitoringSpanDPAForQuarter_

        Return UnitStackPipeSharedMethods.GetMonitoringSpanDPAForQuarter_(Me, anyDateInQtr, parameterCode, scaleCode)

    End Function


#End Region


    Public Function FindMonitorLoad_(ByVal tstamp As Date) As MonitoringLoadData Implements IUnitStackPipe.FindMonitorLoad_

        Return UnitStackPipeSharedMethods.FindMonitorLoad_(Me, tstamp)
    End Function

    Public Function GetMonitoringLoadDPAForQuarter_(ByVal anyDateInQtr As DateTime) As C.DPA(Of MonitoringLoadData) Implements IUnitStackPipe.GetMonitoringLoadDPAForQuarter_

        Return UnitStackPipeSharedMethods.GetMonitoringLoadDPAForQuarter_(Me, anyDateInQtr)

    End Function

    ''' <summary>
    ''' componentBasis is nullable and forwarded as given. Nothing (no value) is a different
    ''' argument from BasisCodeType.novalue, which IsComponentActive_ uses as its default.
    ''' </summary>
    Public Function DoesMonSystemTypeUseComponentType_(ByVal anyDateInQtr As DateTime, _
                                                       ByVal monSysType As SystemTypeCodeType, _
                                                       ByVal monSysFilter As MonSysFilter, _
                                                       ByVal componentType As ComponentTypeCodeType, _
                                                       ByVal componentBasis As BasisCodeType?) _
                                                      As Boolean Implements IUnitStackPipe.DoesMonSystemTypeUseComponentType_

        Return UnitStackPipeSharedMethods.DoesMonSystemTypeUseComponentType_(Me, anyDateInQtr, monSysType,
                                                                             monSysFilter, componentType, componentBasis)

    End Function


#Region "Monitor Default search"

    ''' <summary>
    ''' Look for Fuels in MonitoringDefaultData. sorted by fuel code.
    ''' </summary>
    ''' <param name="purposeCode">Nothing is same as specifying "NA-1700".</param>
    Public Function GetFuelsInMonitorDefaultData_(ByVal parameterCode As DefaultParameterCodeType, _
                                                  ByVal purposeCode As DefaultPurposeCodeType?, _
                                                  ByVal opConditionCode As OperatingConditionCodeType?) _
                                               As System.Collections.Generic.List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, parameterCode, purposeCode, opConditionCode)
    End Function

    ''' <summary>
    ''' Look for Fuels in MonitoringDefaultData found at a set time tstamp. sorted by fuel code.
    ''' </summary>
    ''' <param name="purposeCode">Nothing is same as specifying "NA-1700".</param>
    Public Function GetFuelsInMonitorDefaultData_(ByVal tstamp As DateTime, _
                                                  ByVal parameterCode As DefaultParameterCodeType, _
                                                  ByVal purposeCode As DefaultPurposeCodeType?, _
                                                  ByVal opConditionCode As OperatingConditionCodeType?) _
                                               As System.Collections.Generic.List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, tstamp, parameterCode, purposeCode, opConditionCode)
    End Function


    ''' <summary>
    ''' Look for Fuels in MonitoringDefaultData found between two times. sorted by fuel code.
    ''' </summary>
    ''' <param name="purposeCode">Nothing is same as specifying "NA-1700".</param>
    Public Function GetFuelsInMonitorDefaultData_(ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime, _
                                                  ByVal parameterCode As DefaultParameterCodeType, _
                                                  ByVal purposeCode As DefaultPurposeCodeType?, _
                                                  ByVal opConditionCode As OperatingConditionCodeType?) _
                                               As System.Collections.Generic.List(Of String) Implements IUnitStackPipe.GetFuelsInMonitorDefaultData_

        ' The two times come before the codes in this overload. Both are DateTime, so swapping
        ' them still compiles.
        Return UnitStackPipeSharedMethods.GetFuelsInMonitoringDefaultData_(Me, beginTStamp, endTStamp, parameterCode, purposeCode, opConditionCode)

    End Function


#End Region

    Public Function IsNonGasOilFuelMissingDataDefaultDefined_( _
                                        ByVal beginTStamp As DateTime, _
                                        ByVal endTStamp As DateTime) _
                                       As Boolean Implements IUnitStackPipe.IsNonGasOilFuelMissingDataDefaultDefined_

        Return UnitStackPipeSharedMethods.IsNonGasOilFuelMissingDataDefaultDefined_(Me, beginTStamp, endTStamp)

    End Function

End Class
