Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport

    Partial Public Class BreezeHourlyConfigLoader

#Region "Loading and checking the records"

        ''' <summary>
        ''' Reads the BreezeECMPS table of the DAHS configuration database (Jet).
        ''' </summary>
        Public Shared Function LoadRecords(ByVal configDB As String, ByVal oris As Integer, ByVal uspIDs As IList(Of String)) As BreezeHourlyConfigDictionary
            Dim cn As IDbConnection = MSJetDB.OpenDB(configDB)
            If cn Is Nothing Then Return Nothing
            Try
                Dim dr As IDataReader = MSJetDB.GetDataReader(cn, String.Format("SELECT {0}, {1} FROM {2}",
                    cConfigDBField_BreezeECMPSItemName, cConfigDBField_BreezeECMPSDataSource, cConfigDBTable_BreezeECMPS))
                If dr Is Nothing Then Return Nothing
                Dim records As New BreezeHourlyConfigDictionary
                Do While dr.Read()
                    AddRecord(records, Convert.ToString(dr(0)), Convert.ToString(dr(1)), oris, uspIDs)
                Loop
                dr.Close()
                Return records
            Finally
                cn.Close()
            End Try
        End Function

        ''' <summary>
        ''' Reads the BreezeECMPS records through the DI wrapper.
        ''' </summary>
        Public Shared Function LoadRecords(ByVal di As DIWrapper, ByVal oris As Integer, ByVal uspIDs As IList(Of String)) As BreezeHourlyConfigDictionary
            Dim hostRecords As List(Of BreezeECMPSRecordWrapper) = di.GetBreezeRecords()
            If hostRecords Is Nothing Then Return Nothing
            Dim records As New BreezeHourlyConfigDictionary
            For Each hostRecord As BreezeECMPSRecordWrapper In hostRecords
                AddRecord(records, hostRecord.ItemName, hostRecord.DataSource, oris, uspIDs)
            Next
            Return records
        End Function

        ''' <summary>
        ''' Keeps the records of the plant (and of the listed units, stacks and pipes when a list is
        ''' given) whose item names parse; a name given twice keeps its first record.
        ''' </summary>
        Private Shared Sub AddRecord(ByVal records As BreezeHourlyConfigDictionary, ByVal itemName As String, ByVal dataSource As String,
                                     ByVal oris As Integer, ByVal uspIDs As IList(Of String))
            Dim rec As New BreezeHourlyConfigRecord(itemName, dataSource)
            If rec.Parameter = BreezeHourlyParameterEnum.Unknown OrElse rec.ORIS <> oris Then Return
            If uspIDs IsNot Nothing AndAlso Not uspIDs.Contains(rec.UnitStackPipeID, StringComparer.OrdinalIgnoreCase) Then Return
            If records.ContainsKey(rec.ItemName) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0597", "A Breeze hourly config record is defined twice; the second one will be ignored.",
                                            "ItemName=" & rec.ItemName, "DataSource=" & dataSource)
            Else
                records.Add(rec.ItemName, rec)
            End If
        End Sub

        ''' <summary>
        ''' Checks the records against the monitoring plan for firstTStamp..lastTStamp. Every check
        ''' runs and raises its messages; records found not needed are dropped. With
        ''' createCalStatusRecords the cal status records the analyzers need are added.
        ''' </summary>
        Public Shared Function CheckRecords(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan,
                                            ByVal firstTStamp As Date, ByVal lastTStamp As Date, ByVal createCalStatusRecords As Boolean) As Boolean
            Dim ok As Boolean = CheckRecords_Unit(records, mp, firstTStamp, lastTStamp)
            For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_
                Dim isNOxRateMonitoredWithCEM As Boolean = usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_CEM, firstTStamp, lastTStamp)
                ok = CheckRecords_NOxRate_OneUSP(records, mp, firstTStamp, lastTStamp, usp, isNOxRateMonitoredWithCEM) And ok
                ok = CheckRecords_NOxRate_PB_OneUSP(records, mp, firstTStamp, lastTStamp, usp, isNOxRateMonitoredWithCEM) And ok
                ok = CheckRecords_NOxRateAE_OneUSP(usp.IsMonMethodDefined_(MonMethodCategory.NOxRate_AE, firstTStamp, lastTStamp), records, mp, firstTStamp, lastTStamp, usp) And ok
                ' NOXPPM.MDPSTART: the NOx concentration missing data start of a unit whose NOx mass is NOx ppm times flow.
                Dim noxppmStart As BreezeHourlyConfigRecord = records.ItemOrNothing(mp.ORISCode_, usp.ID_, BreezeHourlyParameterEnum.NOxppm_MDPStart, Nothing)
                If noxppmStart IsNot Nothing AndAlso usp.IsMonMethodDefined_(MonMethodCategory.NOxMassRATO, firstTStamp, lastTStamp) Then usp.MDPStartDates_.NOxConc.Add(noxppmStart.DataSourceDate)
            Next
            ok = CheckRecords_SO2(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_PM(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_Flow(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_CO2(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_O2(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_Moisture(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_Gas(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_Oil(records, mp, firstTStamp, lastTStamp) And ok
            ' These read what the checks above found (missing data start dates, unit F-factors).
            ok = CheckRecords_MDPStartDates(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_FFactorsFromFuels(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_FFactorPIDs(records, mp, firstTStamp, lastTStamp) And ok
            ok = CheckRecords_MATS(records, mp, firstTStamp, lastTStamp) And ok
            records.RemoveRecordsWithUnknownParameters()
            If createCalStatusRecords Then ok = CheckRecords_CreateCalStatusRecords(records, mp, firstTStamp) And ok
            Return ok
        End Function

        ''' <summary>
        ''' Checks that the records reading host PIDs name PIDs the DAHS has; a record naming an
        ''' unknown PID is reported and dropped.
        ''' </summary>
        Public Shared Function CheckRecordsAgainstCedarConfig(ByVal records As BreezeHourlyConfigDictionary, ByVal mp As MonitoringPlan, ByVal di As DIWrapper,
                                                              ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
            Dim ok As Boolean = True
            For Each rec As BreezeHourlyConfigRecord In records.Values
                If rec.Parameter = BreezeHourlyParameterEnum.Unknown OrElse rec.DataSourceType <> DataSourceTypeEnum.PID Then Continue For
                Dim pid As Integer = rec.DataSourcePID
                If di.Param_DoesExist(pid) Then Continue For
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0598", "The PID of a Breeze hourly config record is not defined in CeDAR; record will be ignored.",
                                            "ItemName=" & rec.ItemName, "DataSource=" & rec.DataSourceString)
                rec.SetParameterToUnknown()
                ok = False
            Next
            records.RemoveRecordsWithUnknownParameters()
            Return ok
        End Function

        ''' <summary>
        ''' An FC/FD factor pair read from host PIDs must use the Fd factor PID groups (460-462) and
        ''' the Fc group ten above the Fd one. Missing records and other sources pass.
        ''' </summary>
        Private Shared Function CheckRecords_FFactorPIDs_OnePair(ByVal fc As BreezeHourlyConfigRecord, ByVal fd As BreezeHourlyConfigRecord) As Boolean
            Dim fcGroup As Integer = -1, fdGroup As Integer = -1
            If fc IsNot Nothing AndAlso fc.DataSourceType = DataSourceTypeEnum.PID Then fcGroup = PIDFunctions.GetPIDPart(fc.DataSourcePID, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup)
            If fd IsNot Nothing AndAlso fd.DataSourceType = DataSourceTypeEnum.PID Then fdGroup = PIDFunctions.GetPIDPart(fd.DataSourcePID, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup)
            Dim ok As Boolean = True
            If fdGroup <> -1 AndAlso (fdGroup < cPIDGroupNumber_FdFactor OrElse fdGroup > cPIDGroupNumber_FdFactor2) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0599", "A Breeze FDFACTOR record does not read an Fd factor PID.", "ItemName=" & fd.ItemName)
                ok = False
            End If
            If fcGroup <> -1 AndAlso (fcGroup < cPIDGroupNumber_FcFactor OrElse fcGroup > cPIDGroupNumber_FcFactor2) Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0600", "A Breeze FCFACTOR record does not read an Fc factor PID.", "ItemName=" & fc.ItemName)
                ok = False
            End If
            If ok AndAlso fcGroup <> -1 AndAlso fdGroup <> -1 AndAlso fcGroup - fdGroup <> cPIDGroupNumber_FcFactor - cPIDGroupNumber_FdFactor Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0601", "The Breeze FCFACTOR and FDFACTOR records read PIDs of different F-factor pairs.",
                                            "ItemName=" & fc.ItemName, "ItemName=" & fd.ItemName)
                ok = False
            End If
            Return ok
        End Function

#End Region

    End Class

End Namespace
