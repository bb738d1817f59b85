' Checks hourly configuration records against the monitoring plan for NOx rate, primary bypass NOx
' rate, Appendix E NOx rate, SO2 and PM, one unit/stack/pipe at a time. The SO2 and PM entry
' points loop over every unit/stack/pipe in the plan. Each per-unit check looks records up by ORIS
' code, unit/stack/pipe ID and parameter. A needed record that is missing raises a warning and
' clears the result. A record the plan does not call for raises a warning and has its parameter
' set to unknown. Found and needed MDPSTART records add their date to the unit's MDP start date
' lists, and the SO2 substitution record writes into the unit's custom configured items, so these
' checks change unit objects as well as records; messages never stop a check, and results are
' combined as Booleans.
Imports Microsoft.VisualBasic.FileIO

Imports Lantarel.Common.General

Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.DataImport

   Partial Public Class BreezeHourlyConfigLoader

#Region "Methods -- check records for some parameters / fuel flow"

      ''' <summary>
      ''' Checks the NOx rate MID, BIAS and MDPSTART records of one unit/stack/pipe against the
      ''' caller's flag, then requires a primary NOX system in the plan. Returns False if any needed
      ''' record or the system is missing. Records present without the flag stay in the dictionary
      ''' but have their parameter set to unknown.
      ''' </summary>
      Private Shared Function CheckRecords_NOxRate_OneUSP( _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
              ByVal usp As IUnitStackPipe, _
              ByVal isNOxRateMonitoredWithCEM As Boolean) As Boolean
         ' Starts True and is only ever cleared, so one failed check makes the result False while
         ' the later checks still run and raise their own messages.
         Dim isOK As Boolean = True

         Dim foundRecord As Boolean
         Dim hcRecord As BreezeHourlyConfigRecord
         Dim is_mon As Boolean

         '------
         is_mon = isNOxRateMonitoredWithCEM

         '------
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MID, Nothing)
         ' ItemOrNothing yields Nothing when no record matches the ORIS code, unit/stack/pipe ID
         ' and parameter; every lookup in these checks passes Nothing as the last argument.
         foundRecord = (hcRecord IsNot Nothing)
         ' Four cases per record: missing and needed warns and fails; present and not needed warns
         ' and is ignored; the other two pass silently. Plain And is used, but both operands are
         ' simple Booleans, so the outcome matches AndAlso.
         If (Not foundRecord) And isNOxRateMonitoredWithCEM Then
            ' Missing-record messages can only name the ORIS code and unit/stack/pipe ID, since
            ' there is no record to take an item name from.
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0054", "The monitor plan indicates that NOx emission rate is monitored, but Breeze NOXRATE.MID record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isNOxRateMonitoredWithCEM) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0055", "A Breeze NOXRATE.MID record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored; record will be ignored.", _
                            New String() {"ItemName=" & hcRecord.ItemName})
            ' The extra record is not removed from the dictionary; only its parameter is changed
            ' to unknown. This branch leaves isOK alone, so an unneeded record is only a warning.
            hcRecord.SetParameterToUnknown()
         End If

         ' BIAS follows the same four-case rule as MID; nothing else is taken from it.
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_Bias, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And is_mon Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0064", "The monitor plan indicates that NOx emission rate is monitored, but Breeze NOXRATE.BIAS record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not is_mon) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0065", "A Breeze NOXRATE.BIAS record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_MDPStart, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And is_mon Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0066", "The monitor plan indicates that NOx rate is monitored, but Breeze NOXRATE.MDPSTART record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not is_mon) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0067", "A Breeze NOXRATE.MDPSTART record is defined, but the monitoring plan does not indicate that NOx rate is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         ElseIf foundRecord And is_mon Then
            ' Only a found and needed MDPSTART record feeds its DataSourceDate into the unit's
            ' NOxRate MDP start dates; an ignored record contributes no date.
            usp.MDPStartDates_.NOxRate.Add(hcRecord.DataSourceDate)
         End If

         ' The system check runs whenever NOx rate is monitored, even when all three records were
         ' found, so a plan lacking the system still fails.
         If is_mon Then
            Dim ms_first As MonitoringSystemData
            ms_first = usp.FindPrimaryMonSystem_(SystemTypeCodeType.NOX, firstTStamp)
            Dim ms_last As MonitoringSystemData
            ms_last = usp.FindPrimaryMonSystem_(SystemTypeCodeType.NOX, lastTStamp)
            ' Not (x IsNot Nothing) means x Is Nothing, so this fails only when no primary NOX
            ' system is found at either timestamp. Example: a system that is not yet active at
            ' firstTStamp but is active at lastTStamp is found by the second lookup, and no
            ' warning is raised.
            If (Not (ms_first IsNot Nothing)) AndAlso (Not (ms_last IsNot Nothing)) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0068", "NOx emission rate is needed, but the monitoring plan does not include a NOx emission rate monitoring system for the unit/stack.", _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                          "Unit/stack ID=" & usp.ID_})
               isOK = False

            End If
         End If

         Return isOK
      End Function

      ''' <summary>
      ''' Checks the primary bypass NOx rate MID and BIAS records of one unit/stack/pipe. Unlike the
      ''' plain NOx rate check, need is derived from the plan: the records are required only when
      ''' NOx rate is monitored with CEM and a primary bypass NOX system exists at the first or last
      ''' timestamp. A missing bypass system is not itself reported.
      ''' </summary>
      Private Shared Function CheckRecords_NOxRate_PB_OneUSP( _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
              ByVal usp As IUnitStackPipe, _
              ByVal isNOxRateMonitoredWithCEM As Boolean) As Boolean
         Dim isOK As Boolean = True

         Dim foundRecord As Boolean
         Dim hcRecord As BreezeHourlyConfigRecord

         Dim is_mon As Boolean
         is_mon = False

         ' Without CEM monitoring no bypass lookup is made and is_mon stays False, so any bypass
         ' records present are ignored with a warning.
         If isNOxRateMonitoredWithCEM Then
            Dim ms_first As MonitoringSystemData
            ms_first = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, firstTStamp)
            Dim ms_last As MonitoringSystemData
            ms_last = usp.FindPrimaryBypassMonSystem_(SystemTypeCodeType.NOX, lastTStamp)
            ' Either end of the period is enough. Example: a bypass system active at firstTStamp
            ' only gives True OrElse False = True, so both records become required.
            is_mon = ((ms_first IsNot Nothing) OrElse (ms_last IsNot Nothing))
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_PB_MID, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         ' Same four-case rule as the NOx rate records, but driven by the derived is_mon rather
         ' than the caller's flag.
         If (Not foundRecord) And is_mon Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0549", "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system, but Breeze NOXRATE_PB.MID record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not is_mon) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0550", "A Breeze NOXRATE_PB.MID record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system; record will be ignored.", _
                            New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_PB_Bias, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And is_mon Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0551", "The monitor plan indicates that NOx emission rate is monitored with a Primary Bypass system, but Breeze NOXRATE_PB.BIAS record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not is_mon) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0552", "A Breeze NOXRATE_PB.BIAS record is defined, but the monitoring plan does not indicate that NOx emission rate is monitored with a Primary Bypass system; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If


         Return isOK
      End Function

      ''' <summary>
      ''' Checks Appendix E NOx rate setup for one unit/stack/pipe. When isNeeded, it requires a
      ''' primary NOXE system and inspects the unit's pipes, accepting one common pipe only if that
      ''' pipe has a primary GAS system with fuel PNG. It then checks the AEPARAMSTATUS record
      ''' against whether such a PNG common pipe was accepted.
      ''' </summary>
      Private Shared Function CheckRecords_NOxRateAE_OneUSP( _
              ByVal isNeeded As Boolean, _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
              ByVal usp As IUnitStackPipe) As Boolean
         Dim isOK As Boolean = True

         Dim commonPipeFound As Boolean
         ' Holds the MID of the accepted PNG common pipe's system; it is only used to name that
         ' pipe in the multiple-common-pipes message.
         Dim commonPipeMID As String = Nothing

         Dim foundRecord As Boolean
         Dim hcRecord As BreezeHourlyConfigRecord
         ' commonPipeFound and pipeIsPNG start False and are set together only when a PNG common
         ' pipe is accepted. When isNeeded is False, or the ID is not a unit, they stay False and
         ' any AEPARAMSTATUS record is ignored.
         Dim pipeIsPNG As Boolean

         '------ Needed?
         If isNeeded Then
            Dim ms_first As MonitoringSystemData
            ms_first = usp.FindPrimaryMonSystem_(SystemTypeCodeType.NOXE, firstTStamp)
            Dim ms_last As MonitoringSystemData
            ms_last = usp.FindPrimaryMonSystem_(SystemTypeCodeType.NOXE, lastTStamp)
            ' Fails only when no NOXE system is found at either timestamp; the pipe checks below
            ' still run after this failure.
            If (Not (ms_first IsNot Nothing)) AndAlso (Not (ms_last IsNot Nothing)) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0069", "NOx emission rate is reported under Appendix E, but the monitoring plan does not include an Appendix E NOx emission rate monitoring system for the unit.", _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                          "Unit/stack ID=" & usp.ID_})
               isOK = False
            End If

            '>>>>>> Check PNG common pipes.
            If usp.IsUnit_ Then
               Dim pipes As IList(Of String)
               ' A Nothing or empty pipe list skips the loop, so no common pipe is accepted and
               ' the AEPARAMSTATUS record is treated as not required.
               pipes = mp.PipeIDsForUnit_(usp.ID_(), firstTStamp, lastTStamp)
               If (pipes IsNot Nothing) AndAlso (pipes.Count > 0) Then
                  ' Each pipe ID is classified: common pipe IDs are checked for PNG fuel,
                  ' multiple-pipe IDs are rejected, and any other ID passes without a message.
                  For Each pipe As String In pipes
                     If UnitStackPipeIDFunctions.IsCommonPipeID(pipe) Then
                        ' commonPipeFound is set only after a PNG common pipe is accepted, so this
                        ' message fires for any common pipe that follows an accepted one. A common
                        ' pipe rejected as non-PNG does not count. Example: a PNG common pipe
                        ' followed by a second common pipe gives BDI-0566, naming the first one's
                        ' MID and the second pipe.
                        If commonPipeFound Then
                           MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0566", "Breeze does not support multiple common pipes with Appendix E.", _
                                       New String() {"ORIS=" & mp.ORISCode_, _
                                                     "Unit/stack ID=" & usp.ID_(), _
                                                     "MID=" & commonPipeMID, _
                                                     "Pipe=" & pipe})
                           isOK = False
                        Else
                           'Get commnon pipe's fuel.
                           'get PNG MID (use First Date first)
                           Dim sp As StackPipeData = mp.FindStackPipe_(pipe)
                           Dim ms_cp As MonitoringSystemData
                           ' Looks for a primary GAS system with fuel PNG at firstTStamp, and only
                           ' if that fails, at lastTStamp.
                           ms_cp = sp.FindPrimaryMonSystem_(SystemTypeCodeType.GAS, firstTStamp, "PNG")
                           If ms_cp Is Nothing Then
                              ms_cp = sp.FindPrimaryMonSystem_(SystemTypeCodeType.GAS, lastTStamp, "PNG")
                           End If
                           'What's vaild and missing:
                           '   monitoring system on and on fuel code PNG -> good
                           '   monitoring system on and two fuel codes, one is PNG -> good; use PNG MID
                           '   monitoring system on and with fuel code that are not PNG, not PNG, not PNG -> no good; need PNG added

                           If ms_cp IsNot Nothing Then
                              ' Setting both flags here makes the AEPARAMSTATUS record required
                              ' below and makes any later common pipe a second one.
                              commonPipeMID = ms_cp.MID_()
                              commonPipeFound = True
                              pipeIsPNG = True
                           Else
                              MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0567", "Breeze does not support common pipes with non-PNG fuel with Appendix E.", _
                                           New String() {"ORIS=" & mp.ORISCode_, _
                                                         "Unit/stack ID=" & usp.ID_(), _
                                                         "Pipe=" & pipe})
                              isOK = False
                           End If
                        End If

                     ElseIf UnitStackPipeIDFunctions.IsMultiplePipeID(pipe) Then
                        'not a valid unit pipe name; message and bail
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0568", "Breeze does not support multiple pipes with Appendix E.", _
                                     New String() {"ORIS=" & mp.ORISCode_, _
                                                   "Unit/stack ID=" & usp.ID_()})
                        ' A multiple-pipe ID clears isOK but does not end the loop, so each such
                        ' ID raises its own message.
                        isOK = False
                     End If
                  Next
               End If
            End If
         End If

         '------ statusParamMID
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxRate_AEParamStatus, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         ' The status record is required exactly when a PNG common pipe was accepted, not merely
         ' when Appendix E is needed.
         If (Not foundRecord) And pipeIsPNG Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0569", "The monitor plan indicates that NOx rate is reported using Appendix E and a common pipe is used, but NOXRATE.AEPARAMSTATUS Breeze record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not pipeIsPNG) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0570", "A NOXRATE.AEPARAMSTATUS Breeze record is defined, but the monitoring plan does not indicate that (1) a common pipe is used and (2) NOx rate is reported using Appendix E; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         ElseIf foundRecord And pipeIsPNG Then
            ' A present and required record must be the constant FROMPNG. Any other source type or
            ' constant fails, but unlike an unneeded record, its parameter is left unchanged.
            If (hcRecord.DataSourceType <> DataSourceTypeEnum.Constant) OrElse _
                  (hcRecord.DataSourceConstant <> DataSourceConstantEnum.FROMPNG) Then
               'bad data
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0571", "A NOXRATE.AEPARAMSTATUS Breeze record is defined, but FROMPNG is the only allowable value.", New String() {"ItemName=" & hcRecord.ItemName})
               isOK = False
            ElseIf Not commonPipeFound Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0572", "A NOXRATE.AEPARAMSTATUS Breeze record is defined with FROMPNG, but could not find a PNG common pipe.", New String() {"ItemName=" & hcRecord.ItemName})
               isOK = False
            End If
         End If

         Return isOK
      End Function


      ''' <summary>
      ''' Check SO2 records for units/stacks against MP.
      ''' </summary>
      ''' <remarks></remarks>
      Private Shared Function CheckRecords_SO2( _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
         ' Per-unit results are combined into this flag, which starts True.
         Dim isOK As Boolean = True

         ' Every unit, stack and pipe in the plan is checked, whether or not it uses an SO2
         ' method. With no method defined, all flags are False and any SO2 records found for it
         ' are ignored with warnings.
         For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            ' The SO2_Rate method makes both CEM and F-23 records needed, so it appears in both
            ' flags.
            Dim monCEM_Needed As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2_CEM, firstTStamp, lastTStamp) OrElse _
                                           usp.IsMonMethodDefined_(MonMethodCategory.SO2_Rate, firstTStamp, lastTStamp)
            Dim f23_Needed As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.SO2_F_Equation, firstTStamp, lastTStamp) OrElse _
                                               usp.IsMonMethodDefined_(MonMethodCategory.SO2_Rate, firstTStamp, lastTStamp)
            Dim mdpStart_Needed As Boolean = False
            ' SO2ConcOnly forces CEM records to be needed. The substitution record is recommended
            ' only when neither SO2_CEM nor SO2_Rate was defined, which is why mdpStart_Needed is
            ' computed before monCEM_Needed is overwritten. Example: SO2ConcOnly alone gives Not
            ' False = True and then True; SO2ConcOnly with SO2_CEM gives False and True.
            If usp.IsMonMethodDefined_(MonMethodCategory.SO2ConcOnly, firstTStamp, lastTStamp) Then
               mdpStart_Needed = Not monCEM_Needed
               monCEM_Needed = True
            End If

            ' Plain And rather than AndAlso means every unit is still checked and reports its
            ' messages after an earlier failure. mdpStart_Needed is passed as
            ' isSubstRecordRecommended.
            isOK = isOK And CheckRecords_SO2_OneUSP(records, mp, firstTStamp, lastTStamp, usp, monCEM_Needed, f23_Needed, mdpStart_Needed)
         Next

         Return isOK
      End Function

      ''' <summary>
      ''' Checks one unit/stack/pipe's SO2 records. The VMC, MID, CID, BIAS and MDPSTART records are
      ''' checked against isCEMNeeded, VLSFUELTIME only for being unneeded, F-23 time records
      ''' against isF23Needed and the CEM time record against both. The substitution record is
      ''' checked against isSubstRecordRecommended and also sets the unit's SO2Conc custom
      ''' configuration. Ends by requiring a primary SO2 system when CEM is needed or a substitution
      ''' record is kept.
      ''' </summary>
      Private Shared Function CheckRecords_SO2_OneUSP( _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date, _
              ByVal usp As IUnitStackPipe, _
              ByVal isCEMNeeded As Boolean, _
              ByVal isF23Needed As Boolean, _
              ByVal isSubstRecordRecommended As Boolean) As Boolean
         Dim isOK As Boolean = True

         '------
         Dim foundRecord As Boolean
         Dim hcRecord As BreezeHourlyConfigRecord

         '------
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_VMC, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And isCEMNeeded Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0071", "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.VMC record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0072", "A Breeze SO2PPM.VMC record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_MID, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And isCEMNeeded Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0073", "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.MID record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0074", "A Breeze SO2PPM.MID record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_CID, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And isCEMNeeded Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0075", "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.CID record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0076", "A Breeze SO2PPM.CID record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_Bias, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And isCEMNeeded Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0077", "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.BIAS record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0078", "A Breeze SO2PPM.BIAS record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         '-- vlsFuelTimeParamMID only needed with CEM.
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_VLSFuelTime, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         ' VLSFUELTIME is optional: only its presence without CEM is reported, and a missing one
         ' never fails.
         If foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0079", "A Breeze SO2PPM.VLSFUELTIME record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         'F-23
         '-- method == F2LB (F emission conversion method using fuel flow) 
         '-- MontoringSystemData.OtherSystemID == "1"
         foundRecord = False
         ' F-23 time records are found by scanning every record for a matching parameter, ORIS
         ' code and unit/stack/pipe ID instead of using ItemOrNothing. Several can match, each
         ' with its own fuel type in the message. Any one satisfies the requirement, and each
         ' match is ignored when F-23 is not needed.
         For Each hcRecord In records.Values
            If hcRecord.Parameter = BreezeHourlyParameterEnum.SO2RateF23_Time AndAlso hcRecord.ORIS = mp.ORISCode_ AndAlso hcRecord.UnitStackPipeID = usp.ID_ Then
               foundRecord = True
               If Not isF23Needed Then
                  MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0365", String.Format("A Breeze SO2RATEF23({0}).TIME record is defined, but the monitoring plan does not indicate that F-23 is used; record will be ignored.", hcRecord.FuelType), _
                               New String() {"ItemName=" & hcRecord.ItemName})
                  hcRecord.SetParameterToUnknown()
               End If
            End If
         Next

         ' The missing-F-23 warning is raised once per unit, after the scan, not once per record.
         If (Not foundRecord) AndAlso isF23Needed Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0366", "The monitor plan indicates that F-23 is used for SO2, but Breeze SO2RATEF23(xxx).TIME record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         End If

         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2RateCEM_Time, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         ' The CEM time record is needed only when both CEM and F-23 apply, as with SO2_Rate; with
         ' only one of them, a present record is ignored.
         If (Not foundRecord) AndAlso isCEMNeeded AndAlso isF23Needed Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0367", "The monitor plan indicates that SO2 is determined using both CEM and F-23, but Breeze SO2RATECEM.TIME record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, _
                                       "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And ((Not isCEMNeeded) OrElse (Not isF23Needed)) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0368", "A Breeze SO2RATECEM.TIME record is defined, but the monitoring plan does not indicate that SO2 is determined using both CEM and F-23; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         End If

         '------ statusParamMID
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_MDPStart, Nothing)
         foundRecord = (hcRecord IsNot Nothing)
         If (Not foundRecord) And isCEMNeeded Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0084", _
                         "The monitor plan indicates that SO2 is monitored, but Breeze SO2PPM.MDPSTART record is missing.", _
                         New String() {"ORIS=" & mp.ORISCode_, "Unit/stack ID=" & usp.ID_})
            isOK = False
         ElseIf foundRecord And (Not isCEMNeeded) Then
            MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0085", _
                         "A Breeze SO2PPM.MDPSTART record is defined, but the monitoring plan does not indicate that SO2 is monitored; record will be ignored.", _
                         New String() {"ItemName=" & hcRecord.ItemName})
            hcRecord.SetParameterToUnknown()
         ElseIf foundRecord And isCEMNeeded Then
            ' A found and needed SO2 MDPSTART record adds its date to the unit's SO2Conc MDP start
            ' dates.
            usp.MDPStartDates_.SO2Conc.Add(hcRecord.DataSourceDate)
         End If

         '------ substitution: code in Unit/Stack/Pipe Custom Config
         hcRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.SO2ppm_Substitution, Nothing)
         foundRecord = (hcRecord IsNot Nothing)

         If foundRecord Then
            ' The substitution record is used only when recommended, that is, when
            ' CheckRecords_SO2 found SO2ConcOnly without SO2_CEM or SO2_Rate; otherwise it is
            ' ignored with a warning.
            If Not isSubstRecordRecommended Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0511", _
                            "A Breeze SO2PPM.SUBSTITUTION record is defined, " & _
                                "but the substitution method should already be defined in the monitoring plan; " & _
                                " record will be ignored.", _
                            New String() {"ItemName=" & hcRecord.ItemName})
               hcRecord.SetParameterToUnknown()
            Else
               'DataSourceType must be <constant>
               'DataSourceConstant must be overall extent of "FromMonPlan” | "Standard"
               '                   or an entry by entry substitution for SO2PPM.SUBSTITUTION (or all for other BDG items)
               '<BdgParameter constant="FROMMONPLAN" /> 
               '<BdgParameter constant="STANDARD" />
               '
               '<BdgParameter>
               '<constant>FROMMONPLAN</constant> 
               '<span>
               '<specialCodes>
               '<specialCode>
               '<date>1992-01-01</date> 
               '<constant>STANDARD</constant> 
               '</specialCode>
               '</specialCodes>
               '</span>
               '</BdgParameter>
               Dim u_config As USPCustomConfiguration_Data = USPCustomConfiguration_Data.Undefined
               ' Only FROMMONPLAN and STANDARD map to a setting; any other constant leaves
               ' Undefined in place.
               Select Case hcRecord.DataSourceConstant
                  Case DataSourceConstantEnum.FROMMONPLAN
                     u_config = USPCustomConfiguration_Data.FromMonPlan
                  Case DataSourceConstantEnum.STANDARD
                     u_config = USPCustomConfiguration_Data.Standard
               End Select
               ' An existing SO2Conc entry is overwritten and a missing one is added, so the unit
               ' ends with one entry for the category either way.
               If usp.CustomConfiguredItems_.ContainsKey(USPCustomConfiguration_Category.SO2Conc) Then
                  usp.CustomConfiguredItems_(USPCustomConfiguration_Category.SO2Conc) = u_config
               Else
                  usp.CustomConfiguredItems_.Add(USPCustomConfiguration_Category.SO2Conc, u_config)
               End If
            End If

         ElseIf isSubstRecordRecommended Then
            ' No record while one is recommended is only informational: isOK is not cleared, and
            ' SO2Conc is set to Undefined.
            MessageRaising.RaiseMessage(SeverityLevel.Information, "BDI-0512", _
                         "A Breeze SO2PPM.SUBSTITUTION record is not defined " & _
                         "and the monitoring plan does not have an active methodology to determine reported data.  " & _
                         "Breeze will use a best guess substitution routine.")
            'CadPNG >> FromMonPlan>Standard
            If usp.CustomConfiguredItems_.ContainsKey(USPCustomConfiguration_Category.SO2Conc) Then
               usp.CustomConfiguredItems_(USPCustomConfiguration_Category.SO2Conc) = USPCustomConfiguration_Data.Undefined
            Else
               usp.CustomConfiguredItems_.Add(USPCustomConfiguration_Category.SO2Conc, USPCustomConfiguration_Data.Undefined)
            End If
         End If

         ' At this point foundRecord refers to the SUBSTITUTION record, so a substitution record
         ' that is kept also triggers the SO2 system check.
         If (foundRecord AndAlso isSubstRecordRecommended) OrElse isCEMNeeded Then
            Dim ms_first As MonitoringSystemData
            ms_first = usp.FindPrimaryMonSystem_(SystemTypeCodeType.SO2, firstTStamp)
            Dim ms_last As MonitoringSystemData
            ms_last = usp.FindPrimaryMonSystem_(SystemTypeCodeType.SO2, lastTStamp)
            ' Same rule as the NOx system check: fails only if no primary SO2 system is found at
            ' either firstTStamp or lastTStamp.
            If (Not (ms_first IsNot Nothing)) AndAlso (Not (ms_last IsNot Nothing)) Then
               MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0086", "SO2 is needed, but the monitoring plan does not include an SO2 monitoring system for the unit/stack.", _
                            New String() {"ORIS=" & mp.ORISCode_, _
                                          "Unit/stack ID=" & usp.ID_})
               isOK = False

            End If
         End If

         ' False if any needed SO2 record, F-23 record, CEM time record or the SO2 system was
         ' missing; unneeded records and a missing substitution record leave it True.
         Return isOK
      End Function


      ''' <summary>
      ''' Check PM records for units/stacks against MP.
      ''' </summary>
      ''' <remarks></remarks>
      Private Shared Function CheckRecords_PM( _
              ByVal records As BreezeHourlyConfigDictionary, _
              ByVal mp As MonitoringPlan, _
              ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
         Dim isOK As Boolean = True

         For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            ' Each unit/stack/pipe gets a flag that is True when the PMF_PMR method is defined in
            ' the period.
            Dim is_mon As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.PMF_PMR, firstTStamp, lastTStamp)

            ' Plain And again keeps every unit checked and reporting after an earlier failure.
            isOK = isOK And CheckRecords_PM_OneUSP(records, mp, firstTStamp, lastTStamp, usp, is_mon)
         Next

         Return isOK
      End Function

#End Region

   End Class

End Namespace
