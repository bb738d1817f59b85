' Runs a fixed sequence of hourly-data conflict checks against one monitoring plan, Breeze
' configuration and raw DPA set, with every check writing into one shared conflict collection
' created here. The required inputs are validated first. Each check module's Run is then called in
' turn, with progress reported between steps. The Boolean results are combined so that the overall
' result is False if any check reports failure, yet every check still runs. An unexpected
' exception discards the collection and reports failure, and the progress object is closed on
' every exit.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Common.General
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Breeze.General

''' <summary>
''' The main conflict check entry point for hourly parameters
''' </summary>
Public Class ConflictChecksMain

    ''' <summary>
    ''' Run all hourly conflict checks
    ''' </summary>
    ''' <param name="mp">The monitoring plan</param>
    ''' <param name="breezeRecords">Dictionary of Breeze records</param>
    ''' <param name="rawHourlyData">Dictionary of hourly DPAs</param>
    ''' <param name="unitFolder">Path to Unit folder</param>
    ''' <param name="lkAnalyzerUsagePeriods">Collection of like-kind analyzer substitute usage periods</param>
    ''' <param name="dataImportOverridePeriods">Collection of manual data override periods</param>
    ''' <param name="conflicts">The conflict collection to populate (new collection)</param>
    ''' <param name="progress">An object to receive UI progress reports during the check</param>
    ''' <returns>True if the conflict checks ran successfully, False otherwise.</returns>
    Public Shared Function FindHourlyConflicts( _
                    ByVal di As DIWrapper, _
                    ByVal mp As XmlMonPlan.MonitoringPlan, _
                    ByVal breezeRecords As BreezeHourlyConfigDictionary, _
                    ByVal rawHourlyData As DPADictionary, _
                    ByVal unitFolder As String, _
                    ByVal lkAnalyzerUsagePeriods As IList(Of ILKAnalyzerUsagePeriod), _
                    ByVal dataImportOverridePeriods As IList(Of IDataImportOverridePeriod), _
                    ByRef conflicts As ConflictCollection, _
                    Optional ByVal progress As Lantarel.Common.General.IProgress = Nothing _
                        ) As Boolean
        ' Starts True so that the And chain below can only turn it False.
        Dim result As Boolean = True ' our return value
        Try
            If progress IsNot Nothing Then progress.UpdateProgress(0, 100, "Checking for conflicts in hourly data...")
            ' The caller's collection is replaced before validation, so even an early False return
            ' leaves the ByRef argument holding a fresh empty collection rather than what was
            ' passed in.
            conflicts = New ConflictCollection

            ' nag if any items are missing
            If mp Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0101", _
                                            "Can't check for conflicts in hourly data. Monitoring plan is missing.")
                ' Returning inside Try still runs the Finally block, so progress.Done is also
                ' called on these early exits.
                Return False
            End If
            If breezeRecords Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0102", _
                                            "Can't check for conflicts in hourly data. Breeze configuration is missing.")
                Return False
            End If
            If rawHourlyData Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Serious, "BCC-0103", _
                                            "Can't check for conflicts in hourly data. Raw hourly data is missing.")
                Return False
            End If

            ' Start checks
            If progress IsNot Nothing Then progress.UpdateProgress(6, 100)
            ' VB's And evaluates both operands, so a failing check does not stop later ones. For
            ' example, if BiasFactorCheck returns False, result becomes False while MIDandCIDCheck
            ' and the rest still run and add their conflicts.
            result = result And MCAndOutOfRangeCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            ' Progress advances by 6 out of 100 after each check, and the last step jumps from 84
            ' straight to 100.
            If progress IsNot Nothing Then progress.UpdateProgress(12, 100)
            result = result And AddOnControlStatusCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(18, 100)
            result = result And BiasFactorCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(24, 100)
            result = result And MIDandCIDCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(30, 100)
            result = result And UnitRangeCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(36, 100)
            result = result And FuelStatusTimeCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(42, 100)
            ' Only this check receives the unit folder path.
            result = result And FuelRangeCheck.Run(mp, breezeRecords, rawHourlyData, unitFolder, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(48, 100)
            result = result And UnitFuelTimeCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(54, 100)
            result = result And UnmonitoredBypassStackCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(60, 100)
            ' For a simplex plan this check is skipped and result keeps its prior value.
            If Not mp.IsSimplex_() Then result = result And UnitStackPipeTimeCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(66, 100)
            result = result And MATSOpCodeCheck.Run(di, mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(72, 100)
            result = result And CalOOCCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(78, 100)
            ' The usage periods go only to this check, which returns True without examining any
            ' data when they are Nothing or empty.
            result = result And LKAnalyzerCheck.Run(mp, breezeRecords, rawHourlyData, lkAnalyzerUsagePeriods, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(84, 100)
            result = result And DataOverrideCheck.Run(mp, breezeRecords, rawHourlyData, conflicts)
            If progress IsNot Nothing Then progress.UpdateProgress(100, 100)
        Catch e As Exception
            MessageRaising.RaiseMessage( _
                 SeverityLevel.Serious, "BCC-0104", "Can't check for conflicts in hourly data.", _
                 New String() {e.Message})
            ' Conflicts found before the exception are dropped, so callers must handle a Nothing
            ' collection when the result is False.
            conflicts = Nothing
            result = False
        Finally
            ' Runs on every exit path: success, failed validation or exception.
            If progress IsNot Nothing Then progress.Done()
        End Try
        Return result
    End Function

End Class
