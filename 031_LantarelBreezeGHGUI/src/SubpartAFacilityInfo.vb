' Binds a facility-site record to text boxes and a Yes/No radio pair, and keeps a panel of
' parent-company row controls in step with the record's parent-company list. Setup stores the
' record and fills the controls from it. Save writes the control values back into that same record
' and then has each row control save its own data. Adding a row with no data appends a new entry
' to the list, and deleting a row closes the gap in the panel's row indices and removes that row's
' entry. Setup must run first: until then Save returns False and adding a row fails with a
' reported error.
Imports Lantarel.Common.General
Imports Lantarel.BreezeGHG.XmlEggrt

Public Class SubpartAFacilityInfo
    Implements ISave

#Region "Private Properties"
    ''' <summary>
    ''' The one record shared by loading, saving, adding and removing rows; only Setup assigns it,
    ''' and all edits are written straight into it.
    ''' </summary>
    Private mFSID As FacilitySiteInfoDetails

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Initialize the control.
    ''' </summary>
    ''' <param name="fsid">FacilitySiteInfoDetails class from the XmlEGGRT routine.</param>
    ''' <returns>True/False if successful.</returns>
    Public Function Setup(ByVal fsid As FacilitySiteInfoDetails) As Boolean
        ' Stored before loading because LoadDataIntoControls and the row routines read it from the
        ' field.
        mFSID = fsid

        Return LoadDataIntoControls()
    End Function

    ''' <summary>
    ''' Load data into all the controls.
    ''' </summary>
    ''' <returns>True/False if successful.</returns>
    Private Function LoadDataIntoControls() As Boolean
        Dim parentCompanyData As ParentCompanyDataType

        Try
            FacilityIDTextbox.Text = mFSID.FacilitySiteDetails.FacilitySite.FacilitySiteIdentifier
            FacilityNameTextbox.Text = mFSID.FacilitySiteDetails.FacilitySite.FacilitySiteName
            ' Any indicator value other than No selects the Yes button, so one of the pair is
            ' always checked after loading.
            If mFSID.FacilitySiteDetails.PlantCodeIndicator.Value = IndicatorDataType.No Then
                PlantCodeRadioButtonNo.Checked = True
            Else
                PlantCodeRadioButtonYes.Checked = True
            End If
            FacilityAddressStreetTextbox.Text = mFSID.FacilitySiteDetails.LocationAddress.LocationAddressText
            FacilityAddressStreet2Textbox.Text = mFSID.FacilitySiteDetails.LocationAddress.SupplementalLocationText
            FacilityAddressCityTextbox.Text = mFSID.FacilitySiteDetails.LocationAddress.LocalityName
            FacilityAddressStateTextbox.Text = mFSID.FacilitySiteDetails.LocationAddress.StateIdentity.StateCode
            FacilityAddressPostalCodeTextbox.Text = mFSID.FacilitySiteDetails.LocationAddress.AddressPostalCode.Value
            PrimaryNAICSTextbox.Text = mFSID.FacilitySiteDetails.PrimaryNAICSCode
            SecondaryNAICSTextbox.Text = mFSID.FacilitySiteDetails.SecondPrimaryNAICSCode

            'Load Parent Companies
            RemoveAllRows()

            ' Existing entries are passed in as they are, so AddParentCompanyRow does not append
            ' them to the list a second time; only a Nothing argument creates an entry.
            For Each parentCompanyData In mFSID.FacilitySiteDetails.ParentCompanyDetails
                AddParentCompanyRow(parentCompanyData)
            Next

            Return True

        Catch ex As Exception
            ' Any exception, such as a missing nested member, is reported under code -0016 and
            ' makes Setup return False; controls filled before the failure keep their new values.
            MessageRaising.RaiseMessage(SeverityLevel.Errors, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0016", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

    End Function

    Public Function Save() As Boolean Implements ISave.Save
        ' Save before Setup leaves everything untouched and reports failure.
        If mFSID Is Nothing Then
            Return False
        End If

        Try

            With mFSID
                .FacilitySiteDetails.FacilitySite.FacilitySiteIdentifier = FacilityIDTextbox.Text
                .FacilitySiteDetails.FacilitySite.FacilitySiteName = FacilityNameTextbox.Text
                ' Mirrors loading: No only when the No button is checked, Yes in every other case.
                If PlantCodeRadioButtonNo.Checked = True Then
                    .FacilitySiteDetails.PlantCodeIndicator.Value = IndicatorDataType.No
                Else
                    .FacilitySiteDetails.PlantCodeIndicator.Value = IndicatorDataType.Yes
                End If

                .FacilitySiteDetails.LocationAddress.LocationAddressText = FacilityAddressStreetTextbox.Text
                .FacilitySiteDetails.LocationAddress.SupplementalLocationText = FacilityAddressStreet2Textbox.Text
                .FacilitySiteDetails.LocationAddress.LocalityName = FacilityAddressCityTextbox.Text
                .FacilitySiteDetails.LocationAddress.StateIdentity.StateCode = FacilityAddressStateTextbox.Text
                .FacilitySiteDetails.LocationAddress.AddressPostalCode.Value = FacilityAddressPostalCodeTextbox.Text
                .FacilitySiteDetails.PrimaryNAICSCode = PrimaryNAICSTextbox.Text
                .FacilitySiteDetails.SecondPrimaryNAICSCode = SecondaryNAICSTextbox.Text
            End With

            'save all parent_company_data
            Dim ctrl As Control
            ' Only ParentCompanyInfo controls are saved; any other control in the panel is
            ' skipped.
            For Each ctrl In ParentCompanyTableLayoutPanel.Controls
                If TypeOf ctrl Is ParentCompanyInfo Then
                    Dim pci As ParentCompanyInfo = DirectCast(ctrl, ParentCompanyInfo)
                    pci.Save()
                End If
            Next

            Return True
        Catch ex As Exception
            ' Uses the same message code as a load failure, so the code alone does not tell the
            ' two apart.
            MessageRaising.RaiseMessage(SeverityLevel.Errors, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0016", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

    End Function

#End Region

#Region "Private Sub/Function"

    ''' <summary>
    ''' Nothing tells AddParentCompanyRow to create an empty entry and append it to the record's
    ''' list.
    ''' </summary>
    Private Sub AddParentCompanyButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddParentCompanyButton.Click
        'add parentCompany
        AddParentCompanyRow(Nothing)
    End Sub

    Private Sub ParentCompanyRow_DeleteButtonClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is the row whose delete button was pressed; AddParentCompanyRow wires this
        ' handler only to ParentCompanyInfo controls, so the cast holds.
        RemoveParentCompanyRow(DirectCast(sender, ParentCompanyInfo))
    End Sub

    Private Function AddParentCompanyRow(ByVal pciData As ParentCompanyDataType) As Boolean
        Dim bRetVal As Boolean = True

        Try
            ' A new empty entry is added to the record at once, so it is saved even if the user
            ' never edits the row.
            If pciData Is Nothing Then
                pciData = New ParentCompanyDataType()
                mFSID.FacilitySiteDetails.ParentCompanyDetails.Add(pciData)
            End If

            Dim pciControl As New ParentCompanyInfo()
            ' A failed row Setup does not stop the row being added, but the And keeps False in the
            ' result.
            bRetVal = bRetVal And pciControl.Setup(pciData)

            Me.ParentCompanyTableLayoutPanel.Controls.Add(pciControl)

            ' Matching the title header's width keeps the row's fields under their column titles.
            pciControl.Width = Me.ParentCompanyTitles.Width
            pciControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

            ' The first control reuses row 0, which RemoveAllRows leaves as the single row. Each
            ' later control adds a row and takes the last index. With only row controls present, a
            ' third add sees a count of 3, raises RowCount from 2 to 3 and places the row at index
            ' 2.
            If Me.ParentCompanyTableLayoutPanel.Controls.Count = 1 Then
                Me.ParentCompanyTableLayoutPanel.SetRow(pciControl, 0)
                Me.ParentCompanyTableLayoutPanel.SetColumn(pciControl, 0)
            ElseIf Me.ParentCompanyTableLayoutPanel.Controls.Count > 1 Then
                Me.ParentCompanyTableLayoutPanel.RowCount += 1
                Me.ParentCompanyTableLayoutPanel.SetRow(pciControl, Me.ParentCompanyTableLayoutPanel.RowCount - 1)
                Me.ParentCompanyTableLayoutPanel.SetColumn(pciControl, 0)
            End If

            AddHandler pciControl.DeleteButtonClicked, AddressOf ParentCompanyRow_DeleteButtonClicked

        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Errors, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0112", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return bRetVal
    End Function


    Private Function RemoveParentCompanyRow(ByVal pciControl As ParentCompanyInfo) As Boolean
        Dim bRetVal As Boolean = True
        If pciControl Is Nothing Then
            Return True
        End If

        Try
            pciControl.Visible = False  'Don't know why we have to this, but it seems to work.

            'Get the row index for the row we are deleting.
            Dim selectedRowIndex As Integer = Me.ParentCompanyTableLayoutPanel.GetRow(pciControl)

            Me.ParentCompanyTableLayoutPanel.Controls.Remove(pciControl)
            ' Detached so the removed control no longer calls back into this form.
            RemoveHandler pciControl.DeleteButtonClicked, AddressOf ParentCompanyRow_DeleteButtonClicked

            ' With one row left, RowCount stays at 1, the same baseline RemoveAllRows sets, so the
            ' next add reuses row 0.
            If Me.ParentCompanyTableLayoutPanel.RowCount > 1 Then
                'If this has an index less than the last row, need to move all remaining rows up.
                If selectedRowIndex < Me.ParentCompanyTableLayoutPanel.RowCount - 1 Then
                    Dim ctrl As Control
                    For Each ctrl In Me.ParentCompanyTableLayoutPanel.Controls
                        If TypeOf ctrl Is ParentCompanyInfo Then
                            Dim currentRowIndex = Me.ParentCompanyTableLayoutPanel.GetRow(ctrl)
                            ' Rows below the deleted one shift up by one. Example: rows 0, 1 and 2
                            ' with row 1 deleted; row 2 moves to 1 and RowCount drops from 3 to 2.
                            If (currentRowIndex > selectedRowIndex) Then
                                Me.ParentCompanyTableLayoutPanel.SetRow(ctrl, currentRowIndex - 1)
                            End If
                        End If
                    Next
                End If

                Me.ParentCompanyTableLayoutPanel.RowCount -= 1
            End If

            ' The entry is removed from the record as well, so Save no longer writes it.
            If Not pciControl.ParentCompanyData Is Nothing Then
                mFSID.FacilitySiteDetails.ParentCompanyDetails.Remove(pciControl.ParentCompanyData)
            End If

        Catch ex As Exception
            ' Failures here are reported under code -0113 and return False, possibly after the
            ' control has already left the panel.
            MessageRaising.RaiseMessage(SeverityLevel.Errors, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0113", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return bRetVal

    End Function

#End Region

#Region " Row Maintenance "
    Public Sub RemoveAllRows()
        ' Controls are gathered first because removing them inside the first loop would change the
        ' collection being enumerated.
        Dim lstRemove As New List(Of Control)
        Dim ctrl As Control
        For Each ctrl In Me.ParentCompanyTableLayoutPanel.Controls
            If TypeOf ctrl Is ParentCompanyInfo Then
                lstRemove.Add(ctrl)
            End If
        Next

        For Each ctrl In lstRemove
            If TypeOf ctrl Is ParentCompanyInfo Then
                Me.ParentCompanyTableLayoutPanel.Controls.Remove(ctrl)
                ctrl.Visible = False
                ' Only the controls are removed; the record's parent-company list is untouched,
                ' which lets LoadDataIntoControls rebuild the rows from it.
                ctrl.Dispose()
            End If
        Next
        ' Resetting to one row means the next AddParentCompanyRow places its control at row 0.
        Me.ParentCompanyTableLayoutPanel.RowCount = 1
    End Sub
#End Region

    Private Sub SubpartAFacilityInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The header control above the rows displays its column titles.
        Me.ParentCompanyTitles.ShowTitles = True
    End Sub

End Class
