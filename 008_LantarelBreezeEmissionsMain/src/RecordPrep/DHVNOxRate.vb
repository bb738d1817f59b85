' Builds NOx emission rate derived hourly value records and attaches them to hourly operating
' records that already exist, working one unit, stack or pipe at a time. CreateRecords walks the
' units/stacks/pipes in the monitoring plan and hands each one to CreateRecords_OneUSP. That
' method first has a ReportKeysAndDPAs instance fetch the cached hourly arrays from the report
' dictionary, keyed by the plan's ORIS code, the unit ID and a parameter. The hourly loop then
' reads every array at the position of the op-time array, skips non-operating hours, and takes
' either the standard NOx rate branch or the Appendix E branch, depending on the method active at
' that hour. Failures are gathered into one Boolean result rather than ending the run.
Namespace Lantarel.Breeze.EmissionsMain.RecordPrep
Public Class DHVNOxRate
#Region " Constructor - Declarations - Properties "
   Private Sub New()
      ' Do nothing.
      ' This is a static class.
   End Sub
#End Region '" Constructor - Declarations - Properties "

#Region " Create HodRecords Function "
   ''' <summary>
   ''' Returns True only when every unit/stack/pipe succeeds. VB's And on Booleans does not
   ''' short-circuit, so a failure in one unit still lets every later unit be processed and add its
   ''' records to the items of hodRecords.
   ''' </summary>
   Public Shared Function CreateRecords(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                                        ByVal firstDateInQuarter As DateTime, _
                                        ByVal reportHourlyData As Common.General.DPADictionary, _
                                        ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData)) As Boolean
      Dim returnGood As Boolean
      returnGood = True
      Dim lastDateInQuarter As DateTime
      lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim u As Breeze.XmlMonPlan.IUnitStackPipe
      For Each u In mp.UnitsStacksPipes_
         returnGood = returnGood And CreateRecords_OneUSP(mp, u, firstDateInQuarter, reportHourlyData, hodRecords)
      Next
      Return returnGood
   End Function 'CreateRecords
#End Region '" Create HodRecords Function "

#Region " Create Records for One USP Function "
   ''' <summary>
   ''' Returns False when Setup reports a missing array or when an operating hour has no matching
   ''' operating record or lacks a required array. A unit whose op time is zero for every hour
   ''' returns True and adds nothing.
   ''' </summary>
   Private Shared Function CreateRecords_OneUSP(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                                              ByVal usp As Breeze.XmlMonPlan.IUnitStackPipe, _
                                              ByVal firstDateInQuarter As DateTime, _
                                              ByVal reportHourlyData As Common.General.DPADictionary, _
                                              ByVal hodRecords As IList(Of Breeze.XmlEmissions.HourlyOperatingData)) As Boolean
      Dim returnGood As Boolean
      returnGood = True
      Dim lastDateInQuarter As DateTime
      lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)
      Dim keysAndDPAs As New ReportKeysAndDPAs
      ' Setup must run before anything below, because every array this loop reads comes from its
      ' fields. A False result, which comes with its error messages already raised, is remembered
      ' but does not stop record creation.
      returnGood = returnGood And keysAndDPAs.Setup(mp, usp, firstDateInQuarter, reportHourlyData)
      ' A missing op-time array has already made returnGood False inside Setup, so this early
      ' return keeps that failure.
      If (keysAndDPAs.dpaUnitTime Is Nothing) OrElse (keysAndDPAs.dpaUnitTime.IsAnyValueNonZero = False) Then
         Return returnGood ' Op time data is missing, or this unit/stack/pipe was not active during this quarter.
      End If

      ' Create a HodRecord for each operating hour.
      Dim iEnd As Integer
      ' The op-time array sets the hour range, and index i is taken to mean the same hour in every
      ' other array read below.
      iEnd = keysAndDPAs.dpaUnitTime.Count - 1
      Dim i As Integer
      For i = 0 To iEnd
         Dim timestamp As DateTime
         timestamp = keysAndDPAs.dpaUnitTime.TimestampForIndex(i)
         If (keysAndDPAs.IsOpHour(i) = False) Then Continue For ' Only creating records for operating hours.
         Dim hodRecord As Breeze.XmlEmissions.HourlyOperatingData
         ' Nothing means there is no operating record for this unit and hour. The hour is counted
         ' as a failure without a message, and the loop moves on to the next hour.
         hodRecord = FindHODRecord(usp.ID_, timestamp, i, hodRecords)
         If (hodRecord Is Nothing) Then
            returnGood = False
            Continue For
         End If

         ' The method is tested at this exact hour, unlike Setup, which tests the whole quarter. A
         ' method change inside the quarter therefore switches branches hour by hour. When both
         ' methods are defined, the standard branch wins through the ElseIf. When neither is
         ' defined, the hour gets no NOx rate record.
         Dim isNOxRateDefined As Boolean
         isNOxRateDefined = usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.TotalNOx, timestamp)
         Dim isNOxRateAEDefined As Boolean
         isNOxRateAEDefined = usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.TotalNOx_AE, timestamp)

         If (isNOxRateDefined = True) Then ' NOx rate without APPE-E
            ' If any of these arrays is missing, every operating hour fails here without a message
            ' of its own. Setup has already raised one error per missing array.
            If (keysAndDPAs.dpaNOxRateMODC Is Nothing) OrElse (keysAndDPAs.dpaNOxRateValue Is Nothing) OrElse _
               (keysAndDPAs.dpaNOxRateMID Is Nothing) OrElse (keysAndDPAs.dpaNOxRateFormulaID Is Nothing) OrElse _
               (keysAndDPAs.dpaNOxRateValueAdj Is Nothing) OrElse (keysAndDPAs.dpaNOxRatePMA Is Nothing) Then
               returnGood = False
               Continue For
            End If
            Dim modc As Breeze.General.MODCFunctions.MODCEnum
            Dim tdModc As Common.General.TermiteDecimal
            tdModc = keysAndDPAs.dpaNOxRateMODC.GetValue_Decimal(i)
            ' The MODC is stored as a decimal. ValueOrZero turns a missing value into 0,
            ' Convert.ToInt32 rounds to the nearest integer (for example 2.0 becomes 2), and the
            ' integer is cast to the enum without checking that it is a defined member.
            modc = CType(Convert.ToInt32(tdModc.ValueOrZero), Breeze.General.MODCFunctions.MODCEnum)

            Dim drv As Breeze.XmlEmissions.DerivedHourlyValueData 'Nox Rate

            ' Create a DerivedHourlyValueData record.
            drv = New Breeze.XmlEmissions.DerivedHourlyValueData() ' ::DHV::
            drv.ParameterCode = Breeze.XmlEmissions.DerivedHourlyParameterCodeType.NOXR
            drv.MODCCode = modc
            ' The unadjusted value is written only for MODCs that IsMODCAvailable accepts. The
            ' system ID, formula ID, adjusted value and percent available below are copied for
            ' every operating hour whatever the MODC is.
            If (Breeze.General.MODCFunctions.IsMODCAvailable(modc) = True) Then
               drv.UnadjustedHourlyValue_ = keysAndDPAs.dpaNOxRateValue.GetValue_Decimal(i)
            End If
            If (Breeze.General.MODCFunctions.IsMODCAvailable(modc) = False) Then
            End If
            drv.MonitoringSystemID = CType(keysAndDPAs.dpaNOxRateMID.GetValue(i), String)
            drv.FormulaID_ = CType(keysAndDPAs.dpaNOxRateFormulaID.GetValue(i), String)
            drv.AdjustedHourlyValue_ = keysAndDPAs.dpaNOxRateValueAdj.GetValue_Decimal(i)

            drv.PercentAvailable_ = keysAndDPAs.dpaNOxRatePMA.GetValue_Decimal(i)

            hodRecord.DerivedHourlyValueData.Add(drv)
         ElseIf (isNOxRateAEDefined = True) Then ' NOx rate for US Territories 
            ' The Appendix E branch needs only the summary value and the formula ID. The system
            ' ID, segment number and operating condition are optional and stay unset when their
            ' arrays are missing. This branch sets no MODC and no unadjusted value.
            If (keysAndDPAs.dpaNOxRateAESummaryValue Is Nothing) OrElse (keysAndDPAs.dpaNOxRateFormulaID Is Nothing) Then
               returnGood = False
               Continue For
            End If
            Dim drv As New Breeze.XmlEmissions.DerivedHourlyValueData()
            drv.ParameterCode = Breeze.XmlEmissions.DerivedHourlyParameterCodeType.NOXR
            drv.AdjustedHourlyValue_ = keysAndDPAs.dpaNOxRateAESummaryValue.GetValue_Decimal(i)
            drv.FormulaID_ = CType(keysAndDPAs.dpaNOxRateFormulaID.GetValue(i), String)
            If keysAndDPAs.dpaNOxRateMID IsNot Nothing Then
               drv.MonitoringSystemID = CType(keysAndDPAs.dpaNOxRateMID.GetValue(i), String)
            End If
            If keysAndDPAs.dpaNOxRateAESegmentID IsNot Nothing Then
               ' A segment ID with no value for this hour leaves SegmentNumber unset instead of
               ' writing zero.
               Dim tdSegID As Common.General.TermiteDecimal = keysAndDPAs.dpaNOxRateAESegmentID.GetValue_Decimal(i)
               If tdSegID.HasValue Then
                  drv.SegmentNumber = CStr(tdSegID.Value)
               End If
            End If
            If Not keysAndDPAs.dpaNOxRateAEParamStatus Is Nothing Then
               Dim paramStatusString As String = CType(keysAndDPAs.dpaNOxRateAEParamStatus.GetValue(i), String)
               ' Nothing is replaced with an empty string because Enum.IsDefined throws
               ' ArgumentNullException for a null value.
               If paramStatusString Is Nothing Then paramStatusString = ""

               ' IsDefined with a string matches exact, case-sensitive member names. An empty or
               ' unknown status leaves OperatingConditionCode unset instead of making Parse throw.
               If [Enum].IsDefined(GetType(Breeze.XmlEmissions.OperatingConditionCodeType), paramStatusString) Then
                  drv.OperatingConditionCode = CType([Enum].Parse(GetType(Breeze.XmlEmissions.OperatingConditionCodeType), paramStatusString), Breeze.XmlEmissions.OperatingConditionCodeType)
               End If
            End If
            hodRecord.DerivedHourlyValueData.Add(drv)
         End If
      Next

      Return returnGood
   End Function 'CreateRecords_OneUSP
#End Region '" Create Records for One USP Function "

   ' This class handles the collection of the DPAs that are used to cache the data.
   Friend Class ReportKeysAndDPAs
      '' Primary record keys.
      Public keyUnitTime As String
      ''' <summary>
      ''' Each key string pairs with the DPA field of the same suffix. Setup keeps the keys so that
      ''' its error messages can name the missing entry. The three Appendix E keys stay Nothing when
      ''' no Appendix E method is defined in the quarter.
      ''' </summary>
      Public keyNOxRateMID As String
      Public keyNOxRatePMA As String
      Public keyNOxRateBias As String
      Public keyNOxRateValue As String
      Public keyNOxRateValueAdj As String
      Public keyNOxRateAESummaryValue As String
      Public keyNOxRateFormulaID As String
      Public keyNOxRateMODC As String
      Public keyNOxRateAESegmentID As String
      Public keyNOxRateAEParamStatus As String
      '' Primary record DPAs
      Public dpaUnitTime As Common.General.IDPANumeric
      ''' <summary>
      ''' The system ID, formula ID and parameter status arrays are plain IDPA, read with GetValue
      ''' and cast to String. The rest are numeric and read with GetValue_Decimal.
      ''' </summary>
      Public dpaNOxRateMID As Common.General.IDPA
      Public dpaNOxRatePMA As Common.General.IDPANumeric
      Public dpaNOxRateBias As Common.General.IDPANumeric
      Public dpaNOxRateValue As Common.General.IDPANumeric
      Public dpaNOxRateValueAdj As Common.General.IDPANumeric
      Public dpaNOxRateAESummaryValue As Common.General.IDPANumeric
      Public dpaNOxRateFormulaID As Common.General.IDPA
      Public dpaNOxRateMODC As Common.General.IDPANumeric
      Public dpaNOxRateAESegmentID As Common.General.IDPANumeric
      Public dpaNOxRateAEParamStatus As Common.General.IDPA

      ''' <summary>
      ''' Holds the dictionary passed to the most recent Setup call.
      ''' </summary>
      Private mReportHourlyData As Common.General.DPADictionary

      ''' <summary>
      ''' As the default property, keysAndDPAs(i) means IsOpHour(i). An hour counts as operating
      ''' only when its op time is greater than zero, so a missing value (ValueOrZero gives 0)
      ''' counts as non-operating. Setup must have set dpaUnitTime first.
      ''' </summary>
      Default Public ReadOnly Property IsOpHour(ByVal index As Integer) As Boolean
         Get
            Return (dpaUnitTime.GetValue_Decimal(index).ValueOrZero > 0)
         End Get
      End Property
      ''' <summary>
      ''' Builds the keys, loads the arrays, then checks that the arrays required by the quarter's
      ''' methods are present. It raises one ERROR message per missing array and returns False if
      ''' any is missing.
      ''' </summary>
      Public Function Setup(ByVal mp As Breeze.XmlMonPlan.MonitoringPlan, _
                           ByVal usp As Breeze.XmlMonPlan.IUnitStackPipe, _
                           ByVal firstDateInQuarter As DateTime, _
                           ByVal reportHourlyData As Common.General.DPADictionary) As Boolean
         Dim returnGood As Boolean
         returnGood = True
         Dim lastDateInQuarter As DateTime
         lastDateInQuarter = Common.General.CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter)

         mReportHourlyData = reportHourlyData

         ' These checks cover the whole quarter, so an array is required even when its method
         ' applies to only part of the quarter.
         Dim isNOxRateDefined As Boolean = usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.TotalNOx, firstDateInQuarter, lastDateInQuarter)
         Dim isNOxRateAEDefined As Boolean = usp.IsMonMethodDefined_(Breeze.XmlMonPlan.MonMethodCategory.TotalNOx_AE, firstDateInQuarter, lastDateInQuarter)

         ' Set the key strings.
         Me.keyUnitTime = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.Unit_Time, Nothing)
         Me.keyNOxRateMID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_MID, Nothing)
         Me.keyNOxRatePMA = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_PMA, Nothing)
         Me.keyNOxRateBias = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_Bias, Nothing)
         Me.keyNOxRateValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_Value, Nothing)
         Me.keyNOxRateValueAdj = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_ValueAdj, Nothing)
         ' Appendix E keys are built only when that method exists in the quarter. Otherwise their
         ' fields keep whatever an earlier Setup call on this instance left in them.
         If isNOxRateAEDefined Then
            Me.keyNOxRateAESummaryValue = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_Value, Nothing)
            Me.keyNOxRateAESegmentID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_SegmentID, Nothing)
            Me.keyNOxRateAEParamStatus = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRateAESummary_ParamStatus, Nothing)
         End If
         Me.keyNOxRateFormulaID = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_FormulaID, Nothing)
         Me.keyNOxRateMODC = ReportedHourlyData.AssembleKey(mp.ORISCode_, usp.ID_, ReportedHourlyDataParameterEnum.NOxRate_MODC, Nothing)

         ' Set the DPAs.
         Me.dpaUnitTime = CType(reportHourlyData.ItemOrNothing(Me.keyUnitTime), Common.General.IDPANumeric)
         Me.dpaNOxRateMID = reportHourlyData.ItemOrNothing(Me.keyNOxRateMID)
         Me.dpaNOxRatePMA = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRatePMA), Common.General.IDPANumeric)
         Me.dpaNOxRateBias = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateBias), Common.General.IDPANumeric)
         Me.dpaNOxRateValue = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateValue), Common.General.IDPANumeric)
         Me.dpaNOxRateValueAdj = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateValueAdj), Common.General.IDPANumeric)
         Me.dpaNOxRateAESummaryValue = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateAESummaryValue), Common.General.IDPANumeric)
         Me.dpaNOxRateAESegmentID = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateAESegmentID), Common.General.IDPANumeric)
         Me.dpaNOxRateAEParamStatus = reportHourlyData.ItemOrNothing(Me.keyNOxRateAEParamStatus)
         Me.dpaNOxRateFormulaID = reportHourlyData.ItemOrNothing(Me.keyNOxRateFormulaID)
         Me.dpaNOxRateMODC = CType(reportHourlyData.ItemOrNothing(Me.keyNOxRateMODC), Common.General.IDPANumeric)

         ' A missing op-time array raises an error, but validation still continues below. An
         ' op-time array that is zero for every hour returns True before any method checks, so an
         ' inactive unit never reports missing NOx data.
         If (Me.dpaUnitTime Is Nothing) Then
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                                 "BEM-0378", _
                                 "Unit/stack op time data is missing. Can't prepare NOx emission rate data.", _
                                 "Key=" & Me.keyUnitTime)
            returnGood = False
         Else
            If (Me.dpaUnitTime.IsAnyValueNonZero = False) Then
               ' This unit/stack/pipe was not active during this quarter.
               Return returnGood
            End If
         End If 'If (Me.dpaUnitTime Is Nothing) Then
         ' Every missing array raises its own message, so one run can report several gaps for the
         ' same unit.
         If (isNOxRateDefined = True) Then
            If (Me.dpaNOxRateMID Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0730", _
                               "NOx emission rate system data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateMID)
               returnGood = False
            End If
            If (Me.dpaNOxRatePMA Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0731", _
                               "NOx emission rate availability data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRatePMA)
               returnGood = False
            End If
            If (Me.dpaNOxRateBias Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0732", _
                               "NOx emission rate bias data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateBias)
               returnGood = False
            End If
            If (Me.dpaNOxRateValue Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0733", _
                               "NOx emission rate data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateValue)
               returnGood = False
            End If
            If (Me.dpaNOxRateValueAdj Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0734", _
                               "NOx emission rate adjusted data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateValueAdj)
               returnGood = False
            End If
            If (Me.dpaNOxRateFormulaID Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0735", _
                               "NOx emission rate Formula data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateFormulaID)
               returnGood = False
            End If
            If (Me.dpaNOxRateMODC Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0736", _
                               "NOx emission rate determiniation code data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateMODC)
               returnGood = False
            End If
         End If
         ' Setup requires the segment ID and parameter status arrays for Appendix E, although the
         ' hourly loop treats both as optional.
         If (isNOxRateAEDefined = True) Then
            If (Me.dpaNOxRateAESummaryValue Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-0737", _
                               "NOx emission rate data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateAESummaryValue)
               returnGood = False
            End If
            If (Me.dpaNOxRateAESegmentID Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-1301", _
                               "NOx emission rate Appendix E segment ID data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateAESegmentID)
               returnGood = False
            End If
            If (Me.dpaNOxRateAEParamStatus Is Nothing) Then
               Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.ERROR, _
                               "BEM-1302", _
                               "NOx emission rate Appendix E operating parameter status data is missing.  Can't prepare NOx emission rate records.", _
                               "Key=" & Me.keyNOxRateAEParamStatus)
               returnGood = False
            End If
         End If

         Return returnGood
      End Function 'Setup
   End Class ' ReportKeysAndDPAs
End Class ' DHVNOxRate
End Namespace
