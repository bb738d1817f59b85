' Post-processing for the Breeze hourly config dictionary. Each routine takes the dictionary of
' config records keyed by item name and changes it in place, checking it against a monitoring plan
' or a list of override periods. One routine adds derived QA calibration-status records for every
' VMC record, based on the spans the plan defines in the calendar quarter. Another attaches
' data-import override periods that overlap a time window to the records they name. A third checks
' the unit-level MATS records against the plan's MATS methods and load data: it raises warnings,
' and either fails or marks the record Unknown. Besides the dictionary itself, the routines share
' no state.
Imports Lantarel.Breeze.XmlEmissions.CodingDefinitions
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport
Partial Public Class BreezeHourlyConfigLoader

#Region "Post-Processing"

#Region "Create CalStatus Records"

    ''' <summary>
    ''' Walks every existing record and, for each VMC parameter, builds the companion QA calibration
    ''' records for the same ORIS and unit. Gas parameters get three records per defined span scale,
    ''' or five when the plan reports offline cals. For example, NOx with both scales defined and
    ''' offline cals reported yields 2 × 5 = 10 records, while NOx with only scale 2 defined and no
    ''' offline cals yields 3 low-range records.
    ''' </summary>
    Private Shared Function CheckRecords_CreateCalStatusRecords(ByVal records As BreezeHourlyConfigDictionary,
                                                                ByVal mp As MonitoringPlan, ByVal tstamp As Date) As Boolean
        ' Scratch variable that each AssembleItemName call below overwrites just before the record
        ' that uses it is created.
        Dim itemname As String
        ' Every generated record gets this same data-source value: the FromCalData member name,
        ' upper-cased, so "FROMCALDATA".
        Dim calStatusDsc As String = DataSourceConstantEnum.FromCalData.ToString.ToUpper
        ' New records are buffered here and merged only after the loop, so the dictionary is not
        ' changed while its Values are being enumerated.
        Dim newRecords As List(Of BreezeHourlyConfigRecord) = New List(Of BreezeHourlyConfigRecord)
        ' The span checks below ask about the whole calendar quarter that contains tstamp, not
        ' just that one hour.
        Dim firstDate As Date = CalendarRoutines.GetFirstDateInQuarter(tstamp)
        Dim lastDate As Date = CalendarRoutines.GetLastDateTimeInQuarter(tstamp)

        ' Add all CalStatus, HrsSinceOnlinCal, and HrsIntoSdGP records that we know we'll need
        For Each rec As BreezeHourlyConfigRecord In records.Values
            ' Only the six VMC parameters below produce records. Every other record is left as it
            ' is, and records made by this method are never fed back into this loop.
            Select Case rec.Parameter

                ' NOx: span scale 1 produces the HighRange-suffixed items and span scale 2 the
                ' LowRange-suffixed items. The two checks are independent, so a unit may get
                ' either set, both or neither.
                Case BreezeHourlyParameterEnum.NOxppm_VMC
                    ' Span scale #1
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.NOX, SpanScaleCodeType._1, firstDate, lastDate, False) Then
                        ' High range
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange, Nothing)
                        ' Each new record is built only from its assembled item name and the
                        ' shared data-source constant, whatever the source VMC record holds.
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalHighRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodHighRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        ' ReportsOfflineCals_ is read from the plan, not the unit. When it is set,
                        ' it adds the two extra records to every defined scale of every unit
                        ' alike.
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalHighRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalHighRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If
                    ' Low range
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.NOX, SpanScaleCodeType._2, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QAHrsSinceOnlineCalLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.NOxppm_QAHrsIntoSUGracePeriodLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.NOxppm_QAHrsSinceAnyCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.NOxppm_QAOpHrsSinceOnlineCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If

                ' O2 dry: scale 1 uses the unsuffixed parameter names and scale 2 the
                ' LowRange-suffixed ones. The NOx and SO2 branches use HighRange names for scale 1
                ' instead.
                Case BreezeHourlyParameterEnum.O2Dry_VMC
                    ' Span scale #1
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.O2dry, SpanScaleCodeType._1, firstDate, lastDate, False) Then
                        ' High range
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QACalStatus, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCal, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriod, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If
                    ' Low range
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.O2dry, SpanScaleCodeType._2, firstDate, lastDate, False) Then
                        ' Low range
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QAHrsSinceOnlineCalLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Dry_QAHrsIntoSUGracePeriodLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Dry_QAHrsSinceAnyCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Dry_QAOpHrsSinceOnlineCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If

                ' O2 wet: both span checks in this branch ask about the O2dry span component type,
                ' the same as the O2Dry branch. So a unit's wet and dry O2 items depend on the
                ' same spans.
                Case BreezeHourlyParameterEnum.O2Wet_VMC
                    ' Span scale #1
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.O2dry, SpanScaleCodeType._1, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QACalStatus, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCal, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriod, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If
                    ' Low range
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.O2dry, SpanScaleCodeType._2, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QAHrsSinceOnlineCalLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.O2Wet_QAHrsIntoSUGracePeriodLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Wet_QAHrsSinceAnyCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.O2Wet_QAOpHrsSinceOnlineCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If

                ' CO2 follows the O2 naming pattern: unsuffixed items for scale 1 and LowRange
                ' items for scale 2.
                Case BreezeHourlyParameterEnum.CO2_VMC
                    ' Span scale #1
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.CO2, SpanScaleCodeType._1, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QACalStatus, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCal, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriod, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCal, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If
                    ' Low range
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.CO2, SpanScaleCodeType._2, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QACalStatusLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QAHrsSinceOnlineCalLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.CO2_QAHrsIntoSUGracePeriodLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.CO2_QAHrsSinceAnyCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.CO2_QAOpHrsSinceOnlineCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If

                ' SO2 follows the NOx pattern, with HighRange items for scale 1 and LowRange items
                ' for scale 2.
                Case BreezeHourlyParameterEnum.SO2ppm_VMC
                    ' Span scale #1
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.SO2, SpanScaleCodeType._1, firstDate, lastDate, False) Then
                        ' High range
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalHighRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodHighRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalHighRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalHighRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If
                    ' Low range
                    If mp.FindUnitStackPipe_(rec.UnitStackPipeID).IsSpanDefined_(SpanComponentTypeCodeType.SO2, SpanScaleCodeType._2, firstDate, lastDate, False) Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceOnlineCalLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.SO2ppm_QAHrsIntoSUGracePeriodLowRange, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        If mp.ReportsOfflineCals_ Then
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.SO2ppm_QAHrsSinceAnyCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                            itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                                 BreezeHourlyParameterEnum.SO2ppm_QAOpHrsSinceOnlineCalLowRange, Nothing)
                            newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        End If
                    End If

                ' Flow always produces six records, or eight when offline cals are reported. These
                ' are three calibration items, two optional offline-cal items and three
                ' interference-check items.
                Case BreezeHourlyParameterEnum.Flow_VMC
                    ' Flow records are created without checking for spans on a particular scale.

                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QACalStatus, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineCal, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodCal, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    If mp.ReportsOfflineCals_ Then
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                             BreezeHourlyParameterEnum.Flow_QAHrsSinceAnyCal, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                        itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID,
                                                                             BreezeHourlyParameterEnum.Flow_QAOpHrsSinceOnlineCal, Nothing)
                        newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    End If
                    ' The three interference-check items are added whether or not offline cals are
                    ' reported.
                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QAHrsSinceOnlineIntfCheck, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))
                    itemname = HourlyParameterFunctions.AssembleItemName(rec.ORIS, rec.UnitStackPipeID, BreezeHourlyParameterEnum.Flow_QAHrsIntoSUGracePeriodIntfCheck, Nothing)
                    newRecords.Add(New BreezeHourlyConfigRecord(itemname, calStatusDsc))

            End Select
        Next rec

        ' Add in the records we just created
        For Each rec As BreezeHourlyConfigRecord In newRecords
            ' Items already in the dictionary keep their existing record, so a config-supplied
            ' record is never replaced. When two VMC records lead to the same item name, the first
            ' one built wins and later copies are dropped.
            If records.ContainsKey(rec.ItemName) = False Then records.Add(rec.ItemName, rec)
        Next rec

        ' No path returns False. An undefined span only means fewer records are made, not a
        ' failure.
        Return True

    End Function

    ''' <summary>
    ''' Attaches each override period that overlaps the window firstTStamp to lastTStamp to the
    ''' config record named by the period. Periods outside the window, or with a null or empty item
    ''' name, are skipped silently. A period that names an unknown record raises a warning and makes
    ''' the result False, but the remaining periods are still processed.
    ''' </summary>
    Public Shared Function LoadDataImportOverridePeriods(ByVal records As BreezeHourlyConfigDictionary,
                ByVal dataImportOverridePeriods As IList(Of IDataImportOverridePeriod),
                ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean

        ' Only a missing config record clears this flag. Skipped periods never affect it.
        Dim success As Boolean = True

        For Each periodIn As IDataImportOverridePeriod In dataImportOverridePeriods
            ' The overlap test is inclusive at both ends. With a window from 2020/01/01 00 to
            ' 2020/03/31 23, a period from 2019/12/30 00 to 2020/01/01 00 qualifies because its
            ' last hour equals the window start. A period ending at 2019/12/31 23 does not
            ' qualify.
            If periodIn.FirstDateHour <= lastTStamp AndAlso periodIn.LastDateHour >= firstTStamp AndAlso
                Not String.IsNullOrEmpty(periodIn.BreezeHourlyConfigItemName) Then
                ' The name is upper-cased before lookup, so it matches keys stored in upper case
                ' whatever the case of the period's name. Nothing means no record has that key.
                Dim hourlyParmRecord As BreezeHourlyConfigRecord = records.ItemOrNothing(periodIn.BreezeHourlyConfigItemName.ToUpper())
                If hourlyParmRecord Is Nothing Then
                    ' The warning carries the period bounds, formatted to the hour, so the ignored
                    ' period can be identified.
                    MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0505",
                         String.Format("Could not load data override period. Could not find Breeze config record '{0}'. This override period will be ignored.",
                         periodIn.BreezeHourlyConfigItemName),
                         {"PeriodStart=" & periodIn.FirstDateHour.ToString("yyyy/MM/dd HH"), "PeriodEnd=" & periodIn.LastDateHour.ToString("yyyy/MM/dd HH")})
                    success = False
                Else
                    ' The period object is appended without a duplicate check. Running this twice
                    ' with the same list attaches every period twice.
                    hourlyParmRecord.DataImportOverridePeriods.Add(periodIn)
                End If
            End If
        Next periodIn

        Return success

    End Function
#End Region

#Region "MATS"

    ''' <summary>
    ''' For each unit, stack or pipe in the plan, this checks two unit-level records against what
    ''' the plan requires in the window: the MATS SUSD flag and MATS load. A record the plan needs
    ''' but that is missing raises a warning and fails the result. A record that is present but not
    ''' needed raises a warning and is marked Unknown, which leaves the result unchanged. Records
    ''' for units not listed in the plan are never looked at.
    ''' </summary>
    Private Shared Function CheckRecords_MATS(ByVal records As BreezeHourlyConfigDictionary,
                     ByVal mp As MonitoringPlan, ByVal firstTStamp As Date, ByVal lastTStamp As Date) As Boolean
        ' Set to False by the first missing required record. It is never set back to True.
        Dim success As Boolean = True

        ' ======   UNIT-LEVEL Flags are CHECKED here.  Then if they are present, but the monitoring
        ' plan does not include a monitoring plan method definition, then the record will be reset
        ' to "Unknown" and ignored.
        ' ======
        Dim rec As BreezeHourlyConfigRecord
        ' Both flags are recomputed for every unit, so the initial False values and any value from
        ' an earlier unit never carry over.
        Dim isUsingSusd As Boolean = False
        Dim isReportingMatsLoad As Boolean = False
        For Each unitStackPipe As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe In mp.UnitsStacksPipes_
            ' Looks up the record by plan ORIS, unit ID and parameter. Nothing means the config
            ' has no such item for this unit.
            rec = records.ItemOrNothing(mp.ORISCode_, unitStackPipe.ID_, BreezeHourlyParameterEnum.Unit_MATSSUSDFlag, Nothing)
            ' A MATS method anywhere in the window is what marks the unit as needing the MATS
            ' SUSD flag.
            isUsingSusd = unitStackPipe.IsMonMethodDefined_(MonMethodCategory.MATS_Any, firstTStamp, lastTStamp)
            ' Needed but absent: the unit is still checked for MATS load below, and the method
            ' still goes on to the following units.
            If rec Is Nothing AndAlso isUsingSusd Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0520",
                                            "The monitoring plan indicates that MATS are to be reported, but Unit.MATSSUSDFlag is missing from the Breeze hourly config records.",
                                             {"ORIS=" & mp.ORISCode_, "Unit ID=" & unitStackPipe.ID_})
                success = False
            ElseIf rec IsNot Nothing AndAlso isUsingSusd = False Then
                ' Present but not needed: the record stays in the dictionary, but its parameter is
                ' changed so that later processing treats it as Unknown.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0521",
                     "A Breeze hourly Unit.MATSSUSDFlag record is only needed for a unit that reports MATS values; record will be ignored.",
                     {"ItemName=" & rec.ItemName})
                rec.SetParameterToUnknown()
            End If

            ' The second check, on MATS load, reuses rec for the load record of the same unit.
            rec = records.ItemOrNothing(mp.ORISCode_, unitStackPipe.ID_, BreezeHourlyParameterEnum.Unit_MATSLoad, Nothing)
            ' An LEE method anywhere in the window is the starting condition. The load-data scan
            ' below can only turn it off, never on.
            isReportingMatsLoad = unitStackPipe.IsMonMethodDefined_(MonMethodCategory.LEE, firstTStamp, lastTStamp)
            ' When the unit has no load data, or an empty list, the LEE result alone decides
            ' whether a MATSLoad record is needed.
            If isReportingMatsLoad AndAlso unitStackPipe.MonitoringLoadData IsNot Nothing AndAlso
               unitStackPipe.MonitoringLoadData.Count > 0 Then

                ' First, check to see if the unit is using the SUSD load method "LBMW"...
                ' In which case, we'll have to turn per-hour reporting of load on/off via
                ' the MontoringLoadData records
                Dim loadBasedOnGrossload As Boolean = False
                ' The scan stops at the first load record that qualifies. Which one it finds does
                ' not matter, because only the yes-or-no answer is kept.
                For Each monLoadData As MonitoringLoadData In unitStackPipe.MonitoringLoadData
                    ' A load record qualifies when its units code is not CFACTSUSD, its begin or
                    ' end is on or before lastTStamp, and its begin or end is on or after
                    ' firstTStamp. A record that begins before the window and ends after it
                    ' passes. A record that begins and ends before firstTStamp fails.
                    If monLoadData.MaximumLoadUnitsOfMeasureCode <> MaximumLoadUnitsOfMeasureCodeType.CFACTSUSD AndAlso
                       (monLoadData.BeginDateHour_ <= lastTStamp OrElse monLoadData.EndDateHour_ <= lastTStamp) AndAlso
                       (monLoadData.BeginDateHour_ >= firstTStamp OrElse monLoadData.EndDateHour_ >= firstTStamp) Then
                        loadBasedOnGrossload = True
                        Exit For
                    End If
                Next monLoadData
                ' With an LEE method and load data but no qualifying load record, this becomes
                ' False. Any MATSLoad record that exists is then marked Unknown below.
                isReportingMatsLoad = loadBasedOnGrossload
            End If
            ' Same needed-versus-present check as for the SUSD flag: a missing record fails the
            ' result, and a surplus record is neutralised without failing.
            If rec Is Nothing AndAlso isReportingMatsLoad Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0528",
                       "The monitoring plan indicates the MATS lb/MW are to be reported, but Unit.MATSLoad is missing from the Breeze hourly config records.",
                                            {"ORIS=" & mp.ORISCode_, "Unit ID=" & unitStackPipe.ID_})
                success = False
            ElseIf rec IsNot Nothing AndAlso isReportingMatsLoad = False Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BDI-0529",
                            "A Breeze hourly Unit.MATSLoad record is only needed for a unit that reports lb/MW values; record will be ignored.",
                                            {"ItemName=" & rec.ItemName})
                rec.SetParameterToUnknown()
            End If

        Next unitStackPipe

        ' False only when some unit lacked a required MATS record. Records that were marked
        ' Unknown do not affect the result.
        Return success

    End Function
#End Region

#End Region

    ''' <summary>
    ''' The three values are fixed explicitly at 0, 1 and 2. Because 0 is the default value of any
    ''' enum, an uninitialised variable of this type reads as FFactorIsNotFROMFUEL, not
    ''' FFactorNotDefined.
    ''' </summary>
    Private Enum FFactorFromFuelEnum
        FFactorIsNotFROMFUEL = 0
        FFactorIsFROMFUEL = 1
        FFactorNotDefined = 2

    End Enum

End Class

End Namespace
