Public Class frmAbout

    Public Sub New()
        InitializeComponent()
        'Display Copyright
        lblCopyRight.Text = My.Application.Info.Copyright
        ' Labels read the assembly's info attributes; designer texts are only placeholders.
        lblCompany.Text = My.Application.Info.CompanyName
        lblTrademark.Text = My.Application.Info.Trademark
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
