' Pushes the values typed into a traverse-point grid row back into the RATATraverseData record
' bound to that row. It normalises each cell to the stored form, and when anything changed it
' recalculates every enclosing level of the RATA test and refreshes the computed cells. The grid
' is three levels deep: a traverse row sits in a grid owned by a flow-run row, which sits in a
' grid owned by a RATA-run row, and each row carries its data object in Tag. Recalculation reads
' the shared fields mtsdTestData, mmpMonPlan and mmsdSystem, then sets mblnEdited and raises
' DataEdited. A second handler checks PGVP cell values before they are committed and cancels
' changes that break length, date or enum rules.
Imports Lantarel.Breeze.XmlOfficialData
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.OfficialDataMain
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General
Imports Lantarel.Common.General.STPMathLib
Imports System.Math
Imports Xceed.Grid
Imports Xceed.Editors

Namespace Lantarel.Breeze.UI.Editors.QA

    Partial Public Class RATA
        Inherits System.Windows.Forms.UserControl
        Implements IQATestDataView

        ''' <summary>
        ''' Each field follows the same pattern. An empty (Nothing) cell clears the stored value and
        ''' counts as an edit only if something was stored. Otherwise the cell is converted, rounded
        ''' where numeric, written back to the cell and stored. blnEdited accumulates with OrElse,
        ''' so once any field differs it stays True.
        ''' </summary>
        Private Sub TraverseRowEditEnded(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Returns when the run-data panel is hidden or no test is loaded, since the later
            ' summary search needs mtsdTestData.
            If Me.pnlRunData.Visible = False OrElse Me.mtsdTestData Is Nothing Then
                Return
            End If

            'Note:  This will be called whenever focus changes away from a row, even when no editing has taken place

            Dim drRunRow As Xceed.Grid.DataRow = TryCast(sender, Xceed.Grid.DataRow)
            ' The record is taken from the row's Tag. A sender that is not a DataRow, or a Tag of
            ' another type, makes the handler do nothing.
            Dim qataRun As Lantarel.Breeze.XmlQACert.RATATraverseData = Nothing
            If drRunRow IsNot Nothing Then qataRun = TryCast(drRunRow.Tag, Lantarel.Breeze.XmlQACert.RATATraverseData)
            If qataRun Is Nothing Then Return

            Dim decTemp As Decimal
            Dim strTemp As String
            'Set to true if a change is made that should trigger recalculation
            Dim blnEdited As Boolean = False

            'These warnings occur on mapping to non-null decimal types.  But we check for value not null before mapping.
#Disable Warning BC42016 ' Conversion from 'Decimal' to 'Decimal' is not implicit.
            ' A cell value that CType cannot convert throws and lands in the Catch. Fields handled
            ' before the failing one are already written to qataRun, but recalculation and
            ' DataEdited are skipped.
            Try
                ' ProbeID
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEID).Value Is Nothing Then
                    blnEdited = blnEdited OrElse Not String.IsNullOrEmpty(qataRun.ProbeID)
                    qataRun.ProbeID = ""
                Else
                    strTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEID).Value, String)
                    ' An empty cell string matches an empty stored ID and does not count as an
                    ' edit.
                    blnEdited = blnEdited OrElse strTemp <> qataRun.ProbeID
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEID).Value = strTemp
                    qataRun.ProbeID = strTemp
                End If

                'Probe Type Code
                Dim eProbeType As XmlQACert.ProbeTypeCodeType
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBETYPE).Value Is Nothing Then
                    ' An empty cell counts as an edit only when the stored code is not Blank.
                    blnEdited = blnEdited OrElse qataRun.ProbeTypeCode <> XmlQACert.ProbeTypeCodeType.Blank
                    qataRun.ProbeTypeCode = Nothing
                Else
                    strTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBETYPE).Value, String)
                    ' Cell text is mapped from its user-friendly form to the enum. The cell is
                    ' then rewritten with the friendly text of the parsed value, so the display
                    ' always matches what is stored.
                    eProbeType = Lantarel.Breeze.QACertMain.QACertMainCommon.ProbeTypeEnumFromFriendlyText(strTemp)
                    blnEdited = blnEdited OrElse qataRun.ProbeTypeCode = Nothing OrElse eProbeType <> qataRun.ProbeTypeCode
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBETYPE).Value = QACertMain.QACertMainCommon.UserFriendlyEnumText(eProbeType)
                    qataRun.ProbeTypeCode = eProbeType
                End If

                'Pressure Code
                Dim ePressureCode As XmlQACert.PressureMeasureCodeType
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PRESSCODE).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.PressureMeasureCode <> XmlQACert.PressureMeasureCodeType.Blank
                    qataRun.PressureMeasureCode = Nothing
                Else
                    strTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PRESSCODE).Value, String)
                    ' Text that is not exactly a defined member name falls back to Blank, because
                    ' IsDefined with a string is case-sensitive. For example, an unknown entry
                    ' becomes Blank and the cell is cleared to "" below.
                    ePressureCode = XmlQACert.PressureMeasureCodeType.Blank
                    If System.Enum.IsDefined(GetType(XmlQACert.PressureMeasureCodeType), strTemp) = True Then
                        ePressureCode = System.Enum.Parse(GetType(XmlQACert.PressureMeasureCodeType), strTemp)
                    End If

                    ' Comparing the enum with Nothing is true when the stored code holds the
                    ' enum's default zero value, so that case always counts as an edit.
                    blnEdited = blnEdited OrElse qataRun.PressureMeasureCode = Nothing OrElse ePressureCode <> qataRun.PressureMeasureCode

                    ' Blank is shown as an empty cell. Any other code is shown through
                    ' FirstEnumName.
                    If ePressureCode = XmlQACert.PressureMeasureCodeType.Blank Then
                        drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PRESSCODE).Value = ""
                    Else
                        drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PRESSCODE).Value = FirstEnumName(ePressureCode)
                    End If

                    qataRun.PressureMeasureCode = ePressureCode
                End If

                'Traverse Method ID
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TRAVMETHID).Value Is Nothing Then
                    blnEdited = blnEdited OrElse Not String.IsNullOrEmpty(qataRun.MethodTraversePointID)
                    qataRun.MethodTraversePointID = ""
                Else
                    strTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TRAVMETHID).Value, String)
                    blnEdited = blnEdited OrElse strTemp <> qataRun.MethodTraversePointID
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TRAVMETHID).Value = strTemp
                    qataRun.MethodTraversePointID = strTemp
                End If

                'Velocity Calibration Coefficient (Cp)
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELCOEF).Value Is Nothing Then
                    ' Clearing goes through the string form of the coefficient, while a present
                    ' value is stored through the nullable decimal property
                    ' VelocityCalibrationCoefficient_.
                    blnEdited = blnEdited OrElse Not String.IsNullOrEmpty(qataRun.VelocityCalibrationCoefficient)
                    qataRun.VelocityCalibrationCoefficient = ""
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELCOEF).Value, Decimal)
                    ' Rounding to three places happens before the comparison, so a difference
                    ' beyond the third decimal is not an edit. Math.Round on a Decimal rounds
                    ' halves to even: 0.8405 becomes 0.840 and 0.8415 becomes 0.842.
                    decTemp = Round(decTemp, 3)
                    blnEdited = blnEdited OrElse Not qataRun.VelocityCalibrationCoefficient_.HasValue OrElse decTemp <> qataRun.VelocityCalibrationCoefficient_
                    ' The rounded value is written back so the cell shows exactly what was stored.
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELCOEF).Value = decTemp
                    qataRun.VelocityCalibrationCoefficient_ = decTemp
                End If

                'Probe Date
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEDATE).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.LastProbeDate_.HasValue
                    qataRun.LastProbeDate_ = Nothing
                Else
                    Dim dtProbeDate As Date = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEDATE).Value, Date)
                    ' The stored nullable date is unwrapped with CDate only after HasValue is
                    ' confirmed, thanks to OrElse short-circuiting.
                    blnEdited = blnEdited OrElse Not qataRun.LastProbeDate_.HasValue OrElse dtProbeDate <> CDate(qataRun.LastProbeDate_)
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PROBEDATE).Value = dtProbeDate
                    qataRun.LastProbeDate_ = dtProbeDate
                End If

                'Average Velocity Head Differential Pressure (dP)
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFF).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.AvgVelDiffPressure_.HasValue
                    qataRun.AvgVelDiffPressure_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFF).Value, Decimal)
                    ' The average differential pressure is kept to three decimals, the same
                    ' precision as Cp.
                    decTemp = Round(decTemp, 3)
                    blnEdited = blnEdited OrElse Not qataRun.AvgVelDiffPressure_.HasValue OrElse decTemp <> qataRun.AvgVelDiffPressure_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFF).Value = decTemp
                    qataRun.AvgVelDiffPressure_ = decTemp
                End If

                'Square of the average velocity head differential pressure
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.AvgSquareVelDiffPressure_.HasValue
                    qataRun.AvgSquareVelDiffPressure_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value, Decimal)
                    ' The squared-average pressure is entered separately and is not derived from
                    ' the dP column here. It is also rounded to three places.
                    decTemp = Round(decTemp, 3)
                    blnEdited = blnEdited OrElse Not qataRun.AvgSquareVelDiffPressure_.HasValue OrElse decTemp <> qataRun.AvgSquareVelDiffPressure_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value = decTemp
                    qataRun.AvgSquareVelDiffPressure_ = decTemp
                End If

                'T Stack Temperature
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TTEMP).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.TStackTemperature_.HasValue
                    qataRun.TStackTemperature_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TTEMP).Value, Decimal)
                    ' Stack temperature is kept to one decimal. For example, 250.25 becomes 250.2
                    ' under round-half-to-even.
                    decTemp = Round(decTemp, 1)
                    blnEdited = blnEdited OrElse Not qataRun.TStackTemperature_.HasValue OrElse decTemp <> qataRun.TStackTemperature_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_TTEMP).Value = decTemp
                    qataRun.TStackTemperature_ = decTemp
                End If

                'Used Point Indicator
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_USED).Value Is Nothing Then
                    ' An empty checkbox value counts as an edit only if the stored indicator is
                    ' not Blank.
                    blnEdited = blnEdited OrElse qataRun.PointUsedIndicator <> XmlQACert.IndicatorType.Blank
                    qataRun.PointUsedIndicator = Nothing
                Else
                    Dim eUsed As XmlQACert.IndicatorType = XmlQACert.IndicatorType.Blank
                    ' A checked box maps to X1 and an unchecked one to X0. The cell is not
                    ' rewritten because it already holds a Boolean.
                    If CBool(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_USED).Value) = True Then
                        eUsed = XmlQACert.IndicatorType.X1
                    Else
                        eUsed = XmlQACert.IndicatorType.X0
                    End If
                    blnEdited = blnEdited OrElse eUsed <> qataRun.PointUsedIndicator
                    qataRun.PointUsedIndicator = eUsed
                End If

                'Number of Wall Effect Adjustment Points (WAF)
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_WAFCOUNT).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.NumberWallEffectsPoints_.HasValue
                    qataRun.NumberWallEffectsPoints_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_WAFCOUNT).Value, Decimal)
                    ' The wall-effect point count is rounded to a whole number, with halves going
                    ' to even: 2.5 becomes 2 and 3.5 becomes 4.
                    decTemp = Round(decTemp)
                    blnEdited = blnEdited OrElse Not qataRun.NumberWallEffectsPoints_.HasValue OrElse decTemp <> qataRun.NumberWallEffectsPoints_
                    ' The cell receives an Int32 for display, while the record keeps the rounded
                    ' Decimal.
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_WAFCOUNT).Value = Convert.ToInt32(decTemp)
                    qataRun.NumberWallEffectsPoints_ = decTemp
                End If

                'Yaw Angle
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_YAW).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.YawAngle_.HasValue
                    qataRun.YawAngle_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_YAW).Value, Decimal)
                    ' Yaw is kept to one decimal.
                    decTemp = Round(decTemp, 1)
                    blnEdited = blnEdited OrElse Not qataRun.YawAngle_.HasValue OrElse decTemp <> qataRun.YawAngle_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_YAW).Value = decTemp
                    qataRun.YawAngle_ = decTemp
                End If

                'Pitch Angle
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PITCH).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.PitchAngle_.HasValue
                    qataRun.PitchAngle_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PITCH).Value, Decimal)
                    ' Pitch is kept to one decimal, like yaw.
                    decTemp = Round(decTemp, 1)
                    blnEdited = blnEdited OrElse Not qataRun.PitchAngle_.HasValue OrElse decTemp <> qataRun.PitchAngle_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_PITCH).Value = decTemp
                    qataRun.PitchAngle_ = decTemp
                End If

                'Calculated velocity
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_CALCVEL).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.CalculatedVelocity_.HasValue
                    qataRun.CalculatedVelocity_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_CALCVEL).Value, Decimal)
                    ' A value typed here is rounded to two decimals and stored. If recalculation
                    ' runs, the cell is overwritten with the recomputed velocity further down.
                    decTemp = Round(decTemp, 2)
                    blnEdited = blnEdited OrElse Not qataRun.CalculatedVelocity_.HasValue OrElse decTemp <> CDec(qataRun.CalculatedVelocity_)
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_CALCVEL).Value = decTemp
                    qataRun.CalculatedVelocity_ = decTemp
                End If

                'Replacement velocity
                If drRunRow.Cells(Me.MCONST_TRAVRUNCOL_REPLACEVEL).Value Is Nothing Then
                    blnEdited = blnEdited OrElse qataRun.ReplacementVelocity_.HasValue
                    qataRun.ReplacementVelocity_ = Nothing
                Else
                    decTemp = CType(drRunRow.Cells(Me.MCONST_TRAVRUNCOL_REPLACEVEL).Value, Decimal)
                    ' Replacement velocity is kept to two decimals and stored as entered; it is
                    ' not refreshed after recalculation.
                    decTemp = Round(decTemp, 2)
                    blnEdited = blnEdited OrElse Not qataRun.ReplacementVelocity_.HasValue OrElse decTemp <> qataRun.ReplacementVelocity_
                    drRunRow.Cells(Me.MCONST_TRAVRUNCOL_REPLACEVEL).Value = decTemp
                    qataRun.ReplacementVelocity_ = decTemp
                End If

                ' Recalculation runs only when a value actually changed, so simply moving focus
                ' between rows costs nothing.
                If blnEdited = True Then
                    Dim drParentRow As Xceed.Grid.DataRow = Nothing
                    Dim drGrandparentRow As Xceed.Grid.DataRow = Nothing
                    Dim qataFlowRun As Lantarel.Breeze.XmlQACert.FlowRATARunData = Nothing
                    Dim qataRataRun As Lantarel.Breeze.XmlQACert.RATARunData = Nothing
                    Dim qataRata As Lantarel.Breeze.XmlQACert.RATAData = Nothing
                    Dim qataSummary As Lantarel.Breeze.XmlQACert.RATASummaryData = Nothing
                    Dim ldLoadData As Lantarel.Breeze.XmlMonPlan.MonitoringLoadData = Nothing

                    ' Walks up one level: the grid holding this row belongs to a flow-run row
                    ' whose Tag is the FlowRATARunData. qataFlowRun stays Nothing if that level or
                    ' type is absent.
                    If drRunRow.ParentGrid IsNot Nothing AndAlso drRunRow.ParentGrid.ParentDataRow IsNot Nothing Then
                        drParentRow = drRunRow.ParentGrid.ParentDataRow
                        qataFlowRun = TryCast(drParentRow.Tag, Lantarel.Breeze.XmlQACert.FlowRATARunData)
                    End If

                    ' Walks up a second level to the RATA-run row and its RATARunData. That
                    ' RATARunData is the key used to locate the summary below.
                    If drParentRow IsNot Nothing AndAlso drParentRow.ParentGrid IsNot Nothing AndAlso drParentRow.ParentGrid.ParentDataRow IsNot Nothing Then
                        drGrandparentRow = drParentRow.ParentGrid.ParentDataRow
                        qataRataRun = TryCast(drGrandparentRow.Tag, Lantarel.Breeze.XmlQACert.RATARunData)
                    End If

                    'Recalculate
                    'Find summary row
                    For Each objItem As Object In mtsdTestData.Items
                        ' Scans every RATAData in the test for the summary whose RATARunData list
                        ' contains the grandparent run. The first match wins.
                        Dim curRata As Lantarel.Breeze.XmlQACert.RATAData = TryCast(objItem, Lantarel.Breeze.XmlQACert.RATAData)
                        If curRata IsNot Nothing Then
                            For Each curSummary As Lantarel.Breeze.XmlQACert.RATASummaryData In curRata.RATASummaryData
                                If curSummary IsNot Nothing AndAlso
                                  curSummary.RATARunData IsNot Nothing AndAlso
                                  curSummary.RATARunData.Contains(qataRataRun) Then
                                    qataSummary = curSummary
                                    qataRata = curRata

                                    'Find load level
                                    Dim uspStackPipe As Lantarel.Breeze.XmlMonPlan.IUnitStackPipe = mmpMonPlan.FindStackPipe_(mtsdTestData.USPID)
                                    If uspStackPipe IsNot Nothing AndAlso mtsdTestData.EndDateTime_.HasValue Then
                                        ldLoadData = uspStackPipe.FindMonitorLoad_(mtsdTestData.EndDateTime_.Value)
                                    End If
                                    ' Exit For leaves only the summary loop. The qataRata check
                                    ' below then breaks the outer loop.
                                    Exit For
                                End If
                            Next
                            If qataRata IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next

                    Dim blnPerfAuditWorkAround As Boolean
                    ' When no matching summary is found, the recalculation and cell refresh are
                    ' skipped. The control is still marked edited and DataEdited is still raised.
                    If qataRata IsNot Nothing Then
                        blnPerfAuditWorkAround = False
                        ' The workaround flag becomes True only for a PM system whose test has at
                        ' least one qualification with claim code NLE. It is passed on to
                        ' RecalculateRATAData.
                        If mmsdSystem IsNot Nothing AndAlso mmsdSystem.SystemTypeCode = XmlMonPlan.SystemTypeCodeType.PM AndAlso mtsdTestData.TestQualificationData IsNot Nothing Then
                            For Each curTestQual As Lantarel.Breeze.XmlQACert.TestQualificationData In mtsdTestData.TestQualificationData
                                blnPerfAuditWorkAround = blnPerfAuditWorkAround OrElse curTestQual.TestClaimCode = TestClaimCodeType.NLE
                            Next
                        End If

                        ' Recalculation runs bottom-up: traverse point, then flow run, then
                        ' RATA-run reference value, then summary, then RATA, then test summary.
                        ' Each step reads what the previous one produced, so reordering would feed
                        ' stale values upward.
                        DataPrep_RATA.RecalculateRATATraverseData(qataFlowRun, qataRun)
                        DataPrep_RATA.RecalculateFlowRATARunData(qataSummary, qataFlowRun)
                        ' The RATA run's reference value is copied from the flow run's average
                        ' stack flow rate, so the summary sees the new flow.
                        qataRataRun.RATAReferenceValue_ = qataFlowRun.AverageStackFlowRate_
                        DataPrep_RATA.RecalculateRATASummaryData(mmsdSystem, qataSummary)
                        DataPrep_RATA.RecalculateRATAData(mmsdSystem, ldLoadData, qataRata, mmpMonPlan.ReportsOzoneSeasonOnly_, blnPerfAuditWorkAround)
                        DataPrep_RATA.RecalulateTestSummaryForRATA(mtsdTestData)

                        ' The recalculated velocity replaces whatever was typed into the
                        ' calculated-velocity column. A Nothing result clears the cell.
                        If qataRun.CalculatedVelocity_ IsNot Nothing Then
                            drRunRow.Cells(MCONST_TRAVRUNCOL_CALCVEL).Value = CDec(qataRun.CalculatedVelocity_)
                        Else
                            drRunRow.Cells(MCONST_TRAVRUNCOL_CALCVEL).Value = Nothing
                        End If

                        ' The parent flow-run row shows the new average stack flow and the average
                        ' velocity without wall effects, or empty cells when those are Nothing.
                        If qataFlowRun IsNot Nothing Then
                            If qataFlowRun.AverageStackFlowRate_ IsNot Nothing Then
                                drParentRow.Cells(MCONST_FLOWRUNCOL_FLOW).Value = CDec(qataFlowRun.AverageStackFlowRate_)
                            Else
                                drParentRow.Cells(MCONST_FLOWRUNCOL_FLOW).Value = Nothing
                            End If
                            If qataFlowRun.AvgVelocityWithoutWallEffects_ IsNot Nothing Then
                                drParentRow.Cells(MCONST_FLOWRUNCOL_VELNOWAF).Value = CDec(qataFlowRun.AvgVelocityWithoutWallEffects_)
                            Else
                                drParentRow.Cells(MCONST_FLOWRUNCOL_VELNOWAF).Value = Nothing
                            End If
                        End If

                        ' The grandparent RATA-run row shows the reference value just copied from
                        ' the flow run.
                        If qataRataRun IsNot Nothing Then
                            If qataRataRun.RATAReferenceValue_ IsNot Nothing Then
                                drGrandparentRow.Cells(MCONST_RATARUNCOL_REFVALUE).Value = CDec(qataRataRun.RATAReferenceValue_)
                            Else
                                drGrandparentRow.Cells(MCONST_RATARUNCOL_REFVALUE).Value = Nothing
                            End If
                        End If
                    End If

                    ' Marks the control dirty and notifies listeners, whether or not a summary was
                    ' found for recalculation.
                    mblnEdited = True
                    RaiseEvent DataEdited(Me, New System.EventArgs())
                End If

            Catch ex As Exception
                ' Failures are shown in a message box and also raised as an error message under
                ' code BUIQA-0190.
                MsgBox("Error in validating traverse row:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0190", ex.Message)
            End Try
#Enable Warning BC42016 ' Conversion from 'Decimal' to 'Decimal' is not implicit.
        End Sub

        ''' <summary>
        ''' Runs before a PGVP cell commits a new value. Setting e.Cancel rejects the value, and the
        ''' cell keeps its previous content. Each check is chosen by the cell's field name.
        ''' </summary>
        Private Sub PGVPCell_ValueChanging(ByVal sender As Object, ByVal e As Xceed.Grid.ValueChangingEventArgs)
            Dim dcPGVPCell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
            If dcPGVPCell Is Nothing Then
                Return
            End If

            Try
                'Check for any invalid changes
                Select Case dcPGVPCell.FieldName
                    Case MCONST_PGVPCOL_VENDOR
                        ' Vendor IDs longer than 8 characters are rejected, so a 9-character entry
                        ' is cancelled. A Nothing value passes.
                        If e.NewValue IsNot Nothing AndAlso e.NewValue.ToString().Length > 8 Then
                            MsgBox("Vendor IDs cannot exceed 8 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                        End If
                    Case MCONST_PGVPCOL_ID
                        ' Cylinder IDs longer than 25 characters are rejected. A Nothing value
                        ' passes.
                        If e.NewValue IsNot Nothing AndAlso e.NewValue.ToString().Length > 25 Then
                            MsgBox("Cylinder IDs cannot exceed 25 characters.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                        End If
                    Case MCONST_PGVPCOL_EXP
                        ' The expiration value must be something IsDate accepts. Nothing passes.
                        If e.NewValue IsNot Nothing AndAlso Not IsDate(e.NewValue) Then
                            MsgBox("Invalid time entry.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                        End If
                    ' Any gas code is accepted here, whatever its type.
                    Case MCONST_PGVPCOL_GASCODE
                        'Don't restrict input based on type
                    Case MCONST_PGVPCOL_GASLVL
                        ' Unlike the other columns, Nothing is rejected here. A string must
                        ' exactly match a defined gas-level member name. A value of a type
                        ' IsDefined does not accept makes it throw, which the Catch handles.
                        If e.NewValue Is Nothing OrElse Not [Enum].IsDefined(GetType(XmlQACert.GasLevelCodeType), e.NewValue) Then
                            MsgBox("Invalid gas level entry.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                            e.Cancel = True
                        End If
                End Select

            Catch ex As Exception
                ' The error is reported and raised under code BUIQA-0191. e.Cancel keeps whatever
                ' value it had when the exception occurred.
                MsgBox("Error in validating PGVP row:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Err, "BUIQA-0191", ex.Message)
            End Try
        End Sub

    End Class
End Namespace
