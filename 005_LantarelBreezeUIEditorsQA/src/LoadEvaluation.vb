' A user control that shows a load-level evaluation as labels, tooltips and the grfLoads control.
' The nested LoadEvaluationDisplayData class turns a
' MonitoringPlanEvaluations.LoadLevelCountSummary into ready-made strings and an interval-count
' array. The LoadEvaluationData setter copies those strings onto the controls. It then calls the
' Resize handler so the 30% and 60% labels line up with the vertical lines set in the constructor.
' A Nothing summary or a Nothing display object both produce the same "no data" look.
Option Strict On

Imports Lantarel.Breeze.QACertMain

Namespace Lantarel.Breeze.UI.Editors.QA
Public Class LoadEvaluation

    ''' <summary>
    ''' Holds only display-ready strings plus the raw interval counts, so the setter does no
    ''' formatting of its own.
    ''' </summary>
    Public Class LoadEvaluationDisplayData

        Public LowerBoundaryValue As String
        Public ThirtyPercentValue As String
        Public SixtyPercentValue As String
        Public UpperBoundaryValue As String

        Public LowLoadPercentage As String
        Public LowLoadToolTip As String
        Public MidLoadPercentage As String
        Public MidLoadToolTip As String
        Public HighLoadPercentage As String
        Public HighLoadToolTip As String

        Public BelowLowerToolTip As String
        Public AboveUpperToolTip As String

        Public IntervalCounts As Integer()

        ''' <summary>
        ''' Default "no data" state: the over-max tooltip is non-empty, so the setter will show
        ''' lblOverMax carrying "No Data Supplied".
        ''' </summary>
        Public Sub New()

            LowerBoundaryValue = ""
            ThirtyPercentValue = ""
            SixtyPercentValue = ""
            UpperBoundaryValue = ""
            IntervalCounts = Nothing
            LowLoadToolTip = ""
            MidLoadToolTip = ""
            HighLoadToolTip = ""
            BelowLowerToolTip = ""
            AboveUpperToolTip = "No Data Supplied"
            LowLoadPercentage = "--- Low"
            MidLoadPercentage = "--- Mid"
            HighLoadPercentage = "--- High"

        End Sub

        ''' <summary>
        ''' The unit of measure, when given, is appended only to the upper boundary text. The lower
        ''' boundary and the 30%/60% marks stay bare numbers.
        ''' </summary>
        Public Sub New(ByVal loadcount As MonitoringPlanEvaluations.LoadLevelCountSummary, Optional ByVal uom As String = Nothing)

            ' This calls the Object constructor, not the parameterless Sub New above, so each
            ' branch below must set every field itself.
            MyBase.New()

            If Not loadcount Is Nothing Then

                Me.LowerBoundaryValue = loadcount.LowerBound.ToString
                Me.UpperBoundaryValue = loadcount.UpperBound.ToString

                If Not String.IsNullOrEmpty(uom) Then
                    Me.UpperBoundaryValue &= " " & uom
                End If

                ' This is a reference assignment: the setter passes this same array to
                ' grfLoads.SetBarValues.
                Me.IntervalCounts = loadcount.DetailedIntervalCounts

                ' Each tooltip reports the raw count for its level, labelled as hours.
                Me.LowLoadToolTip = String.Format("{0} hours", loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Low))
                Me.MidLoadToolTip = String.Format("{0} hours", loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Mid))
                Me.HighLoadToolTip = String.Format("{0} hours", loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.High))

                ' An empty string here makes the setter hide lblBelowMin, and a non-empty one
                ' makes it show the label with this text.
                If loadcount.BelowLowerBoundaryCount > 0 Then
                    Me.BelowLowerToolTip = String.Format("{0} hours below lower bound, minimum value {1}", _
                                                         loadcount.BelowLowerBoundaryCount, _
                                                         loadcount.MinimumReportedValue)
                Else
                    Me.BelowLowerToolTip = ""
                End If

                If loadcount.AboveUpperBoundaryCount > 0 Then
                    Me.AboveUpperToolTip = String.Format("{0} hours above upper bound, maximum value {1}", _
                                                         loadcount.AboveUpperBoundaryCount, _
                                                         loadcount.MaximumReportedValue)
                Else
                    Me.AboveUpperToolTip = ""
                End If

                Dim loadrange As Decimal = loadcount.UpperBound - loadcount.LowerBound
                Dim loadtotal As Integer

                ' The total covers only the three in-range levels, so the below-bound and
                ' above-bound hours do not dilute the percentages.
                loadtotal = loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Low) _
                                + loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Mid) _
                                + loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.High)


                ' Marks sit at 30% and 60% of the range, to one decimal. For example, bounds 100
                ' and 400 give a range of 300, so the marks are 190.0 and 280.0.
                Me.ThirtyPercentValue = String.Format("{0:F1}", Convert.ToDouble(loadcount.LowerBound) + 0.3 * Convert.ToDouble(loadrange))
                Me.SixtyPercentValue = String.Format("{0:F1}", Convert.ToDouble(loadcount.LowerBound) + 0.6 * Convert.ToDouble(loadrange))

                ' This guard avoids dividing by zero. Each share is rounded separately, so low,
                ' mid and high counts of 1, 1 and 1 show 33.3% each and sum to 99.9%.
                If loadtotal > 0 Then
                    Me.LowLoadPercentage = String.Format("{0:F1}% Low", Math.Round(CDbl(100 * loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Low)) / CDbl(loadtotal), 1))
                    Me.MidLoadPercentage = String.Format("{0:F1}% Mid", Math.Round(CDbl(100 * loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.Mid)) / CDbl(loadtotal), 1))
                    Me.HighLoadPercentage = String.Format("{0:F1}% High", Math.Round(CDbl(100 * loadcount.LoadCount(MonitoringPlanEvaluations.LoadLevelCountSummary.LoadLevelEnum.High)) / CDbl(loadtotal), 1))
                Else
                    ' This replaces any above-bound tooltip set earlier, so lblOverMax shows this
                    ' message even when hours above the upper bound were counted.
                    Me.AboveUpperToolTip = "No operating data in range of operation"
                    Me.LowLoadPercentage = "--- Low"
                    Me.MidLoadPercentage = "--- Mid"
                    Me.HighLoadPercentage = "--- High"
                End If
            Else
                Me.LowerBoundaryValue = ""
                Me.ThirtyPercentValue = ""
                Me.SixtyPercentValue = ""
                Me.UpperBoundaryValue = ""
                Me.IntervalCounts = Nothing
                Me.LowLoadToolTip = ""
                Me.MidLoadToolTip = ""
                Me.HighLoadToolTip = ""
                Me.BelowLowerToolTip = ""
                Me.AboveUpperToolTip = "No Data Supplied"
                Me.LowLoadPercentage = "--- Low"
                Me.MidLoadPercentage = "--- Mid"
                Me.HighLoadPercentage = "--- High"
            End If

        End Sub

    End Class


    ''' <summary>
    ''' Holds the last value assigned through LoadEvaluationData; it is Nothing until the property
    ''' is first set.
    ''' </summary>
    Private mDisplayData As LoadEvaluationDisplayData

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The 30 and 60 percent lines correspond to the lbl30 and lbl60 positions computed in
        ' LoadEvaluation_Resize. SetBarValues(Nothing) starts the control with no bars.
        Me.grfLoads.SetVLinePercentages(New Double() {0.0, 30.0, 60.0, 100.0})
        Me.grfLoads.SetBarValues(Nothing)
    End Sub

    ''' <summary>
    ''' The getter returns the stored object unchanged. The setter writes every display control
    ''' before storing the value.
    ''' </summary>
    Public Property LoadEvaluationData() As LoadEvaluationDisplayData
        Get
            Return mDisplayData
        End Get
        Set(ByVal value As LoadEvaluationDisplayData)

            If Not value Is Nothing Then

                Me.ttToolTip.SetToolTip(Me.lblLowLoadPercentage, value.LowLoadToolTip)
                Me.ttToolTip.SetToolTip(Me.lblMidLoadPercentage, value.MidLoadToolTip)
                Me.ttToolTip.SetToolTip(Me.lblHighLoadPercentage, value.HighLoadToolTip)

                ' lblOverMax is visible only when there is tooltip text to show.
                If String.IsNullOrEmpty(value.AboveUpperToolTip) Then
                    Me.lblOverMax.Visible = False
                Else
                    Me.lblOverMax.Visible = True
                    Me.ttToolTip.SetToolTip(Me.lblOverMax, value.AboveUpperToolTip)
                End If

                If String.IsNullOrEmpty(value.BelowLowerToolTip) Then
                    Me.lblBelowMin.Visible = False
                Else
                    Me.lblBelowMin.Visible = True
                    Me.ttToolTip.SetToolTip(Me.lblBelowMin, value.BelowLowerToolTip)
                End If

                Me.lblMinValue.Text = value.LowerBoundaryValue
                Me.lbl30Value.Text = value.ThirtyPercentValue
                Me.lbl60Value.Text = value.SixtyPercentValue
                Me.lblMaxValue.Text = value.UpperBoundaryValue

                Me.lblLowLoadPercentage.Text = value.LowLoadPercentage
                Me.lblMidLoadPercentage.Text = value.MidLoadPercentage
                Me.lblHighLoadPercentage.Text = value.HighLoadPercentage

                ' The interval counts go straight to the bars; a summary without detailed counts
                ' passes Nothing here.
                Me.grfLoads.SetBarValues(value.IntervalCounts)

            Else
                ' The Nothing branch repeats the default-constructed display state, except that
                ' the three percentage tooltips are cleared outright.
                Me.ttToolTip.SetToolTip(Me.lblLowLoadPercentage, Nothing)
                Me.ttToolTip.SetToolTip(Me.lblMidLoadPercentage, Nothing)
                Me.ttToolTip.SetToolTip(Me.lblHighLoadPercentage, Nothing)
                Me.lblOverMax.Visible = True
                Me.ttToolTip.SetToolTip(Me.lblOverMax, "No Data Supplied")
                Me.lblBelowMin.Visible = False
                Me.ttToolTip.SetToolTip(Me.lblBelowMin, Nothing)
                Me.lblMinValue.Text = ""
                Me.lbl30Value.Text = ""
                Me.lbl60Value.Text = ""
                Me.lblMaxValue.Text = ""
                Me.lblLowLoadPercentage.Text = "--- Low"
                Me.lblMidLoadPercentage.Text = "--- Mid"
                Me.lblHighLoadPercentage.Text = "--- High"
                Me.grfLoads.SetBarValues(Nothing)
            End If

            ' The value is stored only after the controls reflect it, so the getter returns what
            ' is on screen.
            Me.mDisplayData = value

            ' Layout is redone after the texts change, because centering uses each label's current
            ' Width.
            Me.LoadEvaluation_Resize(Me, New EventArgs)

        End Set
    End Property

    ''' <summary>
    ''' The 30% and 60% labels are centred on that fraction of the width inside the padding, and the
    ''' Max labels are right-aligned to the right padding. Their Tops copy lblMin and lblMinValue,
    ''' which stay where they are. For example, width 400, padding 10/10 and lbl30 width 40 give
    ''' Left = CInt(0.3*380 - 20) + 10 = 104.
    ''' </summary>
    Private Sub LoadEvaluation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim RMargin As Integer = Me.Padding.Right
        Dim LMargin As Integer = Me.Padding.Left
        Dim MyWidth As Integer = Me.Width

        Me.lbl30.Top = Me.lblMin.Top
        Me.lbl30.Left = CInt(0.3 * CDbl(MyWidth - RMargin - LMargin) - (CDbl(Me.lbl30.Width) / 2)) + LMargin
        Me.lbl30Value.Top = Me.lblMinValue.Top
        Me.lbl30Value.Left = CInt(0.3 * CDbl(MyWidth - RMargin - LMargin) - (CDbl(Me.lbl30Value.Width) / 2)) + LMargin
        Me.lbl60.Top = Me.lblMin.Top
        Me.lbl60.Left = CInt(0.6 * CDbl(MyWidth - RMargin - LMargin) - (CDbl(Me.lbl60.Width) / 2)) + LMargin
        Me.lbl60Value.Top = Me.lblMinValue.Top
        Me.lbl60Value.Left = CInt(0.6 * CDbl(MyWidth - RMargin - LMargin) - (CDbl(Me.lbl60Value.Width) / 2)) + LMargin
        Me.lblMax.Top = Me.lblMin.Top
        ' The Max labels are placed from the full Width rather than the padded span, which keeps
        ' their right edge on the right padding.
        Me.lblMax.Left = Me.Width - Me.lblMax.Width - RMargin
        Me.lblMaxValue.Top = Me.lblMinValue.Top
        Me.lblMaxValue.Left = Me.Width - Me.lblMaxValue.Width - RMargin

    End Sub

End Class
End Namespace
