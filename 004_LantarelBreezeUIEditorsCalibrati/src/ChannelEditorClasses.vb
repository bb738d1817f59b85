' Paints grid cells for the calibration injection columns and supplies the editors used with them.
' CustomTimeViewer reads each cell's CellTag and its row's CalibrationRowTag to pick a
' group-colour gradient, warning and serious bands, a hatch for cells that do not apply, and a
' selection overlay. It builds its gradient through GetGradientBrush in CustomViewFunctions.
' TimeTextBox turns typed text into a nullable date and formats dates back into text.
' XceedGasCodeEditor adds a "..." side button, which the shared Activating/Deactivating handlers
' wire to a modal gas code dialog for each activation.
Imports Xceed.Grid
Imports Xceed.Grid.Editors
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.General
Imports Xceed.Editors

Public Class CustomTimeViewer
    Inherits Xceed.Grid.Viewers.DateViewer

    ''' <summary>
    ''' Placeholder colours; the only constructor overwrites both with the caller's values.
    ''' </summary>
    Private mWarningColor As Color = Color.Gold
    Private mSeriousColor As Color = Color.Red

    Public Sub New(ByVal warningColor As Color, ByVal seriousColor As Color)
        mWarningColor = warningColor
        mSeriousColor = seriousColor
    End Sub

    Protected Overrides Sub PaintCellBackground(ByVal cell As Xceed.Grid.Cell, ByVal e As Xceed.Grid.GridPaintEventArgs, ByRef handled As Boolean)

        Dim isSerious As Boolean = False
        Dim isWarning As Boolean = False
        ' Starts True, so a field other than the three injection columns, or a row without a
        ' calibration tag, always gets the hatch.
        Dim unEditable As Boolean = True
        Dim groupBackColor As Color? = Nothing

        Dim tag As CellTag = TryCast(cell.Tag, CellTag)
        Dim rowTag As CalibrationRowTag = TryCast(cell.ParentRow.Tag, CalibrationRowTag)

        If tag IsNot Nothing Then
            ' A flag is set whenever its tooltip text is non-empty, so a cell can be both serious
            ' and warning.
            isSerious = Not String.IsNullOrEmpty(tag.SeriousToolTip)
            isWarning = Not String.IsNullOrEmpty(tag.WarningToolTip)
        End If

        Select Case cell.FieldName
            Case "ZeroInjTime"
                If rowTag IsNot Nothing AndAlso rowTag.Calibration IsNot Nothing Then
                    unEditable = Not rowTag.Calibration.HasZeroInjectionRecord OrElse rowTag.Calibration.IsInterferenceTest
                End If
                groupBackColor = cell.ParentColumn.BackColor

            Case "SpanInjTime"
                If rowTag IsNot Nothing AndAlso rowTag.Calibration IsNot Nothing Then
                    unEditable = Not rowTag.Calibration.HasUpscaleInjectionRecord OrElse rowTag.Calibration.IsInterferenceTest
                End If
                groupBackColor = cell.ParentColumn.BackColor

            Case "SpanCylExp"
                If rowTag IsNot Nothing AndAlso rowTag.Calibration IsNot Nothing Then
                    ' Editable only when there is an upscale record, the calibration is not an
                    ' interference test, and the component type is not REC, REC_OUT or SO2_OUT; a
                    ' missing component type does not block editing.
                    unEditable = Not (rowTag.Calibration.HasUpscaleInjectionRecord AndAlso Not rowTag.Calibration.IsInterferenceTest) OrElse
                                 (rowTag.Calibration.ComponentType.HasValue AndAlso
                                  (rowTag.Calibration.ComponentType.Value = ComponentTypeCodeType.REC OrElse
                                   rowTag.Calibration.ComponentType.Value = ComponentTypeCodeType.REC_OUT OrElse
                                   rowTag.Calibration.ComponentType.Value = ComponentTypeCodeType.SO2_OUT))
                    ' Unlike the other two cases, this is set only inside the check, so a row
                    ' without a calibration gets no group gradient here.
                    groupBackColor = cell.ParentColumn.BackColor
                End If

        End Select

        ' The white fill gives selected rows a known base before the translucent highlight is laid
        ' over at the end.
        If cell.ParentRow.IsSelected Then e.Graphics.FillRectangle(Brushes.White, e.DisplayRectangle)

        If groupBackColor.HasValue Then
            ' The gradient always spans 40 pixels, but only the visible width is filled. For a
            ' 30-pixel cell, the first 30 of the 40 pixels are drawn, so the fade is cut short
            ' rather than squeezed.
            Dim grad_rect As Rectangle = e.DisplayRectangle
            grad_rect.Width = 40
            Dim draw_rect As Rectangle = grad_rect
            If e.DisplayRectangle.Width < draw_rect.Width Then draw_rect.Width = e.DisplayRectangle.Width
            Using gradBrush As System.Drawing.Brush = GetGradientBrush(grad_rect, groupBackColor.Value, Color.Transparent)
                e.Graphics.FillRectangle(gradBrush, draw_rect)
            End Using
        End If

        ' With both flags, a 2-pixel serious band sits on the bottom edge and a 4-pixel warning
        ' band sits directly above it (Bottom-6 to Bottom-2), so both stay visible.
        If isSerious AndAlso isWarning Then
            Dim fullSeriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
            Dim brush As New Drawing2D.LinearGradientBrush(fullSeriousRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
            e.Graphics.FillRectangle(brush, fullSeriousRect)
            brush.Dispose()
            Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 6, e.DisplayRectangle.Width + 1, 4)
            Dim warnBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
            e.Graphics.FillRectangle(warnBrush, warningRect)
            warnBrush.Dispose()
        ElseIf isSerious Then
            Dim fullSeriousRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 2, e.DisplayRectangle.Width + 1, 2)
            Dim brush As New Drawing2D.LinearGradientBrush(fullSeriousRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Horizontal)
            e.Graphics.FillRectangle(brush, fullSeriousRect)
            brush.Dispose()
        ElseIf isWarning Then
            ' On its own, the warning band takes the bottom 5 pixels.
            Dim warningRect As New Rectangle(e.DisplayRectangle.X - 1, e.DisplayRectangle.Bottom - 5, e.DisplayRectangle.Width + 1, 5)
            Dim warnBrush As New Drawing2D.LinearGradientBrush(warningRect, Color.Transparent, mWarningColor, Drawing2D.LinearGradientMode.Horizontal)
            e.Graphics.FillRectangle(warnBrush, warningRect)
            warnBrush.Dispose()
        End If

        If isSerious Then
            ' The right-edge serious strip stops 2 pixels short of the bottom, where the
            ' horizontal serious band is drawn.
            Dim seriousRect As New Rectangle(e.DisplayRectangle.Right - 2, e.DisplayRectangle.Top, 2, e.DisplayRectangle.Height - 2)
            Dim brush As New Drawing2D.LinearGradientBrush(seriousRect, Color.Transparent, mSeriousColor, Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(brush, seriousRect)
            brush.Dispose()
        End If

        ' The hatch marks a cell that does not apply. It is drawn whenever unEditable is True,
        ' which includes rows with no CalibrationRowTag or no calibration, and every field other
        ' than the three injection columns.
        If unEditable Then
            Dim brush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.FromArgb(95, Color.Black), Color.Transparent)
            e.Graphics.FillRectangle(brush, e.DisplayRectangle)
            brush.Dispose()
        End If

        ' The current cell is left without the highlight overlay so it stands out within the
        ' selected row.
        If cell.ParentRow.IsSelected AndAlso Not cell.IsCurrent Then
            Dim rowSelBrush As New SolidBrush(Color.FromArgb(100, SystemColors.Highlight))
            e.Graphics.FillRectangle(rowSelBrush, e.DisplayRectangle)
            rowSelBrush.Dispose()

        End If

        ' Setting handled tells the grid that this method has painted the background.
        handled = True

    End Sub

End Class

''' <summary>
''' Custom text box control for entry date and time data for calibration injection times.
''' </summary>
Public Class TimeTextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Formatting value for time string.
    ''' </summary>
    Public Format As String

    Public Sub New()
        MyBase.New()
        ' With AutoSize off, the box's height can be set independently of its font.
        AutoSize = False
    End Sub

    ''' <summary>
    ''' Parameterized constructor.
    ''' </summary>
    ''' <param name="timeFormat">The formatting data to use in the time string.</param>
    Public Sub New(ByVal timeFormat As String)
        MyBase.New()
        AutoSize = False
        Format = timeFormat
    End Sub

    Public Property Time() As DateTime?
        Get
            ' IsDate and CDate parse with the current culture; text that does not parse yields
            ' Nothing instead of an error.
            If IsDate(Text) Then
                Return CDate(Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As DateTime?)
            If value.HasValue Then
                ' When Format was never set, as with the parameterless constructor,
                ' ToString(Nothing) falls back to the general date/time format.
                Text = value.Value.ToString(Format)
            Else
                Text = ""
            End If
        End Set
    End Property
End Class

Public Class XceedGasCodeEditor
    Inherits WinTextBox

    Private WithEvents mdialogueButton As WinButton

    Public Sub New()
        ' Border style 0 is passed as an EnhancedBorderStyle value; the text area is kept
        ' single-line with Return not accepted.
        MyBase.New(CType(0, Xceed.Editors.EnhancedBorderStyle))
        TextBoxArea.WordWrap = True
        TextBoxArea.Multiline = False
        TextBoxArea.AcceptsReturn = False
        mdialogueButton = New Xceed.Editors.WinButton("...")
        mdialogueButton.Width = 20
        Me.SideButtons.Add(mdialogueButton)
    End Sub

    ''' <summary>
    ''' Hooks the click of the first side button on whichever WinTextBox is being activated. It is
    ''' shared, so the handler works from the sender instead of an instance's mdialogueButton field.
    ''' </summary>
    Public Shared Sub ActivatingControl(ByVal sender As Object, ByVal e As CellEditorEventArgs)
        Dim pTexBox As Xceed.Editors.WinTextBox = TryCast(e.Control, Xceed.Editors.WinTextBox)

        If pTexBox IsNot Nothing Then
            AddHandler CType(pTexBox.SideButtons(0), System.Windows.Forms.Control).Click, AddressOf mdialogueButton_Click
        End If


    End Sub

    ''' <summary>
    ''' Removes the handler added on activation; without this pairing, each reactivation would add
    ''' another handler and the dialog would open several times per click.
    ''' </summary>
    Public Shared Sub DeactivatingControl(ByVal sender As Object, ByVal e As CellEditorEventArgs)
        Dim pTexBox As Xceed.Editors.WinTextBox = TryCast(e.Control, Xceed.Editors.WinTextBox)

        If pTexBox IsNot Nothing Then
            RemoveHandler CType(pTexBox.SideButtons(0), System.Windows.Forms.Control).Click, AddressOf mdialogueButton_Click
        End If

    End Sub

    Public Shared Sub mdialogueButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pControl As Control = TryCast(sender, Xceed.Editors.WinButton)
        Dim pTexBox As Xceed.Editors.WinTextBox = TryCast(pControl.Parent, Xceed.Editors.WinTextBox)

        ' The button's parent must be the WinTextBox that owns it, because the dialog reads and
        ' writes that box's text.
        If pControl IsNot Nothing AndAlso pTexBox IsNot Nothing Then
            Dim dialogGasCodeEditor As New frmGasCodeEditor
            dialogGasCodeEditor.GasCode = pTexBox.TextBoxArea.Text
            dialogGasCodeEditor.ShowDialog()
            ' The text is replaced only on OK, so cancelling keeps the cell's original gas code.
            If dialogGasCodeEditor.DialogResult = System.Windows.Forms.DialogResult.OK Then
                pTexBox.TextBoxArea.Text = dialogGasCodeEditor.GasCode
            End If
            dialogGasCodeEditor.Dispose()
            dialogGasCodeEditor = Nothing
        End If

    End Sub
End Class

Public Module CustomViewFunctions

    ''' <summary>
    ''' Provides a series of brushes/colors for the gradient effects when painting backgrounds.
    ''' </summary>
    Friend Function GetGradientBrush(ByVal rect As Rectangle, ByVal startColor As Color, ByVal endColor As Color) As System.Drawing.Brush
        ' Rectangle is a structure passed ByVal, so shifting X one pixel left affects only this
        ' brush and not the caller's rectangle. The caller owns the returned brush and must
        ' dispose it, as the viewer does with Using.
        rect.X -= 1
        Dim brush As New Drawing2D.LinearGradientBrush(rect, startColor, endColor, Drawing2D.LinearGradientMode.Horizontal)
        Return brush
    End Function

    Friend Function GetGradientBrushForRightSide(ByVal rect As Rectangle) As System.Drawing.Brush
        ' Fades horizontally from transparent to white across the given rectangle; the caller must
        ' dispose the returned brush.
        Dim brush As New Drawing2D.LinearGradientBrush(rect, Color.Transparent, Color.White, Drawing2D.LinearGradientMode.Horizontal)
        Return brush
    End Function

End Module
