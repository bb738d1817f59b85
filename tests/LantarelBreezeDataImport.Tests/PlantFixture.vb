Imports DIWrapper = Lantarel.Common.CedarAxBridge.DIWrapper
Imports System.IO
Imports Lantarel.Breeze.XmlMonPlan

''' <summary>
''' One test's plant: a monitoring plan (ORIS 1234, unit 1 with SO2 analyzer A01 of span 500 in
''' system 100, common stack CS001) in the bridge tests' host data folder, whose DAHS 1 (site
''' PLANT1) has CeDAR unit 1 as EDR unit 1. Messages raised meanwhile are kept.
''' </summary>
Public Class PlantFixture
    Inherits TestHost

    Public ReadOnly Plan As MonitoringPlan

    Private Const PlanXml As String =
        "<?xml version=""1.0"" encoding=""utf-8""?><MonitoringPlan><ORISCode>1234</ORISCode><Version>1.2</Version>" &
        "<UnitStackConfigurationData><StackPipeID>CS001</StackPipeID><UnitID>1</UnitID><BeginDate>2019-01-01</BeginDate></UnitStackConfigurationData>" &
        "<MonitoringLocationData><UnitID>1</UnitID><UnitData><NonLoadBasedIndicator>0</NonLoadBasedIndicator>" &
        "<MonitoringMethodData><ParameterCode>SO2</ParameterCode><MonitoringMethodCode>CEM</MonitoringMethodCode><SubstituteDataCode>SPTS</SubstituteDataCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringMethodData>" &
        "<MonitoringSpanData><ComponentTypeCode>SO2</ComponentTypeCode><SpanScaleCode>H</SpanScaleCode><SpanValue>500</SpanValue><FullScaleRange>500</FullScaleRange>" &
        "<SpanUnitsOfMeasureCode>PPM</SpanUnitsOfMeasureCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSpanData>" &
        "<ComponentData><ComponentID>A01</ComponentID><ComponentTypeCode>SO2</ComponentTypeCode><SampleAcquisitionMethodCode>DAHS</SampleAcquisitionMethodCode><BasisCode>W</BasisCode></ComponentData>" &
        "<MonitoringSystemData><MonitoringSystemID>100</MonitoringSystemID><SystemTypeCode>SO2</SystemTypeCode><SystemDesignationCode>P</SystemDesignationCode><FuelCode>NFS</FuelCode><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour>" &
        "<MonitoringSystemComponentData><ComponentID>A01</ComponentID><BeginDate>2019-01-01</BeginDate><BeginHour>0</BeginHour></MonitoringSystemComponentData></MonitoringSystemData>" &
        "</UnitData></MonitoringLocationData>" &
        "<MonitoringLocationData><StackPipeID>CS001</StackPipeID><StackPipeData><ActiveDate>2019-01-01</ActiveDate></StackPipeData></MonitoringLocationData></MonitoringPlan>"

    Public Sub New()
        WriteTable("units", "Unit=1" & vbTab & "ORIS=1234" & vbTab & "EDRUnitID=1")
        File.WriteAllText(Path.Combine(Root, "plan.xml"), PlanXml)
        Dim wrapper As New MonPlanWrapper()
        wrapper.ReadFromFile(Path.Combine(Root, "plan.xml"))
        Plan = wrapper.RawMP
    End Sub

    ''' <summary>
    ''' A host table file: one row per line, tab-separated Name=Value fields.
    ''' </summary>
    Public Sub WriteTable(ByVal table As String, ByVal ParamArray rows As String())
        File.WriteAllLines(Path.Combine(DataFolder(1), table & ".txt"), rows)
    End Sub

    ''' <summary>
    ''' The DI as the Breeze programs open it for a version 5 host.
    ''' </summary>
    Public Function OpenDI() As DIWrapper
        Return New DIWrapper("PLANT1", "", "config", "data", "", "", "Breeze")
    End Function

    Public Function HasMessage(ByVal id As String, ByVal detail As String) As Boolean
        Return Messages.Any(Function(m) m.SourceLocation = id AndAlso m.DetailText.Contains(detail))
    End Function
End Class
