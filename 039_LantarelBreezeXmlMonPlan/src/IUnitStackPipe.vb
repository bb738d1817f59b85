Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports Lantarel.Common.General

''' <summary>
''' What a unit (UnitData) and a stack or pipe (StackPipeData) of a monitoring plan have in common,
''' so that callers can query a location without knowing its kind. MonitoringPlan hands these out
''' through FindUnitStackPipe_, UnitsStacksPipes_ and AddMonitorLocation_.
''' </summary>
Public Interface IUnitStackPipe

    ''' <summary>
    ''' Every implementer must answer both kind tests, so a caller can branch on IsUnit_ or
    ''' IsStackPipe_ without casting to UnitData or StackPipeData.
    ''' </summary>
    Function ID_() As String
    Function IsUnit_() As Boolean
    Function IsStackPipe_() As Boolean

    ''' <summary>
    ''' Record lists of the location, one per section type; the members after them take codes and
    ''' dates instead of raw records.
    ''' </summary>
    Function ComponentData() As List(Of ComponentData)
    Function MonitoringDefaultData() As List(Of MonitoringDefaultData)
    Function MonitoringFormulaData() As List(Of MonitoringFormulaData)
    Function MonitoringLoadData() As List(Of MonitoringLoadData)
    Function MonitoringLocationAttribData() As List(Of MonitoringLocationAttribData)
    Function MonitoringMethodData() As List(Of MonitoringMethodData)
    Function MonitoringQualificationData() As List(Of MonitoringQualificationData)
    Function MonitoringSpanData() As List(Of MonitoringSpanData)
    Function MonitoringSystemData() As List(Of MonitoringSystemData)
    Function RectangularDuctWAFData() As List(Of RectangularDuctWAFData)

    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so the overloads in this interface
    ''' differ only in parameter count and in the enum or string types they take.
    ''' </summary>
    Function IsOilMassFlowReported_(ByVal oilFuelCode As String, ByVal beginTStamp As Date, ByVal endTStamp As Date) As Boolean
    ''' <summary>
    ''' moistureBasis defaults to BasisCodeType.novalue, value 0, the same value as the aliases
    ''' none, NotSet, NULL and the rest, so omitting it and passing any of those make the same call.
    ''' </summary>
    Function IsComponentActive_(ByVal componentTypeCode As ComponentTypeCodeType, ByVal beginTStamp As Date, ByVal endTStamp As Date, Optional ByVal moistureBasis As BasisCodeType = BasisCodeType.novalue) As Boolean
    ''' <summary>
    ''' fuelCode is a plain string rather than FuelCodeType; FuelCodes.IsGas and IsOil compare such
    ''' strings exactly, so the case must already match the plan codes.
    ''' </summary>
    Function IsMonitoringSystemDefined_(ByVal systemTypeCode As SystemTypeCodeType, ByVal fuelCode As String, ByVal beginTStamp As Date, ByVal endTStamp As Date) As Boolean
    ''' <summary>
    ''' Two overloads: one by component identifier string, one by component type at a single
    ''' instant.
    ''' </summary>
    Function FindComponent_(ByVal cid As String) As ComponentData
    Function FindComponent_(ByVal componentTypeCode As ComponentTypeCodeType, ByVal tstamp As DateTime) As ComponentData
    Function FindMonSystem_(ByVal mid As String) As MonitoringSystemData
    Function FindMonSystemsDPA_(ByVal MIDs As DPA(Of String)) As DPA(Of MonitoringSystemData)
    ''' <summary>
    ''' The second overload adds a fuel code to the system type and instant; both return a single
    ''' MonitoringSystemData.
    ''' </summary>
    Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As Date) As MonitoringSystemData
    Function FindPrimaryMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As Date, ByVal fuelCode As String) As MonitoringSystemData
    Function FindPrimaryBypassMonSystem_(ByVal systype As SystemTypeCodeType, ByVal tstamp As DateTime) As MonitoringSystemData
    Function FindComponentsInMonSystem_(ByVal mid As String, ByVal tstamp As Date) As ComponentData()
    ''' <summary>
    ''' Three overloads: one instant, a first-to-last range, or one instant with three Boolean basis
    ''' filters; the range form puts both dates before the component type.
    ''' </summary>
    Function FindComponentsInUse_(ByVal tstamp As Date, ByVal componentType As ComponentTypeCodeType) As ComponentData()
    Function FindComponentsInUse_(ByVal tstampFirst As Date, ByVal tstampLast As Date, ByVal componentType As ComponentTypeCodeType) As ComponentData()
    Function FindComponentsInUse_(ByVal tstamp As Date, ByVal componentType As ComponentTypeCodeType, ByVal findDryBasis As Boolean, ByVal findWetBasis As Boolean, ByVal findNonBasis As Boolean) As ComponentData()
    ''' <summary>
    ''' FindSpan_ returns one span for type, scale and instant; FindSpans_ returns lists keyed
    ''' either by SpanComponentTypeCodeType or by component identifier string, each with or without
    ''' an instant.
    ''' </summary>
    Function FindSpan_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal spanScaleCode As SpanScaleCodeType, ByVal tstamp As Date) As MonitoringSpanData
    Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType) As List(Of MonitoringSpanData)
    Function FindSpans_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal tstamp As Date) As List(Of MonitoringSpanData)
    Function FindSpans_(componentID As String) As List(Of MonitoringSpanData)
    Function FindSpans_(componentID As String, tstamp As Date) As List(Of MonitoringSpanData)
    ''' <summary>
    ''' lookForDefaultHighRange is optional and False when omitted.
    ''' </summary>
    Function IsSpanDefined_(ByVal componentTypeCode As SpanComponentTypeCodeType, ByVal spanScaleCode As SpanScaleCodeType, ByVal firstTStamp As Date, ByVal lastTStamp As Date, Optional ByVal lookForDefaultHighRange As Boolean = False) As Boolean
    Function IsLoadBased_() As Boolean
    ''' <summary>
    ''' Six overloads: a FormulaCategory, or an EquationCodeType with or without a
    ''' FormulaParameterCodeType, each for one instant or a range. Category aliases such as Fc_NOx
    ''' and FCfactor pass the same value, 17, so they ask the same question.
    ''' </summary>
    Function IsFormulaDefined_(ByVal category As FormulaCategory, ByVal tstamp As Date) As Boolean
    Function IsFormulaDefined_(ByVal category As FormulaCategory, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal tstamp As DateTime) As Boolean
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal beginTStamp As DateTime, ByVal endTStamp As Date) As Boolean
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal parameterCode As FormulaParameterCodeType, ByVal tstamp As DateTime) As Boolean
    Function IsFormulaDefined_(ByVal equationCode As EquationCodeType, ByVal parameterCode As FormulaParameterCodeType, ByVal beginTStamp As DateTime, ByVal endTStamp As Date) As Boolean
    Function FindFormula_(ByVal formulaID As String) As MonitoringFormulaData
    Function FindFormula_(ByVal equationCode As EquationCodeType, ByVal tstamp As Date) As MonitoringFormulaData
    Function FindFormula_(ByVal equationCode As EquationCodeType, ByVal parameterCode As FormulaParameterCodeType, ByVal tstamp As Date) As MonitoringFormulaData
    ''' <summary>
    ''' CO2 and O2 usage each come for one instant or for a first-to-last range.
    ''' </summary>
    Function GetCO2Usage_(ByVal tstamp As Date) As CO2ConcUsage
    Function GetCO2Usage_(ByVal firstTStamp As Date, ByVal lastTStamp As Date) As CO2ConcUsage
    Function GetO2Usage_(ByVal tstamp As Date) As O2ConcUsage
    Function GetO2Usage_(ByVal firstTStamp As Date, ByVal lastTStamp As Date) As O2ConcUsage
    Function MDPStartDates_() As MDPStartDates
    ''' <summary>
    ''' Read-only property: callers cannot assign a new dictionary, only read the one it returns.
    ''' </summary>
    ReadOnly Property CustomConfiguredItems_() As Dictionary(Of USPCustomConfiguration_Category, USPCustomConfiguration_Data)
    ''' <summary>
    ''' Quarter queries take any date inside the quarter instead of its first day.
    ''' </summary>
    Function GetMonitoringSystemFuelFlowDataDPAForQuarter(ByVal fuelCode As String, ByVal anyDateInQtr As DateTime) As DPA(Of MonitoringSystemFuelFlowData)
    ''' <summary>
    ''' Fuel-specific checks by fuel code string at one instant.
    ''' </summary>
    Function IsADUsedForFuel_(ByVal fuelCode As String, ByVal tstamp As Date) As Boolean
    Function IsFuelForIgnitionOnly_(ByVal fuelCode As String, ByVal tstamp As Date) As Boolean
    Function IsMonMethodDefined_(ByVal category As MonMethodCategory, ByVal tstamp As Date) As Boolean
    Function IsMonMethodDefined_(ByVal category As MonMethodCategory, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
    Function IsMonMethodDefined_(ByVal paramCode As MethodParameterCodeType, ByVal methodCode As MethodCodeType, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
    ''' <summary>
    ''' purposeCode and operatingConditionCode are nullable, so Nothing and novalue (0) are two
    ''' different arguments.
    ''' </summary>
    Function GetMonitoringDefault_(ByVal tstamp As DateTime, ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String, ByVal purposeCode As DefaultPurposeCodeType?, ByVal operatingConditionCode As OperatingConditionCodeType?) As MonitoringDefaultData
    Function GetMonitoringDefaultDPAForQuarter_(ByVal anyDateInQtr As DateTime, ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String, ByVal purposeCode As DefaultPurposeCodeType?, ByVal operatingConditionCode As OperatingConditionCodeType?) As DPA(Of MonitoringDefaultData)
    Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String, ByVal purposeCode As DefaultPurposeCodeType?, ByVal operatingConditionCode As OperatingConditionCodeType?, ByVal tstamp As Date) As Boolean
    Function IsMonitoringDefaultDefined_(ByVal parameterCode As DefaultParameterCodeType, ByVal fuelCode As String, ByVal purposeCode As DefaultPurposeCodeType?, ByVal operatingConditionCode As OperatingConditionCodeType?, ByVal beginTStamp As Date, ByVal endTStamp As Date) As Boolean
    ''' <summary>
    ''' Both overloads take a span scale and differ only in the type of the second parameter; the
    ''' two enums do not line up by number (FLOW is 4 in ComponentTypeCodeType, 1 in
    ''' SpanComponentTypeCodeType), so convert between them by name, never with CType of the
    ''' integer.
    ''' </summary>
    Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As Date, ByVal componentType As ComponentTypeCodeType, ByVal scaleCode As SpanScaleCodeType) As DPA(Of MonitoringSpanData)
    Function GetMonitoringSpanDPAForQuarter_(ByVal anyDateInQtr As Date, ByVal parameterCode As SpanComponentTypeCodeType, ByVal scaleCode As SpanScaleCodeType) As DPA(Of MonitoringSpanData)
    ''' <summary>
    ''' FindMonitorLoad_ answers for one instant; GetMonitoringLoadDPAForQuarter_ answers for the
    ''' quarter that contains any given date.
    ''' </summary>
    Function FindMonitorLoad_(ByVal tstamp As Date) As MonitoringLoadData
    Function GetMonitoringLoadDPAForQuarter_(ByVal anyDateInQtr As DateTime) As DPA(Of MonitoringLoadData)
    ''' <summary>
    ''' monSysFilter is none (0, also spelled Default), DisallowPB or AllowOnlyPB; componentBasis is
    ''' nullable, so Nothing is a separate argument from BasisCodeType.novalue.
    ''' </summary>
    Function DoesMonSystemTypeUseComponentType_(ByVal anyDateInQtr As DateTime, ByVal monSysType As SystemTypeCodeType, ByVal monSysFilter As MonSysFilter, ByVal componentType As ComponentTypeCodeType, ByVal componentBasis As BasisCodeType?) As Boolean
    ''' <summary>
    ''' Three overloads: no date, one instant, or a begin-to-end range placed before the parameter
    ''' code; all return fuel codes as strings.
    ''' </summary>
    Function GetFuelsInMonitorDefaultData_(ByVal parameterCode As DefaultParameterCodeType, ByVal purposeCode As DefaultPurposeCodeType?, ByVal opConditionCode As OperatingConditionCodeType?) As List(Of String)
    Function GetFuelsInMonitorDefaultData_(ByVal tstamp As DateTime, ByVal parameterCode As DefaultParameterCodeType, ByVal purposeCode As DefaultPurposeCodeType?, ByVal opConditionCode As OperatingConditionCodeType?) As List(Of String)
    Function GetFuelsInMonitorDefaultData_(ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime, ByVal parameterCode As DefaultParameterCodeType, ByVal purposeCode As DefaultPurposeCodeType?, ByVal opConditionCode As OperatingConditionCodeType?) As List(Of String)
    Function IsNonGasOilFuelMissingDataDefaultDefined_(ByVal beginTStamp As DateTime, ByVal endTStamp As DateTime) As Boolean

End Interface
