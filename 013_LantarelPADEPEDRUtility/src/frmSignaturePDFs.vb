' Lets the user link a PDF file name to each emission result description and keeps it as a
' per-site setting. SetUp must run first: it fills the combo box, loads the stored settings into
' mSettings and selects the first entry. Selecting an entry shows its cached file name. Browsing,
' or leaving the text box, saves the name through the LU wrapper, reads it back to confirm, and
' then updates the cache.
Imports Lantarel.Common.CedarAxBridge


Public Class frmSignaturePDFs

    Private mLUWrapper As LTSMainWrapper
    Private mDIWrapper As DIWrapper
    ''' <summary>
    ''' Cache of setting values keyed by "PaDEP:PDF " plus a combo entry's text; it stays Nothing
    ''' until SetUp gets valid arguments, and the selection handler checks for that.
    ''' </summary>
    Private mSettings As Dictionary(Of String, String)


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub SetUp(ByVal lu As LTSMainWrapper, ByVal di As DIWrapper, ByVal emResultIDDescriptions As List(Of String))


        cboEmissionResults.Items.Clear()
        ' Any missing or unready argument only disables the controls; wrappers and settings from
        ' an earlier call are kept.
        If lu Is Nothing OrElse di Is Nothing OrElse Not di.SetupIsOK OrElse emResultIDDescriptions Is Nothing Then
            cboEmissionResults.Enabled = False
            txtPDFName.Enabled = False
            btnBrowse.Enabled = False
            Exit Sub
        End If


        mLUWrapper = lu
        mDIWrapper = di

        cboEmissionResults.Enabled = True
        txtPDFName.Enabled = True
        btnBrowse.Enabled = True

        For Each emString As String In emResultIDDescriptions
            cboEmissionResults.Items.Add(emString)
        Next

        ' Loading here must come before the selection below, because selecting an item raises
        ' SelectedIndexChanged, which reads mSettings.
        mSettings = DataImport.Import_Settings_ResultCodes(lu, di, emResultIDDescriptions, Nothing)

        'check to see if data exists
        If cboEmissionResults.Items.Count > 0 Then
            cboEmissionResults.SelectedIndex = 0
            cboEmissionResults.Enabled = True
            txtPDFName.Enabled = True
            btnBrowse.Enabled = True
        Else
            cboEmissionResults.Enabled = False
            txtPDFName.Enabled = False
            btnBrowse.Enabled = False
        End If

    End Sub

    Private Sub cboEmissionResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboEmissionResults.SelectedIndexChanged

        ' For an entry "NOx" the key is "PaDEP:PDF NOx"; an entry with no stored setting clears
        ' the box.
        Dim keyVal As String = "PaDEP:PDF " + cboEmissionResults.Text
        If Not mSettings Is Nothing AndAlso mSettings.ContainsKey(keyVal) Then
            txtPDFName.Text = mSettings(keyVal)
        Else
            txtPDFName.Text = ""
        End If

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click


        If OpenFileDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ' Only the file name is kept, without its folder.
            txtPDFName.Text = OpenFileDialog1.SafeFileName
            ' Called directly so the choice is saved at once instead of waiting for the text box
            ' to lose focus.
            txtPDFName_Validated(btnBrowse, New EventArgs())
        End If

    End Sub


    Private Sub txtPDFName_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPDFName.Validated

        Dim keyVal As String = "PaDEP:PDF " + cboEmissionResults.Text
        Dim siteIDItem As LTSItemRecord = Nothing
        Dim savedOK As Boolean = False

        'save the file name to LU setting db
        If Not mLUWrapper Is Nothing AndAlso Not mDIWrapper Is Nothing AndAlso mDIWrapper.SetupIsOK Then
            Me.Cursor = Cursors.WaitCursor


            'set up siteID item name
            siteIDItem = mLUWrapper.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, keyVal, False, "")
            If siteIDItem Is Nothing Then 'no data yet
                siteIDItem = New LTSItemRecord()
                siteIDItem.ItemName = keyVal
                siteIDItem.ItemDescription = "PDF Test File"
                siteIDItem.SiteID = mDIWrapper.SelectedDahs_SiteID
            End If

            siteIDItem.ItemValue = txtPDFName.Text
            mLUWrapper.SaveItem(mDIWrapper.SelectedDahs_SiteID, siteIDItem, True)

            'test if save worked by reading back setting
            siteIDItem = mLUWrapper.GetSingleItem(mDIWrapper.SelectedDahs_SiteID, keyVal, False, "")
            If Not siteIDItem Is Nothing AndAlso siteIDItem.ItemValue = txtPDFName.Text Then

                If Not mSettings.ContainsKey(keyVal) Then
                    savedOK = True
                    mSettings.Add(keyVal, siteIDItem.ItemValue)
                Else
                    savedOK = True
                    mSettings(keyVal) = siteIDItem.ItemValue
                End If

            End If

            Me.Cursor = Cursors.Default
        End If


        ' The warning also appears when the wrappers are not ready, since savedOK then stays
        ' False.
        If Not savedOK Then
            MsgBox("Unable to save settings.", MsgBoxStyle.Exclamation, "Signature/Cover Letter Data")
        End If


    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
