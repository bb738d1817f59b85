' Code behind the linearity-check editor control, keeping the cylinder grid, the tab strip and the
' loaded test data in step. Cell edits in the cylinder grid are written back into the
' ProtocolGasData object held in each row's Tag; the edited flag is set and DataEdited is raised
' only when a stored value really changes. Tab changes become a navigation level plus the matching
' data object, raised through LinearityElementNavigationChanged. RecalculateLinearitySummary walks
' the test's LinearitySummaryData items, computes means, errors and indicators with the imported
' linearity functions, then derives the overall result and the begin and end times. These members
' share mtsdTestData, mmcsComponent and mblnEdited.
Imports System.ComponentModel
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Imports Lantarel.Breeze.DataImport.LinearityFunctions

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class LinearityCheck
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region "constants"
#End Region

#Region "Grid Cell Events"

    ''' <summary>
    ''' Ignores senders that are not DataCells and rows whose Tag is not ProtocolGasData. Each
    ''' branch compares before it writes, so DataEdited fires only on a real change. A cleared cell
    ''' (Nothing) blanks a string field only when that field is not already empty.
    ''' </summary>
    Private Sub DataCell_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim xgcCurrentCell As Xceed.Grid.DataCell = TryCast(sender, Xceed.Grid.DataCell)
        If xgcCurrentCell IsNot Nothing Then
            Dim pgvp As ProtocolGasData = TryCast(xgcCurrentCell.ParentRow.Tag, ProtocolGasData)
            If pgvp IsNot Nothing Then

                Select Case xgcCurrentCell.FieldName
                    Case MCONST_CYLCOL_VENDOR
                        If xgcCurrentCell.Value Is Nothing AndAlso Not String.IsNullOrEmpty(pgvp.VendorIdentifier) Then
                            pgvp.VendorIdentifier = ""
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        ElseIf xgcCurrentCell.Value IsNot Nothing AndAlso xgcCurrentCell.Value.ToString <> pgvp.VendorIdentifier Then
                            pgvp.VendorIdentifier = xgcCurrentCell.Value.ToString
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        End If
                    Case MCONST_CYLCOL_ID
                        If xgcCurrentCell.Value Is Nothing AndAlso Not String.IsNullOrEmpty(pgvp.CylinderIdentifier) Then
                            pgvp.CylinderIdentifier = ""
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        ElseIf xgcCurrentCell.Value IsNot Nothing AndAlso xgcCurrentCell.Value.ToString <> pgvp.CylinderIdentifier Then
                            ' The comparison uses the raw cell text, but the stored value is
                            ' whatever FixCylinderID returns for that text.
                            pgvp.CylinderIdentifier = CylinderIDUtilities.FixCylinderID(xgcCurrentCell.Value.ToString)
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        End If

                    Case MCONST_CYLCOL_EXP

                        If xgcCurrentCell.Value Is Nothing AndAlso Not String.IsNullOrEmpty(pgvp.ExpirationDate) Then
                            pgvp.ExpirationDate = ""
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        ElseIf xgcCurrentCell.Value IsNot Nothing Then
                            Dim curdate As DateTime
                            Dim newdate As DateTime = CDate(xgcCurrentCell.Value)

                            Dim blnChanged As Boolean = False

                            'This has a litle danger, which is using the date portion of the xml,
                            ' which is formatted for UTC, as being the same as the local time.
                            If Not DateTime.TryParse(pgvp.ExpirationDate, curdate) Then
                                ' An empty or unparseable stored date always counts as changed, so
                                ' any valid new date replaces it.
                                blnChanged = True
                            Else
                                blnChanged = (Date.Compare(curdate.Date, newdate.Date) <> 0)
                            End If

                            If blnChanged Then
                                ' Writes year-month-day with the year padded to four digits and
                                ' the month and day to two, with no time part.
                                pgvp.ExpirationDate = String.Format("{0:0000}-{1:00}-{2:00}", newdate.Year, newdate.Month, newdate.Day)
                                mblnEdited = True
                                RaiseEvent DataEdited(Me, New EventArgs)
                            End If
                        End If

                    Case MCONST_CYLCOL_GASCODE
                        If xgcCurrentCell.Value Is Nothing AndAlso Not String.IsNullOrEmpty(pgvp.GasTypeCode) Then
                            pgvp.GasTypeCode = ""
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        ElseIf xgcCurrentCell.Value IsNot Nothing AndAlso xgcCurrentCell.Value.ToString <> pgvp.GasTypeCode Then
                            pgvp.GasTypeCode = xgcCurrentCell.Value.ToString
                            mblnEdited = True
                            RaiseEvent DataEdited(Me, New EventArgs)
                        End If

                    Case MCONST_CYLCOL_GASLVL

                        Dim strCurGasCodeValue As String = ""

                        ' A cleared cell gives "", which is never a defined member name, so
                        ' clearing the gas level cell leaves GasLevelCode unchanged.
                        If xgcCurrentCell.Value IsNot Nothing Then strCurGasCodeValue = CStr(xgcCurrentCell.Value)

                        ' Enum.IsDefined with a string accepts only an exact, case-sensitive
                        ' member name; text such as a numeric value is not accepted and the edit
                        ' is dropped.
                        If System.Enum.IsDefined(GetType(GasLevelCodeType), strCurGasCodeValue) Then
                            Dim pgvpSourceGasLevelCode As GasLevelCodeType

                            pgvpSourceGasLevelCode = CType(System.Enum.Parse(GetType(GasLevelCodeType), strCurGasCodeValue), GasLevelCodeType)

                            If pgvpSourceGasLevelCode <> pgvp.GasLevelCode Then
                                pgvp.GasLevelCode = pgvpSourceGasLevelCode
                                mblnEdited = True
                                RaiseEvent DataEdited(Me, New EventArgs)
                            End If
                        End If

                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True on every path. Its effect is to end edit mode on any cell that is being edited
    ''' in the first selected cylinder row. Other tabs, no selection, or a row that is not being
    ''' edited return at once without touching the grid.
    ''' </summary>
    Public Function ValidateCurrentCellEdit() As Boolean
        If tbcLinearity.SelectedTab IsNot tabCylinders Then Return True 'can not be in edit mode

        Dim xgr As Xceed.Grid.DataRow = Nothing
        If xgcCylinders.SelectedRows.Count > 0 Then xgr = TryCast(xgcCylinders.SelectedRows(0), Xceed.Grid.DataRow)
        If xgr Is Nothing Then Return True 'no row
        If Not xgr.IsBeingEdited Then Return True 'not in edit mode

        Dim e As System.ComponentModel.CancelEventArgs = New System.ComponentModel.CancelEventArgs

        'see if a cell is in edit mode (ie being modified)
        Dim xgcCell As Xceed.Grid.DataCell = Nothing
        ' Only cells that report IsBeingEdited are told to leave edit mode; the rest are left as
        ' they are.
        For Each xgcCell In xgr.Cells
            If xgcCell.IsBeingEdited Then
                xgcCell.LeaveEdit(True)
            End If
        Next

        Return True
    End Function

#End Region

    ''' <summary>
    ''' One value per editor tab; tbcLinearity_SelectedIndexChanged pairs each value with the object
    ''' shown on that tab.
    ''' </summary>
    Public Enum LinearityNavigationLevelEnum
        LinearitySummaryData = 0
        LowSummaryData = 1
        MidSummaryData = 2
        HighSummaryData = 3
        PGVPData = 4

    End Enum

    ''' <summary>
    ''' Holds the navigation level, the test, the component and the selected element; all values are
    ''' fixed at construction. The parameterless constructor is private and the real one is Friend,
    ''' so only code in this assembly can create one.
    ''' </summary>
    Public Class LinearityElementNavigationArgs
        Inherits EventArgs

        Dim mTest As TestSummaryData
        Dim mComponent As ComponentData
        Dim mNavLevel As LinearityNavigationLevelEnum
        ''' <summary>
        ''' Typed as Object because, depending on the level, it holds the TestSummaryData, a
        ''' per-level linearity gas summary, or the test's ProtocolGasData.
        ''' </summary>
        Dim mLinearityElement As Object

        Public ReadOnly Property NavigationLevel() As LinearityNavigationLevelEnum
            Get
                NavigationLevel = mNavLevel
            End Get
        End Property

        Public ReadOnly Property TestSummaryData() As TestSummaryData
            Get
                TestSummaryData = mTest
            End Get
        End Property

        Public ReadOnly Property Component() As ComponentData
            Get
                Component = mComponent
            End Get
        End Property

        Public ReadOnly Property LinearityElement() As Object
            Get
                LinearityElement = mLinearityElement
            End Get
        End Property

        Private Sub New()

        End Sub

        Friend Sub New(ByVal lvl As LinearityNavigationLevelEnum, ByVal test As TestSummaryData, ByVal element As Object, ByVal comp As ComponentData)
            mTest = test
            mNavLevel = lvl
            mLinearityElement = element
            mComponent = comp
        End Sub

    End Class

    Public Delegate Sub LinearityElementNavigationChangedEventHandler(ByVal sender As Object, ByVal e As LinearityElementNavigationArgs)

    ''' <summary>
    ''' TextBox that exposes its text as a nullable DateTime. Text that IsDate rejects reads back as
    ''' Nothing, and setting Nothing clears the text.
    ''' </summary>
    Private Class TimeTextBox
        Inherits TextBox
        ''' <summary>
        ''' Used as the ToString format when Time is set; with the parameterless constructor it
        ''' stays Nothing, and DateTime then uses its default general format.
        ''' </summary>
        Public Format As String
        Public Sub New()
            Me.AutoSize = False
        End Sub
        Public Sub New(ByVal timeformat As String)
            Me.AutoSize = False
            Me.Format = timeformat
        End Sub

        Public Property Time() As DateTime?
            Get
                If IsDate(Me.Text) Then
                    Return CDate(Me.Text)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As DateTime?)
                If Value.HasValue Then
                    Me.Text = Value.Value.ToString(Format)
                Else
                    Me.Text = ""
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Maps the selected tab to a level and element. If mtsdTestData is Nothing, or the tab matches
    ''' none of the five, the element stays Nothing; in the unmatched case the level stays
    ''' LinearitySummaryData.
    ''' </summary>
    Private Sub tbcLinearity_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbcLinearity.SelectedIndexChanged

        Dim lvl As LinearityNavigationLevelEnum = LinearityNavigationLevelEnum.LinearitySummaryData
        Dim element As Object = Nothing

        If tbcLinearity.SelectedTab Is tabSummary Then
            lvl = LinearityNavigationLevelEnum.LinearitySummaryData
            element = mtsdTestData
        ElseIf tbcLinearity.SelectedTab Is tabLow Then
            lvl = LinearityNavigationLevelEnum.LowSummaryData
            If mtsdTestData IsNot Nothing Then
                element = mtsdTestData.GetLinearityGasSummary_(GasLevelCodeType.Low)
            Else
                element = Nothing
            End If
        ElseIf tbcLinearity.SelectedTab Is tabMid Then
            lvl = LinearityNavigationLevelEnum.MidSummaryData
            If mtsdTestData IsNot Nothing Then
                element = mtsdTestData.GetLinearityGasSummary_(GasLevelCodeType.Mid)
            Else
                element = Nothing
            End If
        ElseIf tbcLinearity.SelectedTab Is tabHigh Then
            lvl = LinearityNavigationLevelEnum.HighSummaryData
            If mtsdTestData IsNot Nothing Then
                element = mtsdTestData.GetLinearityGasSummary_(GasLevelCodeType.High)
            Else
                element = Nothing
            End If
        ElseIf tbcLinearity.SelectedTab Is tabCylinders Then
            lvl = LinearityNavigationLevelEnum.PGVPData
            If mtsdTestData IsNot Nothing Then
                element = mtsdTestData.ProtocolGasData
            Else
                element = Nothing
            End If
        End If

        ' Raised on every tab change, even when the element or the test is Nothing, so handlers
        ' must accept Nothing values.
        RaiseEvent LinearityElementNavigationChanged(Me, New LinearityElementNavigationArgs(lvl, mtsdTestData, element, mmcsComponent))
    End Sub

    Public ReadOnly Property SelectedProtocolGasDataElement() As ProtocolGasData
        Get
            ' Gives Nothing unless the cylinders tab is showing and at least one row is selected;
            ' after that, only the first selected row is used.
            If Not tbcLinearity.SelectedTab Is tabCylinders OrElse xgcCylinders.SelectedRows.Count = 0 Then Return Nothing
            Return TryCast(xgcCylinders.SelectedRows(0).Tag, ProtocolGasData)
        End Get
    End Property

    ''' <summary>
    ''' Reads mtsdTestData.Items directly, so mtsdTestData must be set before this is called.
    ''' Nothing is recalculated when Items or mmcsComponent is Nothing; only the cursor changes.
    ''' </summary>
    Private Sub RecalculateLinearitySummary()
        Dim objItem As Object
        Dim liData As LinearitySummaryData
        Dim fi As LinearityInjectionSummaryResult
        Dim fe As LinearityInjectionErrorResult

        Cursor = Cursors.WaitCursor

        If mtsdTestData.Items IsNot Nothing AndAlso mmcsComponent IsNot Nothing Then
            For Each objItem In mtsdTestData.Items
                liData = TryCast(objItem, LinearitySummaryData)
                If liData IsNot Nothing Then

                    ' A missing or empty injection list raises an alert, but the calculation below
                    ' still runs for that gas level.
                    If liData.LinearityInjectionData Is Nothing OrElse liData.LinearityInjectionData.Count = 0 Then
                        MessageRaising.RaiseMessage(SeverityLevel.Alert, "BUIQA-0027", String.Format("No gas injections for Linearity component '{0}' found at gas level {1}.", mtsdTestData.ComponentID, liData.GasLevelCode))
                    End If

                    fi = CalculateInjectionSummary(liData.LinearityInjectionData)

                    'now we handle terminaal conditions where somehow the gas mean is zero.
                    'it would be verrry bad for this to happen. So we raise an alert.
                    If fi.ReferenceMean.HasValue AndAlso fi.ReferenceMean.Value = 0 Then
                        MessageRaising.RaiseMessage(SeverityLevel.Alert, "BUIQA-0026", String.Format("Zero is not allowed as a reference gas for any Linearities, LE (Linearity Error) is undefined for CID '{0}' gas level '{1}'.", mtsdTestData.ComponentID, liData.GasLevelCode))
                    End If

                    liData.MeanReferenceValue_ = fi.ReferenceMean
                    liData.MeanMeasuredValue_ = fi.MeasuredMean

                    fe = CalculateInjectionErrors(mmcsComponent.ComponentTypeCode, fi.ReferenceMean, fi.MeasuredMean)
                    liData.PercentError_ = fe.ReportedError
                    ' When the result passes only the alternative performance spec (APS) and not
                    ' the linearity error limit, the indicator becomes A and the error text is
                    ' rounded by component type. For example, an error of 1.46 gives "1" for SO2
                    ' or NH3 and "1.5" for CO2 or O2.
                    If fe.PassesAPS AndAlso Not fe.PassesLE Then
                        liData.APSIndicator = XmlQACert.IndicatorType.Item1 'A
                        Select Case mmcsComponent.ComponentTypeCode
                            Case ComponentTypeCodeType.SO2, ComponentTypeCodeType.NH3
                                liData.PercentError = String.Format("{0:F0}", fe.ReportedError.Value)
                            Case ComponentTypeCodeType.CO2, ComponentTypeCodeType.O2
                                liData.PercentError = String.Format("{0:F1}", fe.ReportedError.Value)
                            Case Else
                                liData.PercentError_ = fe.ReportedError
                        End Select
                    ElseIf liData.PercentError_.HasValue Then
                        liData.APSIndicator = XmlQACert.IndicatorType.Item0 'N
                    Else
                        liData.APSIndicator = XmlQACert.IndicatorType.Blank ' Nothing
                    End If

                End If
            Next


            Dim lsumresult As LinearityTestSummarySummaryResult

            ' Computed from all items at once, after every per-level summary above has been
            ' updated.
            lsumresult = CalculateTestSummarySummary(mmcsComponent.ComponentTypeCode, mtsdTestData.Items)

            'IF the user has selected ABORTED we do not change this value.
            If mtsdTestData.TestResultCode <> TestSummaryTestResultCodeType.ABT Then
                mtsdTestData.TestResultCode = lsumresult.Result
            End If


            ' Begin and end times come from the earliest and latest times found across the items.
            mtsdTestData.BeginDateTime_ = lsumresult.MinimumTime
            mtsdTestData.EndDateTime_ = lsumresult.MaximumTime


        End If

        Cursor = Cursors.Default
    End Sub

End Class
End Namespace
