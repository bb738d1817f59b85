Imports Lantarel.Breeze.UI.Editors.CalibrationData

Namespace Global.Lantarel.Breeze.UI.Shared

    ''' <summary>
    ''' A small window over its owner that shows a ProgressView while a long job runs
    ''' (the calibration editor here, the hourly data editor in 028).
    ''' </summary>
    Public Class ProgressWindow : Inherits Form

        Private ReadOnly mView As New ProgressView

        Public Sub New()
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.ControlBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ClientSize = New Size(320, 72)
            mView.Width = Me.ClientSize.Width
            mView.Dock = DockStyle.Fill
            Me.Controls.Add(mView)
        End Sub

        ''' <summary>Steps done so far; the bar ends at the count given to ShowNewProgressWindow.</summary>
        Public Property Value As Integer
            Get
                Return mView.ProgBar.Value
            End Get
            Set(value As Integer)
                mView.ProgBar.Value = Math.Max(mView.ProgBar.Minimum, Math.Min(mView.ProgBar.Maximum, value))
                mView.ProgBar.Refresh()
            End Set
        End Property

        ''' <summary>Shows a new window over owner (may be Nothing) with a bar of maximum steps and the caption.</summary>
        Public Shared Function ShowNewProgressWindow(owner As Form, maximum As Integer, caption As String) As ProgressWindow
            Dim pw As New ProgressWindow
            pw.Text = caption
            pw.mView.ProgressLabel.Text = caption
            pw.mView.ProgBar.Maximum = Math.Max(1, maximum)
            If owner IsNot Nothing Then
                pw.Location = New Point(owner.Left + (owner.Width - pw.Width) \ 2, owner.Top + (owner.Height - pw.Height) \ 2)
                pw.StartPosition = FormStartPosition.Manual
            End If
            pw.Show(owner)
            pw.Refresh()
            Return pw
        End Function

        ''' <summary>Closes a window made by ShowNewProgressWindow; Nothing is allowed.</summary>
        Public Shared Sub HideProgressWindow(pw As ProgressWindow)
            If pw Is Nothing Then Return
            pw.Close()
            pw.Dispose()
        End Sub

    End Class

End Namespace
