' Fills the support window's labels with installer details for two products, then puts fixed
' default text into any label that is left blank. The constructor does all the work once, after
' InitializeComponent has created the labels, and the close button only closes the form.
Imports Lantarel.Common

Public Class frmSupport
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The same variable is reused for both installer lookups and is cleared between and after
        ' them.
        Dim installerInfo As General.WindowsInstallerInfo
        installerInfo = New General.WindowsInstallerInfo(General.WindowsInstallerInfo.ProductEnum.PADEPEDRUtility)
        If installerInfo IsNot Nothing Then
            Me.lblSupportFile.Text = installerInfo.InstalledProductName
            Me.lblSupportInstall.Text = installerInfo.InstallDate
        Else
            Me.lblSupportFile.Text = "Common Files"
            Me.lblSupportInstall.Text = "Not Installed"
        End If
        ' A blank product name counts as not installed, so the install date is replaced as well,
        ' even if it had a value.
        If String.IsNullOrEmpty(Me.lblSupportFile.Text) Then
            Me.lblSupportFile.Text = "Common Files"
            Me.lblSupportInstall.Text = "Not Installed"
        End If

        installerInfo = Nothing
        installerInfo = New General.WindowsInstallerInfo(General.WindowsInstallerInfo.ProductEnum.Cedar_7_5)
        If installerInfo IsNot Nothing Then
            Me.lblCedarFile.Text = installerInfo.InstalledProductName
            Me.lblCedarInstall.Text = installerInfo.InstallDate
            Me.lblPublisher.Text = installerInfo.Publisher
            Me.lblPhone.Text = installerInfo.HelpTelephone
            Me.llblWWW.Text = installerInfo.HelpLink
        Else
            Me.lblCedarFile.Text = "Cedar"
            Me.lblCedarInstall.Text = "Not Installed"
            Me.lblPublisher.Text = "Example Vendor Inc."
            Me.lblPhone.Text = "555-010-0100"
            Me.llblWWW.Text = "www.vendor.example"
        End If
        ' For this product, the install date is reset only together with the product name, while
        ' the publisher, phone and link each get their own default independently.
        If String.IsNullOrEmpty(Me.lblCedarFile.Text) Then
            Me.lblCedarFile.Text = "Cedar"
            Me.lblCedarInstall.Text = "Not Installed"
        End If
        If String.IsNullOrEmpty(Me.lblPublisher.Text) Then
            Me.lblPublisher.Text = "Example Vendor Inc."
        End If
        If String.IsNullOrEmpty(Me.lblPhone.Text) Then
            Me.lblPhone.Text = "555-010-0100"
        End If
        If String.IsNullOrEmpty(Me.llblWWW.Text) Then
            Me.llblWWW.Text = "www.vendor.example"
        End If

        installerInfo = Nothing
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
