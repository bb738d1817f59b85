' Copies RATA-related XML data objects into Xceed grid rows and fills the test qualification
' controls of the partial RATA user control. Each SetDataRowCells overload follows the same
' pattern. It returns at once for a missing row and blanks every cell when the data object is
' missing. Otherwise it finds each expected column by its constant, writes the converted value,
' and records whether any column was absent. It then raises a single warning after all present
' columns are written. DisplayTestQualification fills the claim combo and text boxes and chooses
' their read-only state from the claim code and the mblnReadOnly field, while HideDisplays only
' changes panel visibility.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.Utilities
Imports Lantarel.Common.General.ConfigMonitoringFormat
Imports Lantarel.Common.General.FileManagement
Imports Lantarel.Common.General.cemsExceptionManager
Imports Lantarel.Breeze.Common
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain.DataTransmission
Imports Lantarel.Breeze.QACertMain.DataRepository
Imports Lantarel.Breeze.QACertMain.QACertMainCommon
Imports Lantarel.Breeze.DataImport.ImportWizard.QADataImport
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.EmissionsMain.WorkingObjects
Imports Lantarel.Breeze.EmissionsMain.ConfigDataRepository

Namespace Lantarel.Breeze.UI.Editors.QA
    Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region " Windows Form Designer generated code "

#End Region

        ''Xceed grid column IDs


        ''''<summary>
        '''''Sets the values in a row of data.
        ''''</summary>
        ''''<param name="dr">DataRow to set cell value.</param>
        ''''<param name="rundata">Data used to set the current row.</param>
        ''''<remarks></remarks>
        Private Sub SetDataRowCells(ByVal dr As Xceed.Grid.DataRow, ByVal rundata As Lantarel.Breeze.XmlQACert.RATARunData)
            ' Reused for every column lookup in this overload; a negative value from IndexOf means
            ' the row has no cell for that column.
            Dim colindex As Integer

            ' With no row there is nothing to write, so the method leaves quietly and raises no
            ' warning.
            If dr Is Nothing Then Return

            ' Missing run data blanks every cell in the row so no values from a previous record
            ' stay on screen; the early Return also skips the missing-column warning.
            If rundata Is Nothing Then
                For Each c As Xceed.Grid.DataCell In dr.Cells
                    c.Value = Nothing
                Next
                Return
            End If

            ' Set by any absent column but never stops the remaining lookups, so every column that
            ' does exist is still filled and at most one warning is raised per call.
            Dim blnCellDNE As Boolean = False

            ' Each block below looks up a column's position first and only writes when the cell
            ' exists, so a grid built with fewer columns does not cause an index error.
            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_RUNNUMBER)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The run number is stored in the cell as an Integer; any exception thrown by
                ' Convert.ToInt32 is not caught here and reaches the caller.
                dr.Cells(colindex).Value = Convert.ToInt32(rundata.RunNumber)
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_BEGINDATE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The date is written as held by the run data; the begin time is written to its
                ' own column in the next block.
                dr.Cells(colindex).Value = rundata.BeginDate
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_BEGINTIME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The cell gets a value only when both the hour and the minute parse as integers
                ' and lie within 0–23 and 0–59. For example, "14" and "5" give 14:05, while
                ' "24","00" or an empty hour give an empty cell.
                Dim intHourValue As Integer = 0
                Dim intMinuteValue As Integer = 0
                If Integer.TryParse(rundata.BeginHour, intHourValue) AndAlso Integer.TryParse(rundata.BeginMinute, intMinuteValue) Then
                    If ((intHourValue >= 0) AndAlso (intHourValue <= 23)) AndAlso ((intMinuteValue >= 0) AndAlso (intMinuteValue <= 59)) Then
                        ' The date part is fixed at 1 January of year 1, so only the time of day
                        ' in this DateTime carries meaning.
                        dr.Cells(colindex).Value = New DateTime(1, 1, 1, intHourValue, intMinuteValue, 0)
                    Else
                        ' Out-of-range numbers clear the cell instead of throwing from the
                        ' DateTime constructor.
                        dr.Cells(colindex).Value = Nothing
                    End If
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_ENDDATE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = rundata.EndDate
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_ENDTIME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' End time follows the same parse-and-range rule as begin time, so "23","59" shows
                ' 23:59 and "7","60" leaves the cell empty.
                Dim intHourValue As Integer = 0
                Dim intMinuteValue As Integer = 0
                If Integer.TryParse(rundata.EndHour, intHourValue) AndAlso Integer.TryParse(rundata.EndMinute, intMinuteValue) Then
                    If ((intHourValue >= 0) AndAlso (intHourValue <= 23)) AndAlso ((intMinuteValue >= 0) AndAlso (intMinuteValue <= 59)) Then
                        dr.Cells(colindex).Value = New DateTime(1, 1, 1, intHourValue, intMinuteValue, 0)
                    Else
                        dr.Cells(colindex).Value = Nothing
                    End If
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_CEMVALUE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The nullable CEM value is written as is; a value without content leaves the cell
                ' blank.
                dr.Cells(colindex).Value = rundata.CemValue_
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_REFVALUE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = rundata.RATAReferenceValue_
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_VALUEDIFF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The difference is computed only when both values are present. For example, CEM
                ' 105.2 and reference 100.0 give 5.2. If either is missing the cell is cleared
                ' rather than subtracting the default of zero, which would show a misleading
                ' number.
                If ((rundata.CemValue_.HasValue) AndAlso (rundata.RATAReferenceValue_.HasValue)) Then
                    dr.Cells(colindex).Value = (rundata.CemValue_.GetValueOrDefault - rundata.RATAReferenceValue_.GetValueOrDefault)
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_LOAD)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = rundata.GrossUnitLoad_
            End If

            colindex = dr.Cells.IndexOf(MCONST_RATARUNCOL_STATUS)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The status cell is a Boolean that is True only for the Rejected run status;
                ' every other status code shows False.
                If (rundata.RunStatusCode = RunStatusCodeType.Rejected) Then
                    dr.Cells(colindex).Value = True
                Else
                    dr.Cells(colindex).Value = False
                End If
            End If

            ' Raised once per call if any lookup failed; each overload uses its own message code
            ' so the warning identifies which data type could not be fully displayed.
            If blnCellDNE Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0119", "Unable to set RATARunData cell value, column(s) do not exist.")
            End If

        End Sub

        ''''<summary>
        '''''Sets the values in a row of data.
        ''''</summary>
        ''''<param name="dr">DataRow to set cell value.</param>
        ''''<param name="flowdata">Data used to set the current row.</param>
        ''''<remarks></remarks>
        Private Sub SetDataRowCells(ByVal dr As Xceed.Grid.DataRow, ByVal flowdata As Lantarel.Breeze.XmlQACert.FlowRATARunData)
            ' Flow run overload using the same null handling, per-column lookup and single warning
            ' as the run data overload.
            Dim colindex As Integer

            If dr Is Nothing Then Return

            ' Missing flow data clears the whole row and returns before any lookup, so no warning
            ' is raised.
            If flowdata Is Nothing Then
                For Each c As Xceed.Grid.DataCell In dr.Cells
                    c.Value = Nothing
                Next
                Return
            End If

            ' Tracks absent columns across all lookups so one warning covers every missing column.
            Dim blnCellDNE As Boolean = False

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_TRAVCOUNT)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The traverse point count is converted to an Integer only when present; for
                ' example, 12 becomes 12 as Integer, and a missing count clears the cell.
                If flowdata.NumberOfTraversePoints_.HasValue Then
                    dr.Cells(colindex).Value = Convert.ToInt32(flowdata.NumberOfTraversePoints_.Value)
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_BAR)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' This and the following nullable flow values are written unchanged; a value
                ' without content shows as a blank cell.
                dr.Cells(colindex).Value = flowdata.BarometricPressure_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_STATIC)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.StaticStackPressure_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_O2)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.PercentO2_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_CO2)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.PercentCO2_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_H2O)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.PercentMoisture_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_DRYMOL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.DryMolecularWeight_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_WETMOL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.WetMolecularWeight_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_VELNOWAF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.AvgVelocityWithoutWallEffects_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_VELWITHWAF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' With-wall-effects velocity goes to its own column, separate from the
                ' without-wall-effects value written just above.
                dr.Cells(colindex).Value = flowdata.AverageVelocityWithWallEffects_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_CALWAF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = flowdata.CalculatedWAF_
            End If

            colindex = dr.Cells.IndexOf(MCONST_FLOWRUNCOL_FLOW)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The stack flow rate is the last flow column; any missing column earlier in this
                ' method has already set the flag.
                dr.Cells(colindex).Value = flowdata.AverageStackFlowRate_
            End If

            ' Warning code BUIQA-0120 identifies the flow overload.
            If blnCellDNE Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0120", "Unable to set FlowRATARunData cell value, column(s) do not exist.")
            End If
        End Sub

        ''''<summary>
        '''''Sets the values in a row of data.
        ''''</summary>
        ''''<param name="dr">DataRow to set cell value.</param>
        ''''<param name="travdata">Data used to set the current row.</param>
        ''''<remarks></remarks>
        Private Sub SetDataRowCells(ByVal dr As Xceed.Grid.DataRow, ByVal travdata As Lantarel.Breeze.XmlQACert.RATATraverseData)
            ' Traverse point overload with the same pattern; two columns below use a text
            ' conversion of enum codes instead of the raw value.
            Dim colindex As Integer

            If dr Is Nothing Then Return

            ' Missing traverse data blanks every cell and returns without checking columns.
            If travdata Is Nothing Then
                For Each c As Xceed.Grid.DataCell In dr.Cells
                    c.Value = Nothing
                Next
                Return
            End If

            Dim blnCellDNE As Boolean = False

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_PROBEID)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.ProbeID
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_PROBETYPE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The probe type cell holds the text from UserFriendlyEnumText, not the enum value
                ' itself.
                dr.Cells(colindex).Value = UserFriendlyEnumText(travdata.ProbeTypeCode)
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_PRESSCODE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' An Unknown pressure measure code shows an empty string rather than Nothing; any
                ' other code shows the text from FirstEnumName.
                If travdata.PressureMeasureCode <> PressureMeasureCodeType.Unknown Then
                    dr.Cells(colindex).Value = FirstEnumName(travdata.PressureMeasureCode)
                Else
                    dr.Cells(colindex).Value = ""
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_TRAVMETHID)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.MethodTraversePointID
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_VELCOEF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The velocity calibration coefficient and the nullable measurement values that
                ' follow are written unchanged.
                dr.Cells(colindex).Value = travdata.VelocityCalibrationCoefficient_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_PROBEDATE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.LastProbeDate_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_VELDIFF)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.AvgVelDiffPressure_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_VELDIFFPRESS2)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.AvgSquareVelDiffPressure_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_TTEMP)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.TStackTemperature_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_USED)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The used flag is checked only when the indicator equals IndicatorType.True; any
                ' other indicator value leaves it unchecked.
                If travdata.PointUsedIndicator = XmlQACert.IndicatorType.True Then
                    dr.Cells(colindex).Value = True
                Else
                    dr.Cells(colindex).Value = False
                End If
            End If


            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_WAFCOUNT)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The wall effects point count follows the same rule as the traverse count:
                ' converted to Integer when present, otherwise cleared.
                If travdata.NumberWallEffectsPoints_.HasValue Then
                    dr.Cells(colindex).Value = Convert.ToInt32(travdata.NumberWallEffectsPoints_.Value)
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_YAW)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.YawAngle_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_PITCH)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.PitchAngle_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_CALCVEL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = travdata.CalculatedVelocity_
            End If

            colindex = dr.Cells.IndexOf(MCONST_TRAVRUNCOL_REPLACEVEL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The replacement velocity is written next to the calculated velocity so both
                ' values appear in the same row.
                dr.Cells(colindex).Value = travdata.ReplacementVelocity_
            End If

            ' Warning code BUIQA-0121 identifies the traverse overload.
            If blnCellDNE Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0121", "Unable to set RATATraverseData cell value, column(s) do not exist.")
            End If
        End Sub

        ''''<summary>
        '''''Sets the values in a row of data.
        ''''</summary>
        ''''<param name="dr">DataRow to set cell value.</param>
        ''''<param name="pgvpdata">Data used to set the current row.</param>
        ''''<remarks></remarks>
        Private Sub SetDataRowCells(ByVal dr As Xceed.Grid.DataRow, ByVal pgvpdata As Lantarel.Breeze.XmlQACert.ProtocolGasData)
            ' Overload for one gas cylinder entry, with the same null and missing-column handling
            ' as the other overloads.
            Dim colindex As Integer

            If dr Is Nothing Then Return

            ' Missing gas data blanks the row and returns without a warning.
            If pgvpdata Is Nothing Then
                For Each c As Xceed.Grid.DataCell In dr.Cells
                    c.Value = Nothing
                Next
                Return
            End If

            Dim blnCellDNE As Boolean = False

            colindex = dr.Cells.IndexOf(MCONST_PGVPCOL_VENDOR)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = pgvpdata.VendorIdentifier
            End If

            colindex = dr.Cells.IndexOf(MCONST_PGVPCOL_ID)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = pgvpdata.CylinderIdentifier
            End If

            colindex = dr.Cells.IndexOf(MCONST_PGVPCOL_EXP)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The cell receives the expiration date when one is present and is cleared
                ' otherwise.
                If pgvpdata.ExpirationDate_.HasValue Then
                    dr.Cells(colindex).Value = pgvpdata.ExpirationDate_
                Else
                    dr.Cells(colindex).Value = Nothing
                End If
            End If

            colindex = dr.Cells.IndexOf(MCONST_PGVPCOL_GASCODE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The gas type and level codes are shown through ToString, not through
                ' FirstEnumName as the traverse pressure code is.
                dr.Cells(colindex).Value = pgvpdata.GasTypeCode.ToString
            End If

            colindex = dr.Cells.IndexOf(MCONST_PGVPCOL_GASLVL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = pgvpdata.GasLevelCode.ToString
            End If

            ' Warning code BUIQA-0135 identifies this overload.
            If blnCellDNE Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0135", "Unable to set PGVP cell value, column(s) do not exist.")
            End If
        End Sub

        ''''<summary>
        '''''Sets the values in a row of data.
        ''''</summary>
        ''''<param name="dr">DataRow to set cell value.</param>
        ''''<param name="aetbdata">Data used to set the current row.</param>
        ''''<remarks></remarks>
        Private Sub SetDataRowCells(ByVal dr As Xceed.Grid.DataRow, ByVal aetbdata As Lantarel.Breeze.XmlQACert.AirEmissionTestingData)
            ' Overload for a testing body record; every field is copied unchanged into its column.
            Dim colindex As Integer

            If dr Is Nothing Then Return

            ' Missing testing data blanks every cell and returns before any lookup.
            If aetbdata Is Nothing Then
                For Each c As Xceed.Grid.DataCell In dr.Cells
                    c.Value = Nothing
                Next
                Return
            End If

            Dim blnCellDNE As Boolean = False

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_QI_LASTNAME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The name, contact and provider fields below are plain assignments with no
                ' conversion or check.
                dr.Cells(colindex).Value = aetbdata.QILastName
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_QI_FIRSTNAME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.QIFirstName
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_QI_MINITIAL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.QIMiddleInitial
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_AETB_NAME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.AETBName
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_AETB_PHONE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.AETBPhoneNumber
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_AETB_EMAIL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.AETBEmail
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_QI_EXAMDATE)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                ' The exam date is written as held by the data object.
                dr.Cells(colindex).Value = aetbdata.ExamDate
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_PROV_NAME)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.ProviderName
            End If

            colindex = dr.Cells.IndexOf(MCONST_AETBCOL_PROV_EMAIL)
            If colindex < 0 Then
                blnCellDNE = True
            Else
                dr.Cells(colindex).Value = aetbdata.ProviderEmail
            End If

            ' Warning code BUIQA-0136 identifies this overload.
            If blnCellDNE Then
                MessageRaising.RaiseMessage(SeverityLevel.Warning, "BUIQA-0136", "Unable to set AETB cell value, column(s) do not exist.")
            End If
        End Sub

        '''''<summary>
        '''''Updates the control values based on the supplied data.
        '''''</summary>
        '''''<param name="qualification">Data used to update the control.</param>
        '''''<remarks></remarks>
        Private Sub DisplayTestQualification(ByVal qualification As Lantarel.Breeze.XmlQACert.TestQualificationData)
            ' With no qualification data the claim shows SLC and the text boxes are emptied. Their
            ' ReadOnly state is left as it was, because this branch never sets it.
            If qualification Is Nothing Then
                cmbClaim.Text = FirstEnumName(TestClaimCodeType.SLC)
                ' The error provider shows the info text for the claim code beside the combo box,
                ' not a validation error.
                errErrorProvider.SetError(cmbClaim, InfoProviderText(TestClaimCodeType.SLC))
                txtBeginHistoryDate.Text = ""
                txtEndHistoryDate.Text = ""
                txtHighPercent.Text = ""
                txtMidPercent.Text = ""
                txtLowPercent.Text = ""
            Else
                ' The combo text uses FirstEnumName, the same conversion used for codes elsewhere
                ' in this control.
                cmbClaim.Text = FirstEnumName(qualification.TestClaimCode)
                errErrorProvider.SetError(cmbClaim, InfoProviderText(qualification.TestClaimCode))
                ' The dates and percentages are copied into the text boxes unchanged.
                txtBeginHistoryDate.Text = qualification.BeginDate
                txtEndHistoryDate.Text = qualification.EndDate
                txtHighPercent.Text = qualification.HighLoadPercentage
                txtMidPercent.Text = qualification.MidLoadPercentage
                txtLowPercent.Text = qualification.LowLoadPercentage
                ' Any claim other than SLC locks the five history and percentage fields even when
                ' mblnReadOnly is False. Under an SLC claim they follow mblnReadOnly, so with
                ' mblnReadOnly False they stay editable.
                If (qualification.TestClaimCode <> TestClaimCodeType.SLC) Then
                    txtBeginHistoryDate.ReadOnly = True
                    txtEndHistoryDate.ReadOnly = True
                    txtHighPercent.ReadOnly = True
                    txtMidPercent.ReadOnly = True
                    txtLowPercent.ReadOnly = True
                Else
                    ' Under an SLC claim the fields follow the control-wide read-only setting.
                    txtBeginHistoryDate.ReadOnly = mblnReadOnly
                    txtEndHistoryDate.ReadOnly = mblnReadOnly
                    txtHighPercent.ReadOnly = mblnReadOnly
                    txtMidPercent.ReadOnly = mblnReadOnly
                    txtLowPercent.ReadOnly = mblnReadOnly
                End If
            End If
        End Sub

        '************************************************************************************************
        '* IQATestDataView Members to implement
        '* (This concept allows QATestDataControl to not care what view it is interfacing)
        '************************************************************************************************

        Public Sub HideDisplays()
            ' The five panels are hidden but their contents are kept; only the Visible property
            ' changes.
            pnlPGVPAETB.Visible = False
            pnlRATASummary.Visible = False
            pnlRunData.Visible = False
            pnlTestQualificationData.Visible = False
            pnlTestOverview.Visible = False
        End Sub

    End Class
End Namespace
