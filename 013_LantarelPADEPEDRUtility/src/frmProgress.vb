' Progress window implementing IProgress. Callers report the current step and the maximum,
' optionally with a step label, and each update redraws the controls at once. Done does nothing.
Imports Lantarel.Common.General
Public Class frmProgress
    Implements IProgress

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Done() Implements IProgress.Done

    End Sub
    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer) Implements IProgress.UpdateProgress
        ' Maximum is set before Value so that a value above the old maximum is accepted.
        prgStep.Maximum = maxProgress
        prgStep.Value = currentProgress
        prgStep.Refresh()
    End Sub
    Public Sub UpdateProgress(ByVal currentProgress As Integer, ByVal maxProgress As Integer, ByVal description As String) Implements IProgress.UpdateProgress
        Me.lblStep.Text = description
        Me.lblStep.Refresh()
        prgStep.Maximum = maxProgress
        prgStep.Value = currentProgress
        prgStep.Refresh()
    End Sub
End Class
