' A user control shows how values spread over the low, middle and high parts of an instrument
' range, with markers at 0, 20, 80 and 100 percent. The nested display-data class turns a range
' count summary into ready-made strings and interval counts. Assigning one to RangeEvaluationData
' pushes them into labels, tooltips and the bar graph, packs the lower info rows so visible rows
' have no gaps, stores the value, then runs the resize handler. The resize handler centres the 20%
' and 80% labels on those points of the padded width, so it must run again whenever label texts,
' and so their widths, change.
Namespace Lantarel.Breeze.UI.Editors.QA
Public Class RangeEvaluation


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        grfRangeUsage.SetVLinePercentages(New Double() {0, 20, 80, 100})
        ' The graph starts with no bars until data is assigned.
        grfRangeUsage.SetBarValues(Nothing)
    End Sub

#Region "AdditionalPropertiesAndClass"

    ''' <summary>
    ''' Every field except IntervalCounts is preformatted text for one label or tooltip. The
    ''' property setter treats an empty MPC, MEC, 200% or invalid text as a row to hide and closes
    ''' the gap it leaves.
    ''' </summary>
    Public Class RangeEvaluationDisplayData
        Public LowerBoundValue As String
        Public TwentyPercentValue As String
        Public EightyPercentValue As String
        Public UpperBoundValue As String
        Public LowRangePercentage As String
        Public LowRangeToolTip As String
        Public MidRangePercentage As String
        Public MidRangeToolTip As String
        Public HighRangePercentage As String
        Public HighRangeToolTip As String
        Public OverRangeCount As String
        Public OverMECCount As String
        Public OverMPCCount As String
        Public Marked2xCount As String
        Public InvalidCount As String
        Public IntervalCounts() As Integer

        ''' <summary>
        ''' All fields stay Nothing here, so OverRangeCount is empty and the setter takes its
        ''' no-data branch.
        ''' </summary>
        Public Sub New()
            'Default Shell.
        End Sub

        ''' <summary>
        ''' A null summary gives placeholder text. OverRangeCount becomes "No Data Supplied" and all
        ''' four later row texts are empty. In the setter each empty row adds one to the missing
        ''' count, reaching 4, so rows 1 to 4 are hidden. The empty upper bound hides the 20/80
        ''' value labels, and the unset IntervalCounts clears the graph.
        ''' </summary>
        Public Sub New(ByVal rangecount As QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary, Optional ByVal uom As String = Nothing, Optional ByVal isFlow As Boolean = False)
            If rangecount Is Nothing Then
                LowerBoundValue = ""
                TwentyPercentValue = ""
                EightyPercentValue = ""
                UpperBoundValue = ""
                LowRangeToolTip = ""
                MidRangeToolTip = ""
                HighRangeToolTip = ""
                OverRangeCount = "No Data Supplied"
                OverMPCCount = ""
                OverMECCount = ""
                Marked2xCount = ""
                InvalidCount = ""
                LowRangePercentage = "---"
                MidRangePercentage = "---"
                HighRangePercentage = "---"
                Return
            End If
            ' The lower bound is always shown as 0, and the unit is appended only to it, not to
            ' the upper bound.
            LowerBoundValue = "0"
            UpperBoundValue = rangecount.UpperBound.ToString()
            If Not String.IsNullOrEmpty(uom) Then
                LowerBoundValue &= " " & uom
            End If

            ' The graph receives these counts unchanged when this object is assigned to the
            ' control.
            IntervalCounts = rangecount.DetailedIntervalCounts

            LowRangeToolTip = String.Format("{0} hours", rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Low))
            MidRangeToolTip = String.Format("{0} hours", rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid))
            HighRangeToolTip = String.Format("{0} hours", rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.High))

            OverRangeCount = String.Format("{0} Hour(s) over instrument range", rangecount.AboveUpperBoundaryCount)
            ' The same count is labelled MPF instead of MPC when isFlow is set. With no MPC the
            ' text is empty, so the setter drops that row.
            If rangecount.MPC.HasValue Then
                If Not isFlow Then
                    OverMPCCount = String.Format("{0} Hour(s) over MPC of {1}", rangecount.OverMPCCount, rangecount.MPC.Value)
                Else
                    OverMPCCount = String.Format("{0} Hour(s) over MPF of {1}", rangecount.OverMPCCount, rangecount.MPC.Value)
                End If
            Else
                OverMPCCount = ""
            End If

            If rangecount.MEC.HasValue Then
                OverMECCount = String.Format("{0} Hour(s) over MEC of {1}", rangecount.OverMECCount, rangecount.MEC.Value)
            Else
                OverMECCount = ""
            End If
            ' The 200% and invalid texts are always filled for a non-null summary, so those rows
            ' always show in that case, even with a count of 0.
            Marked2xCount = String.Format("{0} Hour(s) marked with 200% replacement", rangecount.Substituted2XCount)
            InvalidCount = String.Format("{0} Invalid hour(s)", rangecount.InvalidDataCount)

            ' Only the three band counts form the denominator, so the three percentages add up to
            ' about 100 apart from rounding.
            Dim validDataCount As Integer = rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Low) + _
                                            rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid) + _
                                            rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.High)
            TwentyPercentValue = String.Format("{0:F1}", 0.2 * Convert.ToDouble(rangecount.UpperBound))
            EightyPercentValue = String.Format("{0:F1}", 0.8 * Convert.ToDouble(rangecount.UpperBound))
            ' With no valid hours the division would be 0/0 and give NaN, so "---" is shown
            ' instead.
            If validDataCount > 0 Then
                ' 100 times the band count is converted to Double before dividing, so the division
                ' is not integer division. For example, bands 1, 2 and 0 give "33.3%", "66.7%" and
                ' "0.0%".
                LowRangePercentage = String.Format("{0:F1}%", Math.Round(CDbl(100 * rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Low)) / validDataCount, 1))
                MidRangePercentage = String.Format("{0:F1}%", Math.Round(CDbl(100 * rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.Mid)) / validDataCount, 1))
                HighRangePercentage = String.Format("{0:F1}%", Math.Round(CDbl(100 * rangecount.RangeCount(QACertMain.MonitoringPlanEvaluations.RangeLevelCountSummary.RangeLevelEnum.High)) / validDataCount, 1))
            Else
                LowRangePercentage = "---"
                MidRangePercentage = "---"
                HighRangePercentage = "---"
            End If
        End Sub
    End Class

    ''' <summary>
    ''' This holds the last assigned object, including Nothing. The getter returns it without
    ''' reading anything back from the labels.
    ''' </summary>
    Private mDisplayData As RangeEvaluationDisplayData
    Public Property RangeEvaluationData() As RangeEvaluationDisplayData
        Get
            Return mDisplayData
        End Get
        Set(ByVal value As RangeEvaluationDisplayData)

            If Not value Is Nothing Then


                ttToolTip.SetToolTip(lblLessThan20, value.LowRangeToolTip)
                ttToolTip.SetToolTip(lblBetween20And80, value.MidRangeToolTip)
                ttToolTip.SetToolTip(lblGreaterThan80, value.HighRangeToolTip)

                lblMinimumValue.Text = value.LowerBoundValue
                lblMaximumValue.Text = value.UpperBoundValue

                ' The upper bound is empty only for a null summary. In that case the 20% and 80%
                ' value labels are hidden rather than left with old text.
                If String.IsNullOrEmpty(value.UpperBoundValue) Then
                    lbl20PercentValue.Visible = False
                    lbl80PercentValue.Visible = False
                Else
                    lbl20PercentValue.Text = value.TwentyPercentValue
                    lbl20PercentValue.Visible = True
                    lbl80PercentValue.Text = value.EightyPercentValue
                    lbl80PercentValue.Visible = True
                End If

                lblLessThan20.Text = value.LowRangePercentage
                lblBetween20And80.Text = value.MidRangePercentage
                lblGreaterThan80.Text = value.HighRangePercentage

                'a bunch of crazy dynamic sizing stuff for the lower left text/images 
                'this dynamic re-positioning occurs based on what labels are/aren't visible
                Dim overMECexists As Boolean = Not String.IsNullOrEmpty(value.OverMECCount)
                Dim overMPCexists As Boolean = Not String.IsNullOrEmpty(value.OverMPCCount)

                ' This counts the rows skipped so far. Each later row moves up by that many
                ' places, and at the end that many rows are hidden from the bottom.
                Dim labelsMissing As Integer = 0

                Dim curInfoLabel As System.Windows.Forms.Label = Nothing
                Dim curPNGLabel As System.Windows.Forms.Label = Nothing

                ' This branch is reached only when OverRangeCount is empty, which happens with an
                ' object from the parameterless constructor.
                If String.IsNullOrEmpty(value.OverRangeCount) Then
                    lblLine0Info.Text = "No Data Supplied"
                    lblLine1Info.Visible = False '0 over mpc
                    lblLine2Info.Visible = False '0 over mec
                    lblLine3Info.Visible = False '0 200% substituted
                    lblLine4Info.Visible = False '0 invalids
                    lblLine1PNG.Visible = False '0 over mpc
                    lblLine2PNG.Visible = False '0 over mec
                    lblLine3PNG.Visible = False '0 200% substituted
                    lblLine4PNG.Visible = False '0 invalids
                Else
                    'first row is always visible
                    lblLine0Info.Text = value.OverRangeCount

                    'second row depends on whether or not mpc is applicable
                    'if its NOT applicable, we need to move the NEXT item up in its place
                    If overMPCexists Then
                        lblLine1Info.Visible = True
                        lblLine1Info.Text = value.OverMPCCount
                        lblLine1PNG.Visible = True
                    Else
                        ' With MPC absent, later rows each move up one place.
                        labelsMissing += 1
                    End If

                    'third row also depends on whether or not mec is applicable
                    If overMECexists Then
                        ' MEC normally sits in row 2 but takes row 1 when the MPC row is missing.
                        If labelsMissing = 0 Then 'in position 2
                            lblLine2Info.Visible = True
                            lblLine2Info.Text = value.OverMECCount
                            lblLine2PNG.Visible = True
                        Else    'in position 1
                            lblLine1Info.Visible = True
                            lblLine1Info.Text = value.OverMECCount
                            lblLine1PNG.Visible = True
                        End If
                    Else
                        labelsMissing += 1
                    End If

                    '4th row is always re-positioned to the lowest possible position
                    If String.IsNullOrEmpty(value.Marked2xCount) Then
                        'No reposition needed, increase counter
                        labelsMissing += 1
                    Else
                        ' The 200% row normally sits in row 3. With 1 missing it goes to row 2,
                        ' and with 2 missing to row 1. At most two rows can be missing by this
                        ' point, so Case Else only covers 0.
                        Select Case labelsMissing
                            Case 1
                                curInfoLabel = lblLine2Info
                                curPNGLabel = lblLine2PNG
                            Case 2
                                curInfoLabel = lblLine1Info
                                curPNGLabel = lblLine1PNG
                            Case Else
                                curInfoLabel = lblLine3Info
                                curPNGLabel = lblLine3PNG
                        End Select

                        curInfoLabel.Visible = True
                        curInfoLabel.Text = value.Marked2xCount
                        curPNGLabel.Visible = True
                    End If


                    '5th row is always re-positioned to the lowest possible position
                    If String.IsNullOrEmpty(value.InvalidCount) Then
                        'No reposition needed, increase counter
                        labelsMissing += 1
                    Else
                        ' The invalid row normally sits in row 4 and moves up by the missing
                        ' count. For example, with no MPC but with MEC and 200% present, the count
                        ' is 1: MEC goes to row 1, 200% to row 2 and invalid to row 3.
                        Select Case labelsMissing
                            Case 1
                                curInfoLabel = lblLine3Info
                                curPNGLabel = lblLine3PNG
                            Case 2
                                curInfoLabel = lblLine2Info
                                curPNGLabel = lblLine2PNG
                            Case 3
                                curInfoLabel = lblLine1Info
                                curPNGLabel = lblLine1PNG
                            Case Else
                                curInfoLabel = lblLine4Info
                                curPNGLabel = lblLine4PNG
                        End Select

                        curInfoLabel.Visible = True
                        curInfoLabel.Text = value.InvalidCount
                        curPNGLabel.Visible = True
                    End If

                    ' The bottom rows are hidden explicitly because a previous assignment may have
                    ' left them visible. Rows filled above in moved positions are never in this
                    ' bottom range.
                    If labelsMissing > 0 Then
                        lblLine4Info.Visible = False
                        lblLine4PNG.Visible = False
                    End If
                    If labelsMissing > 1 Then
                        lblLine3Info.Visible = False
                        lblLine3PNG.Visible = False
                    End If
                    If labelsMissing > 2 Then
                        lblLine2Info.Visible = False
                        lblLine2PNG.Visible = False
                    End If
                    If labelsMissing > 3 Then
                        lblLine1Info.Visible = False
                        lblLine1PNG.Visible = False
                    End If
                End If

                curInfoLabel = Nothing
                curPNGLabel = Nothing

                ' When the summary was null, IntervalCounts is Nothing, which clears the bars just
                ' as the constructor does.
                grfRangeUsage.SetBarValues(value.IntervalCounts)
            Else
                'Set to blank/default state.
                ttToolTip.SetToolTip(lblLessThan20, Nothing)
                ttToolTip.SetToolTip(lblBetween20And80, Nothing)
                ttToolTip.SetToolTip(lblGreaterThan80, Nothing)

                lblMinimumValue.Text = ""
                lblMaximumValue.Text = ""
                lbl20PercentValue.Visible = False
                lbl80PercentValue.Visible = False

                lblLessThan20.Text = "---"
                lblBetween20And80.Text = "---"
                lblGreaterThan80.Text = "---"

                lblLine0Info.Text = "No Data Supplied"
                lblLine1Info.Visible = False
                lblLine1PNG.Visible = False
                lblLine2Info.Visible = False
                lblLine2PNG.Visible = False
                lblLine3Info.Visible = False
                lblLine3PNG.Visible = False
                lblLine4Info.Visible = False
                lblLine4PNG.Visible = False

                grfRangeUsage.SetBarValues(Nothing)
            End If

            ' The value is stored only after the labels are updated, so the getter returns what is
            ' on screen.
            mDisplayData = value
            ' New label texts change the label widths, and the centring depends on those widths,
            ' so the layout is recomputed now instead of waiting for a real resize.
            Me.RangeEvaluation_Resize(Me, New System.EventArgs)
        End Set
    End Property

#End Region


#Region "DeclarationsAndEvents"

    ''' <summary>
    ''' This runs on every resize and after every data assignment. It only moves labels horizontally
    ''' and aligns their tops. It never changes their text or visibility.
    ''' </summary>
    Private Sub RangeEvaluation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim RPad As Integer = Me.Padding.Right
        Dim LPad As Integer = Me.Padding.Left
        Dim TotalWidth As Integer = Me.Width

        'All of this stuff is for the dynamic placement of the bottom label on the graph
        lbl20Percent.Top = lbl0Percent.Top
        ' For example, with Width 500, padding 10 on each side and a 40-pixel label, the inner
        ' width is 480 and the 20% point is 96. The label's left edge is 96 - 20 + 10 = 86.
        lbl20Percent.Left = CInt((TotalWidth - RPad - LPad) * 0.2 - lbl20Percent.Width / 2) + LPad

        lbl80Percent.Top = lbl0Percent.Top
        lbl80Percent.Left = CInt((TotalWidth - RPad - LPad) * 0.8 - lbl80Percent.Width / 2) + LPad

        lblFullRange.Top = lbl0Percent.Top
        ' The full-range label is flush against the right padding, not centred on the 100% point.
        lblFullRange.Left = Me.Width - lblFullRange.Width - RPad

        ' The value labels share the row of the minimum value label and use the same 20% and 80%
        ' centring as the percent labels above them.
        lbl20PercentValue.Top = lblMinimumValue.Top
        lbl20PercentValue.Left = CInt((TotalWidth - RPad - LPad) * 0.2 - lbl20PercentValue.Width / 2) + LPad

        lbl80PercentValue.Top = lblMinimumValue.Top
        lbl80PercentValue.Left = CInt((TotalWidth - RPad - LPad) * 0.8 - lbl80PercentValue.Width / 2) + LPad

        lblMaximumValue.Top = lblMinimumValue.Top
        lblMaximumValue.Left = TotalWidth - lblMaximumValue.Width - RPad


    End Sub

#End Region

End Class
End Namespace
