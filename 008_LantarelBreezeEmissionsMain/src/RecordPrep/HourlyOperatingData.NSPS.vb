' Builds the base hourly operating records for a quarter from in-memory hourly DPAs. Other record
' builders later find these records and attach values to them. CreateRecords visits each
' unit/stack/pipe in the monitoring plan. For each one, the nested ReportKeysAndDPAs holder
' assembles the parameter keys and looks up the DPAs. CreateRecords_OneUnit then creates one
' record per hourly index of the operating time DPA. Operating time is the only required series.
' Load, load range, F-factors, fuel code and MATS fields are filled only when their DPA exists and
' the hour has operating time above zero.
Option Explicit On 
Option Strict On
Option Infer On

Imports Lantarel.Common.General
Imports Lantarel.Breeze.Common
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.OfficialData
Imports Lantarel.Breeze.EmissionsMain.UtilityFuncs
Imports Lantarel.Breeze.XmlEmissions

Namespace Lantarel.Breeze.EmissionsMain.RecordPrep

  ''' <summary>
  ''' Create HourlyOperatingData records from in-memory (not XML file) hourly data.
  ''' We report an hour only if the unit is operating (id est: non-zero unit operating time).
  ''' </summary>
  ''' <remarks></remarks>
  Public Class HourlyOperatingData

#Region "Constructor"

    ' Private constructor prevents class instantiation.
    Private Sub New()
    End Sub


#End Region

#Region "Shared - Create Records From MonitoringPlan"

    Public Shared Function CreateRecords(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As DateTime, ByVal reportHourlyData As DPADictionary, _
                                         ByVal newHODRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
                                         As Boolean

      Dim success As Boolean = True

      Dim lastDateInQuarter As DateTime = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

      ' Loop over all unit/stack/pipes.
      For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()

        ' We report an hour only if the unit is operating (non-zero unit operating time).
        success = success And CreateRecords_OneUnit(mp, usp, firstDateInQuarter, reportHourlyData, newHODRecords)

      Next

      Return success

    End Function


    Private Shared Function CreateRecords_OneUnit(ByVal mp As MonitoringPlan, _
                                                  ByVal usp As IUnitStackPipe, _
                                                  ByVal firstDateInQuarter As DateTime, _
                                                  ByVal reportHourlyData As DPADictionary, _
                                                  ByVal newHODRecords As IList(Of XmlEmissions.HourlyOperatingData)) _
                                                  As Boolean

      Dim success As Boolean = True

      ' A new holder is made per unit/stack/pipe, because its keys and DPAs are specific to that
      ' ID.
      Dim hodkad As New ReportKeysAndDPAs()

      ' Build the keys and get the DPAs from 'reportHourlyData' for a given
      ' hour for the report.
      success = success And hodkad.Setup(mp, usp, firstDateInQuarter, reportHourlyData)

      ' Decides below whether the load bin goes to the common stack load range field or the unit
      ' load range field.
      Dim isCommonPipe As Boolean = UnitStackPipeIDFunctions.IsCommonPipeID(usp.ID_)

      ' Loop is 0-based indexing to match ReportKeysAndDPA
      If success = True Then

        With hodkad

          ' The indexes run 0 to Count-1 of the operating time DPA; all other DPAs are read with
          ' the same index, so they share its hourly timeline.
          For indx As Integer = 0 To .dpaOpTime.Count - 1

            Dim rec As New XmlEmissions.HourlyOperatingData()
            Dim unitOpTime As TermiteDecimal = .dpaOpTime.GetValue_Decimal(indx)
            rec.UnitStackPipeID_ = usp.ID_
            rec.DateHour_ = .dpaOpTime.TimestampForIndex(indx)
            ' Every record carries the ID, the hour and the operating time, whether or not the
            ' unit operated.
            rec.OperatingTime_ = .dpaOpTime.GetValue_Decimal(indx)

            ' Report a record for hour only if the unit was operating during the hour.
            If unitOpTime.ValueOrZero > 0 Then

              If .dpaLoad IsNot Nothing Then
                rec.HourLoad_ = .dpaLoad.GetValue_Decimal(indx)
              End If


              If .dpaMonPlanLoad IsNot Nothing Then
                ' The units of measure come from the monitoring plan load data for this hour,
                ' taken from the quarter's monitoring load DPA.
                rec.LoadUnitsOfMeasureCode_ = .dpaMonPlanLoad.GetValue(indx).MaximumLoadUnitsOfMeasureCode.ToString
              End If

              If Not isCommonPipe Then
                If .dpaLoadBin IsNot Nothing Then
                  rec.LoadRange_ = .dpaLoadBin.GetValue_Decimal(indx)
                End If
              Else
                If .dpaLoadBin IsNot Nothing Then
                  ' For a common pipe ID, the same load bin value is stored as the common stack
                  ' load range instead of the unit load range.
                  rec.CommonStackLoadRange_ = .dpaLoadBin.GetValue_Decimal(indx)
                End If
              End If


              If .dpaFcFactor IsNot Nothing Then
                rec.FcFactor_ = .dpaFcFactor.GetValue_Decimal(indx)
              End If


              If .dpaFdFactor IsNot Nothing Then
                rec.FdFactor_ = .dpaFdFactor.GetValue_Decimal(indx)
              End If


              If .dpaFwFactor IsNot Nothing Then
                rec.FwFactor_ = .dpaFwFactor.GetValue_Decimal(indx)
              End If


              If .dpaFuelCode IsNot Nothing Then
                rec.FuelCode_ = CStr(.dpaFuelCode.GetValue(indx))
              End If


              If .dpaMATSLoad IsNot Nothing Then
                rec.MATSHourLoad_ = .dpaMATSLoad.GetValue_Decimal(indx)
              End If

              If .dpaMATSOpCode IsNot Nothing Then
                ' The MATS DPA is typed, so the flag value is assigned directly without
                ' conversion.
                rec.MATSStartupShutdownFlag = .dpaMATSOpCode.GetValue(indx)
              End If

            End If

            ' The add is outside the operating time test, so non-operating hours also get a
            ' record, with only the ID, hour and operating time set.
            newHODRecords.Add(rec)

          Next

        End With

      End If

      Return success

    End Function

#End Region

#Region "Class - ReportKeysAndDPAs"

    ''' <summary>
    ''' Holds the keys and DPAs for the report for hour information.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class ReportKeysAndDPAs

      ''' <summary>
      ''' Each key names one series in reportHourlyData for this plant code and unit/stack/pipe ID;
      ''' its DPA field below holds the lookup result.
      ''' </summary>
      Public keyOpTime As String

      Public keyLoad As String
      Public keyLoadBin As String

      Public keyFcFactor As String
      Public keyFdFactor As String
      Public keyFwFactor As String

      Public keyFuelCode As String

      Public keyMATSLoad As String
      Public keyMATSOpCode As String

      Public dpaOpTime As IDPANumeric

      Public dpaLoad As IDPANumeric
      Public dpaLoadBin As IDPANumeric

      Public dpaFcFactor As IDPANumeric
      Public dpaFdFactor As IDPANumeric
      Public dpaFwFactor As IDPANumeric

      ''' <summary>
      ''' Fuel code is held as a plain IDPA because its values are converted to strings, not read as
      ''' decimals.
      ''' </summary>
      Public dpaFuelCode As IDPA

      Public dpaMATSLoad As IDPANumeric
      Public dpaMATSOpCode As DPA(Of XmlEmissions.MATSStartupShutdownFlagType)

      Public dpaMonPlanLoad As DPA(Of XmlMonPlan.MonitoringLoadData)

#Region "Default Indexed Property - IsOpHour"

      Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
        Get
          ' Requires dpaOpTime to be set, which Setup guarantees only when it returns true. A null
          ' value counts as zero, so such an hour is not an operating hour.
          Return (dpaOpTime.GetValue_Decimal(index).ValueOrZero > 0)
        End Get ' IsOpHour
      End Property

#End Region

#Region "Setup Method"

      ''' <summary>
      ''' Only the operating time series is mandatory; every other DPA is simply left Nothing when
      ''' its key is absent. Callers must therefore check each optional field for Nothing before
      ''' using it.
      ''' </summary>
      Public Function Setup(ByVal mp As MonitoringPlan, _
                            ByVal usp As IUnitStackPipe, _
                            ByVal firstDateInQuarter As DateTime, _
                            ByVal reportHourlyData As DPADictionary) _
                           As Boolean

        ' If there are any missing data then return false else return true.
        Dim success As Boolean = True

        ' The plant code is the first part of every key, so the same unit/stack/pipe ID at another
        ' plant maps to different series.
        Dim orisCode As Integer = mp.ORISCode_

        keyOpTime = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
        keyLoad = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Load, Nothing)
        keyLoadBin = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_LoadBin, Nothing)

        keyFcFactor = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FcFactor, Nothing)
        keyFdFactor = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FdFactor, Nothing)
        keyFwFactor = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FwFactor, Nothing)

        keyFuelCode = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_FuelCode, Nothing)

        keyMATSLoad = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSLoad, Nothing)
        keyMATSOpCode = ReportedHourlyData.AssembleKey(orisCode, usp.ID_, ReportedHourlyDataParameterEnum.Unit_MATSSUSDFlag, Nothing)


        dpaOpTime = DirectCast(reportHourlyData.ItemOrNothing(keyOpTime), IDPANumeric)
        If dpaOpTime Is Nothing Then
          ' Raises a warning rather than an error, and the other lookups still run, so the holder
          ' stays fully populated for inspection.
          RaiseMessage(SeverityLevel.Warning, "BEM-0251", "Unit/stack/pipe op time data is missing. Can't prepare HourlyOperatingData records.", "Key=" & keyOpTime)
          success = False
        End If

        ' DirectCast throws if a key exists but its DPA is not numeric; an absent key yields
        ' Nothing, which passes through the cast.
        dpaLoad = DirectCast(reportHourlyData.ItemOrNothing(keyLoad), IDPANumeric)
        dpaLoadBin = DirectCast(reportHourlyData.ItemOrNothing(keyLoadBin), IDPANumeric)

        dpaFcFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFcFactor), IDPANumeric)
        dpaFdFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFdFactor), IDPANumeric)
        dpaFwFactor = DirectCast(reportHourlyData.ItemOrNothing(keyFwFactor), IDPANumeric)
        dpaFuelCode = reportHourlyData.ItemOrNothing(keyFuelCode)

        dpaMATSLoad = DirectCast(reportHourlyData.ItemOrNothing(keyMATSLoad), IDPANumeric)
        ' TryCast turns a present value of another DPA type into Nothing, so the MATS flag is
        ' treated as absent instead of throwing.
        dpaMATSOpCode = TryCast(reportHourlyData.ItemOrNothing(keyMATSOpCode), DPA(Of XmlEmissions.MATSStartupShutdownFlagType))

        ' The load DPA comes from the unit/stack/pipe's monitoring plan, not from
        ' reportHourlyData, and covers the quarter beginning on firstDateInQuarter.
        dpaMonPlanLoad = usp.GetMonitoringLoadDPAForQuarter_(firstDateInQuarter)

        Return success

      End Function

#End Region


    End Class

#End Region

  End Class

End Namespace
