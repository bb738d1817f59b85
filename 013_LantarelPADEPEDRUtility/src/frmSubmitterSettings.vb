' Lets a user view and edit the submitter contact details (name, company, address, phone, fax,
' email) stored as per-site "PaDEP:" items. Setup must be called first: it keeps the two wrappers
' and fills fourteen text boxes from the dictionary that DataImport returns. Any edit to those
' boxes sets a shared dirty flag, which SaveSubmittalSettings clears after writing each value back
' through the LTSMainWrapper and reading it again to confirm it. The Save button and the closing
' prompt both go through that same save routine, and the prompt appears only while the flag is
' set.
Imports Lantarel.Common
Imports Lantarel.Common.CedarAxBridge

Public Class frmSubmitterSettings
    ''' <summary>
    ''' Dirty flag shared by the text-changed handler, SetTexts, SaveSubmittalSettings and the
    ''' closing prompt; True means the boxes may differ from what was last loaded or saved.
    ''' </summary>
    Private mHasEdits As Boolean = False

#Region "Submitter Data setup"

    ''' <summary>
    ''' Set only by Setup; while it is Nothing, SaveSubmittalSettings returns False without writing
    ''' anything.
    ''' </summary>
    Private mLUWrapper As LTSMainWrapper
    ''' <summary>
    ''' Supplies the selected site ID used as the key for every saved item, and its SetupIsOK must
    ''' be True before a save is attempted.
    ''' </summary>
    Private mDIWrapper As DIWrapper

    ''' <summary>
    ''' Wires all fourteen text boxes to one shared handler, so the form needs no per-field change
    ''' tracking.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler txtCity.TextChanged, AddressOf General_TextChanged
        ' Every box added here must also be loaded in SetTexts and written in
        ' SaveSubmittalSettings; a box wired here but missing there would mark the form dirty
        ' without its value ever being saved.
        AddHandler txtCompanyName.TextChanged, AddressOf General_TextChanged
        AddHandler txtEmail.TextChanged, AddressOf General_TextChanged
        AddHandler txtFaxNumber.TextChanged, AddressOf General_TextChanged
        AddHandler txtFirstName.TextChanged, AddressOf General_TextChanged
        AddHandler txtLastName.TextChanged, AddressOf General_TextChanged
        AddHandler txtMiddleInitial.TextChanged, AddressOf General_TextChanged
        AddHandler txtPhoneNumber.TextChanged, AddressOf General_TextChanged
        AddHandler txtSalutation.TextChanged, AddressOf General_TextChanged
        AddHandler txtState.TextChanged, AddressOf General_TextChanged
        AddHandler txtStreetLine1.TextChanged, AddressOf General_TextChanged
        AddHandler txtStreetLine2.TextChanged, AddressOf General_TextChanged
        AddHandler txtTitle.TextChanged, AddressOf General_TextChanged
        AddHandler txtZipCode.TextChanged, AddressOf General_TextChanged

    End Sub

    ''' <summary>
    ''' Must run before the form is used: it stores the wrappers the save path depends on and loads
    ''' the current values into the boxes.
    ''' </summary>
    Public Sub Setup(ByVal lu As LTSMainWrapper, ByVal di As DIWrapper)
        mLUWrapper = lu
        mDIWrapper = di
        Dim settings As Dictionary(Of String, String)
        ' The third argument is passed as Nothing; whatever dictionary comes back, including
        ' Nothing, is handed straight to SetTexts.
        settings = DataImport.Import_Settings_General(mLUWrapper, mDIWrapper, Nothing)
        SetTexts(settings)
    End Sub

#End Region

    ''' <summary>
    ''' Copies each "PaDEP:" key into its text box; a key that is absent yields an empty box, and a
    ''' Nothing dictionary blanks every box, so no stale text survives a reload.
    ''' </summary>
    Private Sub SetTexts(ByVal settings As Dictionary(Of String, String))
        If Not (settings Is Nothing) Then
            If (settings.ContainsKey("PaDEP:City") = True) Then txtCity.Text = settings.Item("PaDEP:City") Else txtCity.Text = ""
            If (settings.ContainsKey("PaDEP:CompanyName") = True) Then txtCompanyName.Text = settings.Item("PaDEP:CompanyName") Else txtCompanyName.Text = ""
            If (settings.ContainsKey("PaDEP:Email") = True) Then txtEmail.Text = settings.Item("PaDEP:Email") Else txtEmail.Text = ""
            If (settings.ContainsKey("PaDEP:FaxNumber") = True) Then txtFaxNumber.Text = settings.Item("PaDEP:FaxNumber") Else txtFaxNumber.Text = ""
            If (settings.ContainsKey("PaDEP:FirstName") = True) Then txtFirstName.Text = settings.Item("PaDEP:FirstName") Else txtFirstName.Text = ""
            If (settings.ContainsKey("PaDEP:LastName") = True) Then txtLastName.Text = settings.Item("PaDEP:LastName") Else txtLastName.Text = ""
            If (settings.ContainsKey("PaDEP:MiddleInitial") = True) Then txtMiddleInitial.Text = settings.Item("PaDEP:MiddleInitial") Else txtMiddleInitial.Text = ""
            If (settings.ContainsKey("PaDEP:PhoneNumber") = True) Then txtPhoneNumber.Text = settings.Item("PaDEP:PhoneNumber") Else txtPhoneNumber.Text = ""
            If (settings.ContainsKey("PaDEP:Salutation") = True) Then txtSalutation.Text = settings.Item("PaDEP:Salutation") Else txtSalutation.Text = ""
            ' The state box is stored under the key "PaDEP:StateCode", not "PaDEP:State"; the save
            ' routine uses the same key.
            If (settings.ContainsKey("PaDEP:StateCode") = True) Then txtState.Text = settings.Item("PaDEP:StateCode") Else txtState.Text = ""
            If (settings.ContainsKey("PaDEP:StreetLine1") = True) Then txtStreetLine1.Text = settings.Item("PaDEP:StreetLine1") Else txtStreetLine1.Text = ""
            If (settings.ContainsKey("PaDEP:StreetLine2") = True) Then txtStreetLine2.Text = settings.Item("PaDEP:StreetLine2") Else txtStreetLine2.Text = ""
            If (settings.ContainsKey("PaDEP:Title") = True) Then txtTitle.Text = settings.Item("PaDEP:Title") Else txtTitle.Text = ""
            If (settings.ContainsKey("PaDEP:ZipCode") = True) Then txtZipCode.Text = settings.Item("PaDEP:ZipCode") Else txtZipCode.Text = ""
        Else
            ' Same fourteen boxes as above, all cleared because there is no dictionary to read
            ' from.
            txtCity.Text = ""
            txtCompanyName.Text = ""
            txtEmail.Text = ""
            txtFaxNumber.Text = ""
            txtFirstName.Text = ""
            txtLastName.Text = ""
            txtMiddleInitial.Text = ""
            txtPhoneNumber.Text = ""
            txtSalutation.Text = ""
            txtState.Text = ""
            txtStreetLine1.Text = ""
            txtStreetLine2.Text = ""
            txtTitle.Text = ""
            txtZipCode.Text = ""

        End If
        ' Assigning Text above fires TextChanged and sets the flag, so it is reset here; without
        ' this line, merely loading the form would trigger the "Save changes?" prompt on close.
        mHasEdits = False
    End Sub

    ''' <summary>
    ''' The Handles clause binds txtEmail again on top of the AddHandler in the constructor; because
    ''' this handler only sets the flag, running it more than once for one change has no further
    ''' effect.
    ''' </summary>
    Private Sub General_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        mHasEdits = True
    End Sub


    ''' <summary>
    ''' Shows the wait cursor around the save and reports failure with a message box; the form stays
    ''' open either way.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Cursor = Cursors.WaitCursor

        If Not SaveSubmittalSettings() Then
            MsgBox("Unable to save the settings.", MsgBoxStyle.Exclamation, "Submitter Data")
        End If

        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Writes all fourteen boxes to per-site items and returns True only if each one reads back
    ''' with exactly the text that was saved.
    ''' </summary>
    Private Function SaveSubmittalSettings() As Boolean

        Dim status As Boolean = True
        ' Bails out before any write if either wrapper is missing or the DI setup is not OK, so
        ' callers see the same failure message as for a failed write.
        If mLUWrapper Is Nothing OrElse mDIWrapper Is Nothing OrElse Not mDIWrapper.SetupIsOK Then Return False

        Dim LTSItemName As String = ""
        Dim itemwork As LTSItemRecord = Nothing
        Dim siteid As String

        ' Every item below is read and saved under this one site ID, so all fourteen values belong
        ' to whichever site is selected when Save runs.
        siteid = mDIWrapper.SelectedDahs_SiteID
        'city
        LTSItemName = "PaDEP:City"
        ' Each field follows the same four steps: fetch the existing item, create a new record if
        ' none exists, set its value and save it, then fetch it again to verify.
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        ' A new record gets the name, description and site ID; an existing record keeps its stored
        ' description, so the "Required" wording only applies when the item is first created.
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter City Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtCity.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        ' Re-reading after SaveItem confirms the store really holds the value; for example, if the
        ' store returned "Pittsburgh " for a box holding "Pittsburgh", the comparison fails and
        ' status becomes False.
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        ' A failed check only clears status; the loop of fields carries on, so a failure on City
        ' still lets the remaining thirteen values be written.
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtCity.Text) Then status = False

        'company name
        LTSItemName = "PaDEP:CompanyName"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter CompanyName Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtCompanyName.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        ' Same verify step as for City; the string comparison is exact, so any change in the
        ' stored text counts as a failure.
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtCompanyName.Text) Then status = False

        'email
        LTSItemName = "PaDEP:Email"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter Email"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtEmail.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtEmail.Text) Then status = False

        'faxnumber
        LTSItemName = "PaDEP:FaxNumber"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter FaxNumber"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtFaxNumber.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtFaxNumber.Text) Then status = False

        'firstname
        LTSItemName = "PaDEP:FirstName"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter FirstName Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtFirstName.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtFirstName.Text) Then status = False
        'lastname
        LTSItemName = "PaDEP:LastName"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter LastName Required"
            itemwork.siteid = siteid
        End If
        itemwork.ItemValue = txtLastName.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtLastName.Text) Then status = False
        'middleinitial
        LTSItemName = "PaDEP:MiddleInitial"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter MiddleInitial"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtMiddleInitial.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtMiddleInitial.Text) Then status = False
        'phonenumber
        LTSItemName = "PaDEP:PhoneNumber"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter PhoneNumber Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtPhoneNumber.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtPhoneNumber.Text) Then status = False
        'salutation
        LTSItemName = "PaDEP:Salutation"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter Salutation Required"
            itemwork.siteid = siteid
        End If
        itemwork.ItemValue = txtSalutation.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtSalutation.Text) Then status = False
        'state
        LTSItemName = "PaDEP:StateCode"
        ' The box is named txtState but the item is "PaDEP:StateCode", matching the key read in
        ' SetTexts.
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter StateCode Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtState.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtState.Text) Then status = False
        'streetline1
        LTSItemName = "PaDEP:StreetLine1"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter StreetLine1 Required"
            itemwork.siteid = siteid
        End If
        itemwork.ItemValue = txtStreetLine1.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtStreetLine1.Text) Then status = False
        'streetline2
        LTSItemName = "PaDEP:StreetLine2"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter StreetLine2"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtStreetLine2.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtStreetLine2.Text) Then status = False
        'title
        LTSItemName = "PaDEP:Title"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter Title"
            itemwork.siteid = siteid
        End If
        itemwork.ItemValue = txtTitle.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtTitle.Text) Then status = False
        'zipcode
        LTSItemName = "PaDEP:ZipCode"
        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        If (itemwork Is Nothing) Then
            itemwork = New LTSItemRecord
            itemwork.ItemName = LTSItemName
            itemwork.ItemDescription = "Submitter ZipCode Required"
            itemwork.SiteID = siteid
        End If
        itemwork.ItemValue = txtZipCode.Text
        mLUWrapper.SaveItem(siteid, itemwork, True)

        itemwork = mLUWrapper.GetSingleItem(siteid, LTSItemName, False, "")
        ' Last verification; after this, status is False if any of the fourteen fields was missing
        ' or different on read-back.
        If (itemwork Is Nothing) OrElse (itemwork.ItemValue <> txtZipCode.Text) Then status = False
        itemwork = Nothing
        ' The flag is cleared even when status is False, so after a failed save, closing the form
        ' does not prompt again unless the user edits a box.
        mHasEdits = False
        SaveSubmittalSettings = status

    End Function

    ''' <summary>
    ''' Prompts only when there are unsaved edits and the user is the one closing; other close
    ''' reasons, such as the application shutting down, close without saving.
    ''' </summary>
    Private Sub frmSubmitterSettings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If Not mHasEdits Then Return
        If e.CloseReason = CloseReason.UserClosing Then
            Select Case MsgBox("Save changes?", MsgBoxStyle.YesNoCancel, "Submitter Data")
                Case MsgBoxResult.Cancel
                    ' Cancel keeps the form open with the edits and the dirty flag intact.
                    e.Cancel = True
                Case MsgBoxResult.Yes
                    Cursor = Cursors.WaitCursor

                    ' Choosing Yes saves and then lets the close go ahead even if the save failed;
                    ' the user sees the failure message but the form still closes. Choosing No
                    ' falls through and closes without saving.
                    If Not SaveSubmittalSettings() Then
                        MsgBox("Unable to save the settings.", MsgBoxStyle.Exclamation, "Submitter Data")
                    End If

                    Cursor = Cursors.Default

            End Select

        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Close from code reports CloseReason.UserClosing, so this button goes through the same
        ' "Save changes?" prompt as the window's close box.
        Me.Close()
    End Sub
End Class
