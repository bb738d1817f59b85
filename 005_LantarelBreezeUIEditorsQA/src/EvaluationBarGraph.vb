' A control that draws a bar graph of non-negative integers, scaled so the largest value fills the
' full height, with solid horizontal lines and dashed vertical lines placed at percentages of the
' height and width. The setters only store data and invalidate. OnPaint then calls DrawGraph,
' which rebuilds the bar rectangles from the current size on every paint before drawing bars and
' then lines. Moving the mouse maps the cursor's x position to a bar index and shows that bar's
' raw value as the tooltip.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Lantarel.Breeze.UI.Editors.QA
Public Class EvaluationBarGraph
#Region "Member Variables"
    ''' <summary>
    ''' One entry per bar, holding its height as 0 to 100 percent of the graph height once
    ''' SetBarValues has scaled it.
    ''' </summary>
    Private mBarHeightPercentages() As Double
    Private mHSolidLinesToDraw() As Double
    Private mVDashedLinesToDraw() As Double
    Private mBarsToDraw() As Rectangle
    ''' <summary>
    ''' The raw values as text, indexed like the bars, so the tooltip shows the unscaled number.
    ''' </summary>
    Private mBarValueToolTips() As String
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        SetBarValues(New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        ' New Double(0) {} is a one-element array holding 0, which gives a single solid line along
        ' the bottom edge.
        SetHLinePercentages(New Double(0) {})
        SetVLinePercentages(New Double() {0, 25, 50, 75, 100})
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' For example, values {2, 5, 10} give percentages 20, 50, 100 and tooltips "2", "5", "10". A
    ''' negative value throws only after both arrays have been resized.
    ''' </summary>
    Public Sub SetBarValues(ByVal values() As Integer)
        If (values IsNot Nothing) AndAlso (values.Length > 0) Then
            Dim maxValue As Double = 0
            ReDim mBarHeightPercentages(values.Length - 1)
            ReDim mBarValueToolTips(values.Length - 1)

            Dim i As Integer = 0
            For Each value As Integer In values
                Dim dValue As Double = value
                If dValue < 0 Then Throw New ArgumentOutOfRangeException
                If (dValue > maxValue) Then maxValue = dValue
                mBarHeightPercentages(i) = dValue
                mBarValueToolTips(i) = value.ToString
                i += 1
            Next value

            ' When every value is zero, the division is skipped and all percentages stay 0, so
            ' every bar gets zero height.
            If (maxValue <> 0) Then
                ' Percentages will be relative to 100% max height of graph.
                For i = 0 To mBarHeightPercentages.Length - 1
                    mBarHeightPercentages(i) = (mBarHeightPercentages(i) * 100) / maxValue
                Next i
            End If
        Else
            ' Nothing or an empty array removes both the bars and the tooltip.
            mBarHeightPercentages = Nothing
            mBarValueToolTips = Nothing
            ttToolTip.SetToolTip(Me, Nothing)
        End If

        Me.Invalidate()
    End Sub

    Public Sub SetHLinePercentages(ByVal values() As Double)
        ' Note: Percentages are specified relative to height!
        mHSolidLinesToDraw = values
        Me.Invalidate()
    End Sub

    Public Sub SetVLinePercentages(ByVal values() As Double)
        ' Note: Percentages are specified relative to width!
        mVDashedLinesToDraw = values
        Me.Invalidate()
    End Sub

    Private Sub SetBarsToDraw()
        If (mBarHeightPercentages IsNot Nothing) Then
            Me.SuspendLayout()

            Dim barCount As Integer = mBarHeightPercentages.Length
            Dim height As Integer = Size.Height - 1
            Dim width As Integer = Size.Width - 1

            ' Note: Using doubles to calculate positions even though all of them 
            '       must fit into integers.  Could have used Long instead of Integer,
            '       but doubles seem perfectly acceptable given the limited range
            '       of possible values.

            ReDim mBarsToDraw(barCount - 1)

            ' Slot edges are rounded from cumulative positions so bars tile without gaps. For
            ' example, width 99 with 10 bars gives bar 0 at 0 with width 10, and bar 1 at 10 with
            ' width 10.
            For i As Integer = 0 To (barCount - 1)
                Dim left As Integer = CInt((i * width) / barCount)
                Dim barWidth As Integer = CInt(((i + 1) * width) / barCount) - left

                ' We always want the rectangle to range between top and bottom, 
                ' so top is calculated, not bottom.
                Dim top As Integer = CInt((1 - (mBarHeightPercentages(i) / 100)) * height)
                Dim barHeight As Integer = (height - top)
                ' For example, height 99 at 2 percent gives top 97 and height 2, which is raised
                ' to 4 with top 95.
                If (barHeight <= 3) AndAlso (mBarHeightPercentages(i) > 0) Then
                    ' We always have a small minimum height for a bar for usability
                    ' reasons if non-zero.
                    barHeight = 4
                    top = (height - 4)
                End If

                mBarsToDraw(i) = New Rectangle(left, top, barWidth, barHeight)
            Next i

            Me.ResumeLayout()
        Else
            mBarsToDraw = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Bars are filled before the lines are drawn, so the lines stay visible on top of them.
    ''' </summary>
    Private Sub DrawGraph()
        Dim gr As Graphics = Me.CreateGraphics
        Dim barBrush As New SolidBrush(SystemColors.Desktop)
        Dim linePen As New Pen(SystemColors.ControlText, 1)
        Dim width As Integer = Size.Width - 1
        Dim height As Integer = Size.Height - 1

        SetBarsToDraw()
        If (mBarsToDraw IsNot Nothing) Then gr.FillRectangles(barBrush, mBarsToDraw)
        If (mHSolidLinesToDraw IsNot Nothing) Then
            For Each dPercent As Double In mHSolidLinesToDraw
                ' Y grows downward, so 0 percent lands on the bottom row and 100 percent on the
                ' top row.
                Dim lineTop As Integer = CInt(((100 - dPercent) / 100) * height)
                gr.DrawLine(linePen, 0, lineTop, width, lineTop)
            Next dPercent
        End If
        ' The dash is set only after the solid lines are drawn, so only the vertical lines come
        ' out dashed.
        linePen.DashStyle = Drawing2D.DashStyle.Dash
        If (mVDashedLinesToDraw IsNot Nothing) Then
            For Each dPercent As Double In mVDashedLinesToDraw
                Dim lineLeft As Integer = CInt((dPercent / 100) * width)
                gr.DrawLine(linePen, lineLeft, 0, lineLeft, height)
            Next dPercent
        End If
        linePen.Dispose()
        barBrush.Dispose()
        gr.Dispose()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        DrawGraph()
    End Sub

    Private Sub QualificationBarGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles MyBase.Resize
        Me.Invalidate()
    End Sub

    Private Sub QualificationBarGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim p As Point = PointToClient(Control.MousePosition)

        If (mBarValueToolTips IsNot Nothing) Then
            ' For example, width 200 with 10 bars and x 45 gives floor(2.25), which is bar 2.
            ' Positions outside the control fall outside the range check and leave the tooltip
            ' unchanged.
            Dim barNum As Integer = CInt(Math.Floor((p.X / Size.Width) * mBarValueToolTips.Length))

            If (barNum >= 0) AndAlso (barNum < mBarValueToolTips.Length) Then
                ttToolTip.SetToolTip(Me, mBarValueToolTips(barNum))
            End If
        End If
    End Sub
End Class
End Namespace
