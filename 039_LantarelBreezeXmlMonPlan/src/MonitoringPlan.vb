Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports Lantarel.Breeze
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General


''' <summary>
''' The root class, this is the monitoring plan.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class MonitoringPlan

    ''' <summary>
    ''' The numeric values rise with the schema version, so ordered comparisons between members
    ''' follow version order. Unknown is 0, the default for an unset value.
    ''' </summary>
    Public Enum MonPlanSchemaVersionType_ As Integer
        ''' <summary>
        ''' We don't have any idea what version this is.
        ''' </summary>
        Unknown = 0
        V10 = 10
        V11 = 11
        V12 = 12
    End Enum

#Region " XML fields"

    Private oRISCodeField As String

    Private versionField As String

    ''' <summary>
    ''' Comments on periods of time.
    ''' </summary>
    Private monitoringPlanCommentDataField As List(Of MonitoringPlanCommentData) = New List(Of MonitoringPlanCommentData)

    ''' <summary>
    ''' These lists start non-empty-capable so every query can iterate without a Nothing check.
    ''' Assigning Nothing through a setter would make those loops throw.
    ''' </summary>
    Private unitStackConfigurationDataField As List(Of UnitStackConfigurationData) = New List(Of UnitStackConfigurationData)

    Private monitoringLocationDataField As List(Of MonitoringLocationData) = New List(Of MonitoringLocationData)

#End Region

    ''' <summary>
    ''' This value is written on every serialization. Reading a file that carries the attribute
    ''' replaces it; otherwise this default stays.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="noNamespaceSchemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
    Public noNamespaceSchemaLocation As String = "C:\Program Files\PQA\ECMPS\XML\MonitoringPlan.xsd"

    ''' <summary>
    ''' These flags are never read from or written to the plan XML. A freshly loaded plan always
    ''' holds the initial values below.
    ''' </summary>
    <System.NonSerialized(), XmlIgnore()> Public ReportsOfflineCals_ As Boolean = False
    <System.NonSerialized(), XmlIgnore()> Public ReportsOzoneSeasonOnly_ As Boolean = False
    <System.NonSerialized(), XmlIgnore()> Public ReportsOzoneSeasonSummaryValues_ As Boolean = False
    ''' <summary>
    ''' Acid Rain Program reporting is the one flag assumed on by default.
    ''' </summary>
    <System.NonSerialized(), XmlIgnore()> Public ReportsAcidRainProgram_ As Boolean = True

    ''' <summary>
    ''' The XML type is xs:integer, but the value is kept as text. ORISCode_ supplies the parsed
    ''' number.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property ORISCode() As String
        Get
            Return Me.oRISCodeField
        End Get
        Set(ByVal value As String)
            Me.oRISCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' With IsNullable False, a Nothing Version is left out of the output rather than written as
    ''' nil.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=False)> _
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringPlanCommentData")> _
    Public Property MonitoringPlanCommentData() As List(Of MonitoringPlanCommentData)
        Get
            Return Me.monitoringPlanCommentDataField
        End Get
        Set(ByVal value As List(Of MonitoringPlanCommentData))
            Me.monitoringPlanCommentDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("UnitStackConfigurationData")> _
    Public Property UnitStackConfigurationData() As List(Of UnitStackConfigurationData)
        Get
            Return Me.unitStackConfigurationDataField
        End Get
        Set(ByVal value As List(Of UnitStackConfigurationData))
            Me.unitStackConfigurationDataField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MonitoringLocationData")> _
    Public Property MonitoringLocationData() As List(Of MonitoringLocationData)
        Get
            Return Me.monitoringLocationDataField
        End Get
        Set(ByVal value As List(Of MonitoringLocationData))
            Me.monitoringLocationDataField = value
        End Set
    End Property

    ''' <summary>
    ''' The schema version is derived only from the exact text of Version. "1.0", "1.1" and "1.2"
    ''' map to V10, V11 and V12. Nothing, empty, padded or differently written text such as "1.00"
    ''' all give Unknown.
    ''' </summary>
    Public Function Version_() As MonPlanSchemaVersionType_
        If String.IsNullOrEmpty(Version) Then
            Return MonPlanSchemaVersionType_.Unknown
        End If
        Select Case Version
            Case "1.0"
                Return MonPlanSchemaVersionType_.V10
            Case "1.1"
                Return MonPlanSchemaVersionType_.V11
            Case "1.2"
                Return MonPlanSchemaVersionType_.V12
            Case Else
                Return MonPlanSchemaVersionType_.Unknown
        End Select
    End Function

    Public Function ORISCode_() As Integer
        Dim oris As Integer = 0
        ' TryParse leaves 0 on failure, so a Nothing, empty, non-numeric or out-of-range ORIS code
        ' gives 0.
        Integer.TryParse(ORISCode, oris)
        Return oris
    End Function

    Public Function FindUnit_(ByVal unitID As String) As UnitData
        For Each location As MonitoringLocationData In Me.MonitoringLocationData
            ' VB string "=" treats Nothing as equal to "". Without the Nothing check, a location
            ' with no unit ID would match an empty unitID argument.
            If Not location.UnitID_ Is Nothing AndAlso location.UnitID_ = unitID Then
                ' A matching location must hold at least one UnitData entry. Only the first entry
                ' is returned, and only for the first matching location.
                Return location.UnitData(0)
            End If
        Next
        Return Nothing
    End Function

    Public Function FindStackPipe_(ByVal stackPipeID As String) As StackPipeData
        For Each location As MonitoringLocationData In Me.MonitoringLocationData
            If Not location.StackPipeID_ Is Nothing AndAlso location.StackPipeID_ = stackPipeID Then
                Return location.StackPipeData(0)
            End If
        Next
        Return Nothing
    End Function

    Public Function FindUnitStackPipe_(ByVal uspID As String) As IUnitStackPipe
        For Each location As MonitoringLocationData In Me.MonitoringLocationData
            ' Within each location the unit ID is tested before the stack/pipe ID. The first
            ' location matching either one wins.
            If Not location.UnitID_ Is Nothing AndAlso location.UnitID_ = uspID Then
                Return location.UnitData(0)
            ElseIf Not location.StackPipeID_ Is Nothing AndAlso location.StackPipeID_ = uspID Then
                Return location.StackPipeData(0)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Return the Unit object if this is a simplex monitor plan, otherwise return nothing.
    ''' </summary>
    Public Function SimplexUnit_() As UnitData
        ' The Count check has to come first. OrElse then stops before MonitoringLocationData(0) is
        ' indexed on an empty list. A plan is simplex only with exactly one location, no
        ' stack/pipe data there, and exactly one unit.
        If Me.MonitoringLocationData.Count <> 1 OrElse (Not Me.MonitoringLocationData(0).StackPipeData Is Nothing AndAlso Me.MonitoringLocationData(0).StackPipeData.Count > 0) OrElse _
           (Me.MonitoringLocationData(0).UnitData Is Nothing OrElse Me.MonitoringLocationData(0).UnitData.Count <> 1) Then
            Return Nothing
        End If
        Return Me.MonitoringLocationData(0).UnitData(0)
    End Function

    ''' <summary>
    ''' A true result needs at least one method of a CEM-type code active at tstamp, on any unit,
    ''' stack or pipe.
    ''' </summary>
    Public Function IsCEMMethodDefined_(ByVal tstamp As DateTime) As Boolean
        For Each usp As IUnitStackPipe In UnitsStacksPipes_()
            For Each method As MonitoringMethodData In usp.MonitoringMethodData
                ' Both ends are inclusive, so a method ending exactly at tstamp still counts.
                If method.BeginDateHour_ <= tstamp AndAlso _
                   method.EndDateHour_ >= tstamp Then
                    Select Case method.MonitoringMethodCode
                        Case MethodCodeType.CALC_NOXR, MethodCodeType.LME, MethodCodeType.HG_SORBENT_MONITOR, MethodCodeType.CEM, MethodCodeType.MWD
                            ' The defined method is a CEM Monitoring Method
                            Return True
                        ' Other method codes are ignored, and the search goes on.
                        Case Else
                    End Select
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Only NOX primary-bypass systems are considered.
    ''' </summary>
    Public Function IsPrimaryBypassMonSystemDefined_(ByVal tstamp As DateTime) As Boolean
        For Each usp As IUnitStackPipe In UnitsStacksPipes_()
            If Not usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, tstamp) Is Nothing Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Is this a simplex monitor plan (containing a single unit)?
    ''' </summary>
    Public Function IsSimplex_() As Boolean
        Return Not SimplexUnit_() Is Nothing
    End Function

    ''' <summary>
    ''' Get all units, stacks, and pipes.
    ''' </summary>
    Public Function UnitsStacksPipes_() As IUnitStackPipe()
        ' A simplex plan returns its single unit directly, without consulting USPIDElementName.
        Dim unit As UnitData = SimplexUnit_()
        If Not unit Is Nothing Then
            Return New IUnitStackPipe() {unit}
        End If

        ' The upper bound is Count - 1, so an empty plan yields a zero-length array and callers
        ' loop zero times.
        Dim allUnitStackPipe(Me.MonitoringLocationData.Count - 1) As IUnitStackPipe
        Dim idx As Integer = 0
        For Each location As MonitoringLocationData In Me.MonitoringLocationData
            ' A location whose element name is neither UnitID nor StackPipeID leaves its slot
            ' Nothing.
            If location.USPIDElementName = USPIDChoiceType.UnitID Then
                allUnitStackPipe(idx) = location.UnitData(0)
            ElseIf location.USPIDElementName = USPIDChoiceType.StackPipeID Then
                allUnitStackPipe(idx) = location.StackPipeData(0)
            End If
            ' idx advances for every location, so slot i always corresponds to location i.
            idx = idx + 1
        Next
        Return allUnitStackPipe
    End Function

    ''' <summary>
    ''' Get an array of unit IDs for the specified stack/pipe ID.
    ''' </summary>
    ''' <param name="spID">Identifies the stack/pipe.</param>
    ''' <returns>A list of strings containing unit IDs.</returns>
    Public Function UnitIDsForStackPipe_(ByVal spID As String) As List(Of String)
        ' The result is never Nothing. IDs are returned once each, in first-seen configuration
        ' order.
        Dim listOfUnitIDs As List(Of String) = New List(Of String)()
        ' An ID that is not a stack/pipe ID returns an empty list rather than failing.
        If UnitStackPipeIDFunctions.IsStackOrPipeID(spID) = False Then
            Return listOfUnitIDs
        End If
        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If config.StackPipeID = spID AndAlso listOfUnitIDs.Contains(config.UnitID) = False Then
                listOfUnitIDs.Add(config.UnitID)
            End If
        Next
        Return listOfUnitIDs
    End Function

    ''' <summary>
    ''' Get an array of unit IDs for the specified stack/pipe ID, at the specified time-stamp.
    ''' </summary>
    ''' <param name="tstamp">The time-stamp.</param>
    ''' <param name="spID">Identifies the stack/pipe.</param>
    ''' <returns>A list of strings containing unit IDs.</returns>
    Public Function UnitIDsForStackPipe_(ByVal spID As String, _
                                         ByVal tstamp As DateTime) As List(Of String)

        Dim listOfUnitIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(spID) = False Then
            Return listOfUnitIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            ' Only configurations active at tstamp contribute.
            If config.StackPipeID = spID AndAlso _
               config.IsConfigurationActive_(tstamp) = True AndAlso _
               listOfUnitIDs.Contains(config.UnitID) = False Then
                listOfUnitIDs.Add(config.UnitID)
            End If
        Next

        Return listOfUnitIDs
    End Function

    ''' <summary>
    ''' Get an array of unit IDs for the specified stack/pipe ID, within the specified time-range.
    ''' Only return units that are active for some portion of the time-range.
    ''' </summary>
    ''' <param name="startTstamp">The start of the time-range.</param>
    ''' <param name="endTstamp">The end of the time-range.</param>
    ''' <param name="spID">Identifies the stack/pipe.</param>
    ''' <returns>A list of strings containing unit IDs.</returns>
    Public Function UnitIDsForStackPipe_(ByVal spID As String, _
                                         ByVal startTstamp As DateTime, _
                                         ByVal endTstamp As DateTime) As List(Of String)
        Dim listOfUnitIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(spID) = False Then
            Return listOfUnitIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            ' A configuration counts if it is active for any part of the range.
            If config.StackPipeID = spID AndAlso _
               config.IsConfigurationActive_(startTstamp, endTstamp) = True AndAlso _
               listOfUnitIDs.Contains(config.UnitID) = False Then
                listOfUnitIDs.Add(config.UnitID)
            End If
        Next

        Return listOfUnitIDs
    End Function

    ''' <summary>
    ''' Get an array of pipe IDs for the specified unit ID.
    ''' </summary>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing pipe IDs.</returns>
    Public Function PipeIDsForUnit_(ByVal uID As String) As List(Of String)
        Dim listOfPipeIDs As List(Of String) = New List(Of String)()
        ' Unit lookups reject stack/pipe IDs, the reverse of the stack/pipe guard, and return an
        ' empty list.
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfPipeIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            ' Stack links are excluded, so only pipe IDs are returned, each once.
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsPipeID(config.StackPipeID) Then

                If (listOfPipeIDs.Contains(config.StackPipeID) = False) Then
                    listOfPipeIDs.Add(config.StackPipeID)
                End If
            End If
        Next
        Return listOfPipeIDs
    End Function

    ''' <summary>
    ''' Get an array of pipe IDs for the specified unit ID, at the specified time-stamp.
    ''' </summary>
    ''' <param name="tstamp">The time-stamp.</param>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing pipe IDs.</returns>
    Public Function PipeIDsForUnit_(ByVal uID As String, _
                                    ByVal tstamp As DateTime) As List(Of String)
        Dim listOfPipeIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfPipeIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsPipeID(config.StackPipeID) AndAlso _
               config.IsConfigurationActive_(tstamp) = True AndAlso _
               (listOfPipeIDs.Contains(config.StackPipeID) = False) Then

                listOfPipeIDs.Add(config.StackPipeID)
            End If
        Next
        Return listOfPipeIDs
    End Function

    ''' <summary>
    ''' Get an array of pipe IDs for the specified unit ID, within the specified time-range.
    ''' Only return pipes that are active for some portion of the time-range.
    ''' </summary>
    ''' <param name="startTstamp">The start of the time-range.</param>
    ''' <param name="endTstamp">The end of the time-range.</param>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing pipe IDs.</returns>
    Public Function PipeIDsForUnit_(ByVal uID As String, _
                                    ByVal startTstamp As DateTime, _
                                    ByVal endTstamp As DateTime) As List(Of String)
        Dim listOfPipeIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfPipeIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsPipeID(config.StackPipeID) AndAlso _
               config.IsConfigurationActive_(startTstamp, endTstamp) = True AndAlso _
               (listOfPipeIDs.Contains(config.StackPipeID) = False) Then

                listOfPipeIDs.Add(config.StackPipeID)
            End If
        Next
        Return listOfPipeIDs
    End Function

    ''' <summary>
    ''' Get an array of stack IDs for the specified unit ID.
    ''' </summary>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing stack IDs.</returns>
    Public Function StackIDsForUnit_(ByVal uID As String) As List(Of String)
        Dim listOfStackIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfStackIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            ' Pipe links are excluded, so only stack IDs are returned, each once.
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsStackID(config.StackPipeID) AndAlso _
               (listOfStackIDs.Contains(config.StackPipeID) = False) Then

                listOfStackIDs.Add(config.StackPipeID)
            End If
        Next
        Return listOfStackIDs
    End Function

    ''' <summary>
    ''' Get an array of stack IDs for the specified unit ID, at the specified time-stamp.
    ''' </summary>
    ''' <param name="tstamp">The time-stamp.</param>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing stack IDs.</returns>
    Public Function StackIDsForUnit_(ByVal uID As String, _
                                     ByVal tstamp As DateTime) As List(Of String)
        Dim listOfStackIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfStackIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsStackID(config.StackPipeID) AndAlso _
               config.IsConfigurationActive_(tstamp) = True AndAlso _
               (listOfStackIDs.Contains(config.StackPipeID) = False) Then

                listOfStackIDs.Add(config.StackPipeID)
            End If
        Next
        Return listOfStackIDs
    End Function

    ''' <summary>
    ''' Get an array of stack IDs for the specified unit ID, within the specified time-range.
    ''' Only return stacks that are active for some portion of the time-range.
    ''' </summary>
    ''' <param name="startTstamp">The start of the time-range.</param>
    ''' <param name="endTstamp">The end of the time-range.</param>
    ''' <param name="uID">Identifies the unit.</param>
    ''' <returns>A list of strings containing stack IDs.</returns>
    Public Function StackIDsForUnit_(ByVal uID As String, _
                                     ByVal startTstamp As DateTime, _
                                     ByVal endTstamp As DateTime) As List(Of String)
        Dim listOfStackIDs As List(Of String) = New List(Of String)()
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uID) = True Then
            Return listOfStackIDs
        End If

        For Each config As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If config.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsStackID(config.StackPipeID) AndAlso _
               config.IsConfigurationActive_(startTstamp, endTstamp) = True AndAlso _
               (listOfStackIDs.Contains(config.StackPipeID) = False) Then

                listOfStackIDs.Add(config.StackPipeID)
            End If
        Next
        Return listOfStackIDs
    End Function

    ''' <summary>
    ''' Look through the stack/pipe/unit configuration data to see which unit IDs are
    ''' associated with the specified stackID.  Each position in the returned array corresponds
    ''' to a specific position in the array returned by GetQuarterDateTimes_(), which provides
    ''' a range of timestamp values.
    ''' </summary>
    ''' <param name="spID">Look for unit IDs associated with this stack/pipe.</param>
    ''' <param name="anyDateInQuarter">Each position in the returned array corresponds to a specific position in the array returned by GetQuarterDateTimes_(anyDateInQuarter). </param>
    ''' <returns>An array of strings contained the unit IDs valid at each quarter hour.</returns>
    Public Function GetQuarterUnitIDListDPAForStackPipe(ByVal spID As String, _
                                                        ByVal anyDateInQuarter As DateTime) As DPA(Of List(Of String))

        Dim startDate As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter)
        Dim endTime As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQuarter)

        ' The DPA key is the ORIS code, the ID, then the year, "Q" and the quarter number. For
        ' example, ORIS code 1234 in the third quarter gives "1234:<spID>:<year>Q3". A non-numeric
        ' ORIS code shows as 0.
        Dim quarterDpa As DPA(Of List(Of String)) = New DPA(Of List(Of String))("Units IDs associated with a Stack/Pipe", _
                                    startDate, _
                                    String.Format("{0}:{1}:{2}Q{3}", _
                                                  ORISCode_(), spID, anyDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(anyDateInQuarter)))
        ' First build a list of monitoring location data that are active for 
        ' the specified start date.  This is our smallest list of known
        ' monitoring locations.
        Dim activeConfDatas As List(Of UnitStackConfigurationData) = New List(Of UnitStackConfigurationData)()
        ' Only configurations active on the first date of the quarter and tied to this stack/pipe
        ' seed the first slot.
        For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If ucd.IsConfigurationActive_(startDate) AndAlso _
                ucd.StackPipeID = spID Then
                activeConfDatas.Add(ucd)
            End If
        Next
        ' Create a list of unitIDs, and set up the end date for which that list is valid.
        Dim unitIDs As List(Of String) = New List(Of String)()
        ' The list stays valid until the earliest end among the active configurations. For
        ' example, with configurations ending at 06:00 and 18:00, the list is re-examined once the
        ' samples pass 06:00, even if the 18:00 one is still active.
        Dim unitIDEndDate As DateTime? = Nothing
        For Each ucd As UnitStackConfigurationData In activeConfDatas
            If unitIDs.Contains(ucd.UnitID) = False Then
                unitIDs.Add(ucd.UnitID)
            End If
            ' Duplicate unit IDs are collapsed above, but every configuration still takes part in
            ' the end-date minimum.
            If unitIDEndDate Is Nothing OrElse ucd.EndDate_() < unitIDEndDate.Value Then
                unitIDEndDate = ucd.EndDate_()
            End If
        Next
        Dim idx As Integer = 0
        While idx < quarterDpa.Count
            ' Every slot is given the same List instance until the configuration changes. All
            ' quarter-hours in one run share that object, so changing a list read from one slot
            ' changes the others in its run.
            quarterDpa.SetValue(idx, unitIDs)
            idx = idx + 1
            ' idx has already moved on, so this samples the timestamp of the slot filled on the
            ' next pass. On the last pass idx equals quarterDpa.Count, so TimestampForIndex has to
            ' accept one index past the last slot.
            Dim sampleTstamp As DateTime = quarterDpa.TimestampForIndex(idx)

            ' Only look for new units is the active configuration is ending.
            If unitIDEndDate Is Nothing OrElse unitIDEndDate.Value < sampleTstamp Then
                ' The current list of unit IDs is going to expire.
                ' Build a new list of configuration that are active in the next quarter-hour
                activeConfDatas.Clear()
                ' The unit list is rebuilt only when nothing was active (end date Nothing) or the
                ' sample is strictly past the earliest end date. A configuration that starts while
                ' others are still active is not seen until one of them ends. While nothing is
                ' active, every slot rescans the whole configuration list.
                For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
                    If ucd.IsConfigurationActive_(sampleTstamp) AndAlso _
                       ucd.StackPipeID = spID Then
                        activeConfDatas.Add(ucd)
                    End If
                Next
                ' Create a list of unitIDs, and set up the end date for which that list is valid.
                unitIDs = New List(Of String)()
                ' The list was replaced above rather than cleared because earlier slots still hold
                ' the old instance. Resetting the end date lets the minimum be recomputed from the
                ' new set only.
                unitIDEndDate = Nothing
                For Each litem As UnitStackConfigurationData In activeConfDatas
                    If unitIDs.Contains(litem.UnitID) = False Then
                        unitIDs.Add(litem.UnitID)
                    End If
                    If unitIDEndDate Is Nothing OrElse litem.EndDate_() < unitIDEndDate.Value Then
                        unitIDEndDate = litem.EndDate_()
                    End If
                Next
            End If
        End While

        Return quarterDpa
    End Function

    ''' <summary>
    ''' Look through the stack/pipe/unit configuration data to see which pipe IDs are
    ''' associated with the specified unit.  Each position in the returned array corresponds
    ''' to a specific position in the array returned by GetQuarterDateTimes_(), which provides
    ''' a range of timestamp values.
    ''' </summary>
    ''' <param name="uID">Look for pipe IDs associated with this unit.</param>
    ''' <param name="anyDateInQuarter">Each position in the returned array corresponds to a specific position in the array returned by GetQuarterDateTimes_(anyDateInQuarter). </param>
    ''' <returns>An array of strings contained the pipe IDs valid at each quarter hour.</returns>
    Public Function GetQuarterPipeIDListDPAForUnit(ByVal uID As String, _
                                                   ByVal anyDateInQuarter As DateTime) As DPA(Of List(Of String))
        Dim startDate As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter)
        Dim endTime As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQuarter)

        Dim quarterDpa As DPA(Of List(Of String)) = New DPA(Of List(Of String))("Pipe IDs associated with a Unit", _
                                     startDate, _
                                     String.Format("{0}:{1}:{2}Q{3}", _
                                                  ORISCode_(), uID, anyDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(anyDateInQuarter)))

        ' First build a list of monitoring location data that are active for 
        ' the specified start date.  This is our smallest list of known
        ' monitoring locations.
        Dim activeConfDatas As List(Of UnitStackConfigurationData) = New List(Of UnitStackConfigurationData)()
        For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If ucd.IsConfigurationActive_(startDate) AndAlso _
               (ucd.UnitID = uID AndAlso _
                UnitStackPipeIDFunctions.IsPipeID(ucd.StackPipeID)) Then
                activeConfDatas.Add(ucd)
            End If
        Next
        ' Create a list of pipeIDs, and set up the end date for which that list is valid.
        Dim pipeIDs As List(Of String) = New List(Of String)()
        Dim pipeIDEndDate As DateTime? = Nothing
        For Each ucd As UnitStackConfigurationData In activeConfDatas
            If pipeIDs.Contains(ucd.StackPipeID) = False Then
                pipeIDs.Add(ucd.StackPipeID)
            End If
            If pipeIDEndDate Is Nothing OrElse ucd.EndDate_() < pipeIDEndDate.Value Then
                pipeIDEndDate = ucd.EndDate_()
            End If
        Next
        Dim idx As Integer = 0
        While idx < quarterDpa.Count
            ' Consecutive slots share this same list instance until a refresh replaces it.
            quarterDpa.SetValue(idx, pipeIDs)
            idx = idx + 1
            Dim sampleTstamp As DateTime = quarterDpa.TimestampForIndex(idx)

            ' Only look for new pipeIDs is the active configuration is ending.
            If pipeIDEndDate Is Nothing OrElse sampleTstamp >= pipeIDEndDate.Value Then
                ' The current list of unit IDs is going to expire.
                ' Build a new list of configuration that are active in the next quarter-hour
                activeConfDatas.Clear()
                ' Unlike the unit version, this refreshes as soon as the sample reaches the
                ' earliest end date (>=), not only after passing it. The slot-sharing and
                ' single-pass rules described for units apply here too.
                For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
                    If ucd.IsConfigurationActive_(sampleTstamp) AndAlso _
                       (ucd.UnitID = uID AndAlso _
                        UnitStackPipeIDFunctions.IsPipeID(ucd.StackPipeID)) Then
                        activeConfDatas.Add(ucd)
                    End If
                Next
                ' Create a list of unitIDs, and set up the end date for which that list is valid.
                pipeIDs = New List(Of String)()
                ' A new list is needed, not Clear(), because earlier slots keep the previous
                ' instance.
                pipeIDEndDate = Nothing
                For Each litem As UnitStackConfigurationData In activeConfDatas
                    If pipeIDs.Contains(litem.StackPipeID) = False Then
                        pipeIDs.Add(litem.StackPipeID)
                    End If
                    If pipeIDEndDate Is Nothing OrElse litem.EndDate_() < pipeIDEndDate.Value Then
                        pipeIDEndDate = litem.EndDate_()
                    End If
                Next
            End If
        End While

        Return quarterDpa
    End Function

    ''' <summary>
    ''' Look through the stack/pipe/unit configuration data to see which stack IDs are
    ''' associated with the specified unit.  Each position in the returned array corresponds
    ''' to a specific position in the array returned by GetQuarterDateTimes_(), which provides
    ''' a range of timestamp values.
    ''' </summary>
    ''' <param name="uID">Look for stack IDs associated with this unit.</param>
    ''' <param name="anyDateInQuarter">Each position in the returned array corresponds to a specific position in the array returned by GetQuarterDateTimes_(anyDateInQuarter). </param>
    ''' <returns>An array of strings contained the stack IDs valid at each quarter hour.</returns>
    Public Function GetQuarterStackIDListDPAForUnit(ByVal uID As String, _
                                                    ByVal anyDateInQuarter As DateTime) As DPA(Of List(Of String))
        Dim startDate As DateTime = CalendarRoutines.GetFirstDateInQuarter(anyDateInQuarter)
        Dim endTime As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(anyDateInQuarter)

        Dim quarterDpa As DPA(Of List(Of String)) = New DPA(Of List(Of String))("Pipe IDs associated with a Unit", _
                                    startDate, _
                                    String.Format("{0}:{1}:{2}Q{3}", _
                                                 ORISCode_(), uID, anyDateInQuarter.Year, CalendarRoutines.GetQuarterNumber(anyDateInQuarter)))

        ' First build a list of monitoring location data that are active for 
        ' the specified start date.  This is our smallest list of known
        ' monitoring locations.
        Dim activeConfDatas As List(Of UnitStackConfigurationData) = New List(Of UnitStackConfigurationData)()
        For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
            If ucd.IsConfigurationActive_(startDate) AndAlso _
               ucd.UnitID = uID AndAlso _
               UnitStackPipeIDFunctions.IsStackID(ucd.StackPipeID) Then
                activeConfDatas.Add(ucd)
            End If
        Next
        ' Create a list of stackIDs, and set up the end date for which that list is valid.
        Dim stackIDs As List(Of String) = New List(Of String)()
        Dim stackIDEndDate As DateTime? = Nothing
        For Each ucd As UnitStackConfigurationData In activeConfDatas
            If stackIDs.Contains(ucd.StackPipeID) = False Then
                stackIDs.Add(ucd.StackPipeID)
            End If
            If stackIDEndDate Is Nothing OrElse ucd.EndDate_() < stackIDEndDate.Value Then
                stackIDEndDate = ucd.EndDate_()
            End If
        Next
        Dim idx As Integer = 0
        While idx < quarterDpa.Count
            ' Consecutive slots share this same list instance until a refresh replaces it.
            quarterDpa.SetValue(idx, stackIDs)
            idx = idx + 1
            Dim sampleTstamp As DateTime = quarterDpa.TimestampForIndex(idx)


            ' Only look for new unit IDs is the active configuration is ending.
            If stackIDEndDate Is Nothing OrElse sampleTstamp >= stackIDEndDate.Value Then
                ' The current list of unit IDs is going to expire.
                ' Build a new list of configuration that are active in the next quarter-hour
                activeConfDatas.Clear()
                ' Refreshes once the sample reaches the earliest end date. A stack linked while
                ' another stays active is picked up only after that end.
                For Each ucd As UnitStackConfigurationData In Me.UnitStackConfigurationData
                    If ucd.IsConfigurationActive_(sampleTstamp) AndAlso _
                       (ucd.UnitID = uID AndAlso _
                        UnitStackPipeIDFunctions.IsStackID(ucd.StackPipeID)) Then
                        activeConfDatas.Add(ucd)
                    End If
                Next
                ' Create a list of unitIDs, and set up the end date for which that list is vald.
                stackIDs = New List(Of String)()
                ' A new list is needed, not Clear(), because earlier slots keep the previous
                ' instance.
                stackIDEndDate = Nothing
                For Each litem As UnitStackConfigurationData In activeConfDatas
                    If stackIDs.Contains(litem.StackPipeID) = False Then
                        stackIDs.Add(litem.StackPipeID)
                    End If
                    If stackIDEndDate Is Nothing OrElse litem.EndDate_() < stackIDEndDate.Value Then
                        stackIDEndDate = litem.EndDate_()
                    End If
                Next
            End If
        End While

        Return quarterDpa
    End Function

    ''' <summary>
    ''' Add a new monitor location to all appropriate lists for the MonitoringPlan.
    ''' </summary>
    ''' <param name="uspID">The unique unit/stack/pipe ID for the new monitor location.</param>
    ''' <returns>The interface for the newly created monitoring location.</returns>
    Public Function AddMonitorLocation_(ByVal uspID As String) As IUnitStackPipe
        ' Repeated calls with one ID are idempotent. The existing unit or stack/pipe is returned
        ' whatever kind the ID looks like.
        Dim uspi As IUnitStackPipe = FindUnitStackPipe_(uspID)
        If Not uspi Is Nothing Then
            ' Already exists, just return it
            Return uspi
        End If

        Dim mld As MonitoringLocationData = New MonitoringLocationData()
        mld.USPID = uspID
        ' The location joins the plan before its unit or stack/pipe entry is attached. A freshly
        ' constructed MonitoringLocationData must already have non-Nothing UnitData and
        ' StackPipeData lists.
        Me.MonitoringLocationData.Add(mld)

        ' Any ID that is not recognised as a stack or pipe is treated as a unit.
        If UnitStackPipeIDFunctions.IsStackOrPipeID(uspID) = False Then
            Dim ud As UnitData = New UnitData()
            ud.PostConstructorFixup_(uspID)
            mld.UnitData.Add(ud)
            Return ud
        End If

        Dim sp As StackPipeData = New StackPipeData()
        sp.PostConstructorFixup_(uspID)
        mld.StackPipeData.Add(sp)
        Return sp
    End Function

    Public Function IsLKUsagePeriodValid(ByVal lkPeriod As ILKAnalyzerUsagePeriod) As Boolean
        Dim errorDetected As Boolean = False
        Dim uspi As IUnitStackPipe = FindUnitStackPipe_(lkPeriod.UnitStackID)
        ' With no matching location, the method returns False at once and no component checks run.
        If uspi Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0022", _
                         "Can't find unit/stack/pipe ID in monitor plan.", _
                         "ID=" & lkPeriod.UnitStackID)
            Return False
        End If

        Dim lkcd As ComponentData = uspi.FindComponent_(lkPeriod.LikeKindCID)
        Dim pricd As ComponentData = uspi.FindComponent_(lkPeriod.OriginalCID)
        ' Only the first failing check is reported, because each case is an ElseIf. The not-found
        ' checks must stay ahead of the type checks, which dereference both lkcd and pricd.
        If lkcd Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0023", _
                         String.Format("Can't find like-kind CID '{0}' in monitor plan. Can't validate like-kind analyzer usage.", lkPeriod.LikeKindCID), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        ElseIf pricd Is Nothing Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0025", _
                         String.Format("Can't find CID '{0}' in monitor plan. Can't validate like-kind analyzer usage.", lkPeriod.OriginalCID), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        ElseIf Not lkcd.IsLKComponent_() Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0025", _
                         String.Format("Component '{0}' is not a like-kind component. Can't validate like-kind analyzer usage.", lkPeriod.OriginalCID), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        ElseIf lkcd.ComponentTypeCode <> pricd.ComponentTypeCode Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0026", _
                         String.Format("{0} component '{1}' cannot be used as a like-kind replacement for {2} component '{3}'. The components are not of the same type. Can't validate like-kind analyzer usage.", _
                                       lkcd.ComponentTypeCode.ToString(), lkPeriod.LikeKindCID, pricd.ComponentTypeCode.ToString(), lkPeriod.OriginalCID), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "PrimaryCID=" & lkPeriod.OriginalCID, _
                         "LKType=" & lkcd.ComponentTypeCode, _
                         "PrimaryType=" & pricd.ComponentTypeCode)
            errorDetected = True
        ElseIf pricd.ComponentTypeCode = ComponentTypeCodeType.O2 AndAlso pricd.BasisCode = BasisCodeType.UNDEFINED Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0027", _
                         String.Format("Moisture basis is not defined for {0} component '{1}'. Can't validate like-kind analyzer usage.", _
                                       pricd.ComponentTypeCode.ToString(), pricd.CID_()), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        ElseIf lkcd.ComponentTypeCode = ComponentTypeCodeType.O2 AndAlso lkcd.BasisCode = BasisCodeType.UNDEFINED Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0028", _
                         String.Format("Moisture basis is not defined for {0} component '{1}'. Can't validate like-kind analyzer usage.", _
                                       lkcd.ComponentTypeCode.ToString(), lkcd.CID_()), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        ElseIf lkcd.ComponentTypeCode <> ComponentTypeCodeType.CO2 AndAlso _
               lkcd.ComponentTypeCode <> ComponentTypeCodeType.NOX AndAlso _
               lkcd.ComponentTypeCode <> ComponentTypeCodeType.O2 AndAlso _
               lkcd.ComponentTypeCode <> ComponentTypeCodeType.SO2 Then
            ' This is reached only when the type is none of CO2, NOX, O2 or SO2. Since the types
            ' already match, this also restricts the primary component.
            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0029", _
                         String.Format("Component '{1}' is of type '{0}', but that component type is not allowed for like-kind components. Can't validate like-kind analyzer usage.", _
                                       lkcd.ComponentTypeCode.ToString(), lkcd.CID_()), _
                         "LKCID=" & lkPeriod.LikeKindCID, _
                         "CID=" & lkPeriod.OriginalCID, _
                         "Start=" & lkPeriod.FirstDateHour)
            errorDetected = True
        End If

        ' The period is accepted only if one system spans the whole period and holds both
        ' components. Each component's association with that system must also cover the whole
        ' period.
        If Not errorDetected Then
            Dim systemFound As Boolean = False
            For Each ms As MonitoringSystemData In uspi.MonitoringSystemData()
                ' Both bounds are inclusive. A system that starts or ends partway through the
                ' period is skipped without a message.
                If ms.BeginDateHour_() <= lkPeriod.FirstDateHour AndAlso _
                   ms.EndDateHour_() >= lkPeriod.LastDateHour Then
                    Dim lkmsc As MonitoringSystemComponentData = Nothing
                    Dim primsc As MonitoringSystemComponentData = Nothing
                    For Each msc As MonitoringSystemComponentData In ms.MonitoringSystemComponentData()
                        ' Because this is an ElseIf, equal like-kind and original CIDs fill only
                        ' lkmsc, so no system qualifies. If a CID appears twice in one system, its
                        ' last entry wins.
                        If msc.CID_() = lkPeriod.LikeKindCID Then
                            lkmsc = msc
                        ElseIf msc.CID_() = lkPeriod.OriginalCID Then
                            primsc = msc
                        End If
                    Next
                    If Not (primsc Is Nothing) AndAlso Not (lkmsc Is Nothing) Then
                        ' Not (End < Last) is the same as End >= Last, so the association may end
                        ' exactly on the last hour.
                        Dim lkCheck As Boolean = (lkmsc.BeginDateHour_() <= lkPeriod.FirstDateHour) AndAlso Not (lkmsc.EndDateHour_() < lkPeriod.LastDateHour)
                        Dim primaryCheck As Boolean = (primsc.BeginDateHour_() <= lkPeriod.FirstDateHour) AndAlso Not (primsc.EndDateHour_() < lkPeriod.LastDateHour)
                        If lkCheck AndAlso primaryCheck Then
                            systemFound = True
                            Exit For
                        End If

                        ' These warnings are raised for each failing system, and the search goes
                        ' on. They can appear even when a later system passes, and they do not by
                        ' themselves set errorDetected.
                        If Not lkCheck Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0030", _
                                         String.Format("Monitoring system '{0}' contains both primary component '{1}' and like-kind component '{2}'. " & _
                                                       "The like-kind component is associated with the monitoring system for {3} thru {4}, but the user is attempting to use the LK component for {5} thru {6}.", _
                                                       ms.MID_, lkPeriod.OriginalCID, lkPeriod.LikeKindCID, lkmsc.BeginDateHour_, lkmsc.EndDateHour_, lkPeriod.FirstDateHour, lkPeriod.LastDateHour))
                        End If
                        If Not primaryCheck Then
                            MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0031", _
                                         String.Format("Monitoring system '{0}' contains both primary component '{1}' and like-kind component '{2}'. " & _
                                                       "The primary component is associated with the monitoring system for {3} thru {4}, but the user is attempting to use the LK component for {5} thru {6}.", _
                                                       ms.MID_, lkPeriod.OriginalCID, lkPeriod.LikeKindCID, primsc.BeginDateHour_, primsc.EndDateHour_, lkPeriod.FirstDateHour, lkPeriod.LastDateHour))
                        End If
                    End If
                End If
            Next
            ' errorDetected is set only when no system passed both coverage checks.
            If Not systemFound Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning_A, "BXMP-0032", _
                             String.Format("Can't find a monitoring system that contains both primary component '{0}' and like-kind component '{1}'. Can't validate like-kind analyzer usage.", _
                                           lkPeriod.OriginalCID, lkPeriod.LikeKindCID))
                errorDetected = True
            End If
        End If
        Return Not errorDetected
    End Function

    ''' <summary>
    ''' This depends only on the ozone-season-only flag, not on ReportsOzoneSeasonSummaryValues_.
    ''' </summary>
    Public Function ReportsAnnualSummaryValues_() As Boolean
        Return Not ReportsOzoneSeasonOnly_
    End Function

End Class
