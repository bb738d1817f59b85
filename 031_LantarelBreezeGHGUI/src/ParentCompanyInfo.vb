' Edits one parent company record. Setup stores the record and copies its legal name, street,
' city, state, zip and ownership percentage into the controls, and Save writes the controls back
' into that same stored object. The state combobox is filled once from the StateTerritoryList
' enum, on Load or earlier if Setup needs to select a state first. ShowTitles switches between a
' header row of title labels and the editing row. Exceptions in loading or saving are reported
' through MessageRaising and give a False result.
Imports System.ComponentModel
Imports Lantarel.Common.General

Public Class ParentCompanyInfo
    Implements ISave

    ''' <summary>
    ''' Save assigns into this same object rather than building a new one. While it is Nothing, both
    ''' Setup and Save return False.
    ''' </summary>
    Private mParentCompanyData As Lantarel.BreezeGHG.XmlEggrt.ParentCompanyDataType


#Region " Events "

    Public Event DeleteButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        ' Passes Me rather than the button as sender, so the handler receives this control.
        RaiseEvent DeleteButtonClicked(Me, e)
    End Sub

#End Region


#Region " Form Events "

    Private Sub ParentCompanyInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateAddressStateCombobox()
    End Sub

#End Region

#Region " Properties "

    Public Property ShowTitles() As Boolean
        Get
            Return ParentCompanyTitleLabel.Visible
        End Get
        Set(ByVal value As Boolean)
            'set correct height
            If value Then
                ' 25 fits only the one row of title labels, while 88 fits the editing fields.
                Me.Height = 25
            Else
                Me.Height = 88
            End If

            'only 1 column with titles
            ParentCompanyTitleLabel.Visible = value
            ' Each title label and the fields it heads always get opposite visibility, so only one
            ' of the two rows shows.
            ParentCompanyTextbox.Visible = Not value

            AddressTitleLabel.Visible = value
            AddressStreetLabel.Visible = Not value
            AddressStreetTextbox.Visible = Not value
            AddressCityLabel.Visible = Not value
            AddressCityTextbox.Visible = Not value
            AddressStateLabel.Visible = Not value
            AddressStateCombobox.Visible = Not value
            AddressZipLabel.Visible = Not value
            AddressZipTextbox.Visible = Not value

            OwnershipTitleLabel.Visible = value
            OwnershipTextbox.Visible = Not value

            DeleteButton.Visible = Not value
        End Set
    End Property

    Public ReadOnly Property ParentCompanyData() As Lantarel.BreezeGHG.XmlEggrt.ParentCompanyDataType
        Get
            Return mParentCompanyData
        End Get
    End Property


#End Region


#Region " Public Methods "

    Public Function Setup(ByVal parentCompanyData As Lantarel.BreezeGHG.XmlEggrt.ParentCompanyDataType) As Boolean
        mParentCompanyData = parentCompanyData
        Return LoadDataIntoControls(False)
    End Function

    Private Function LoadDataIntoControls(ByVal lockoutSaveOperation As Boolean) As Boolean

        Try
            If mParentCompanyData Is Nothing Then
                Return False
            End If

            ParentCompanyTextbox.Text = mParentCompanyData.ParentCompanyLegalName.Value
            AddressStreetTextbox.Text = mParentCompanyData.StreetAddress.Value
            AddressCityTextbox.Text = mParentCompanyData.City.Value
            ' Setup can run before Load, so this call may be the one that first fills the
            ' combobox.
            SelectStateInCombobox(mParentCompanyData.State.Value)
            AddressZipTextbox.Text = mParentCompanyData.Zip.Value
            OwnershipTextbox.Text = mParentCompanyData.PercentOwnershipInterest.Value

        Catch ex As Exception
            ' The suffix -0074 marks load errors, and Save uses -0075.
            MessageRaising.RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name + "-0074", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
        Return True
    End Function

    Public Function Save() As Boolean Implements ISave.Save
        Dim success As Boolean = True

        Try
            If mParentCompanyData Is Nothing Then
                Return False
            End If

            If Not String.IsNullOrEmpty(ParentCompanyTextbox.Text) Then
                ' The upper-cased name is written back into the textbox as well, so what is shown
                ' matches what is stored. For example, a lowercase name becomes all capitals.
                ParentCompanyTextbox.Text = ParentCompanyTextbox.Text.ToUpper()
            End If
            mParentCompanyData.ParentCompanyLegalName.Value = ParentCompanyTextbox.Text
            mParentCompanyData.StreetAddress.Value = AddressStreetTextbox.Text
            mParentCompanyData.City.Value = AddressCityTextbox.Text
            If AddressStateCombobox.SelectedItem IsNot Nothing Then
                ' Each item's integer Value is cast back to the enum. With nothing selected, XX is
                ' stored.
                mParentCompanyData.State.Value = CType(CType(AddressStateCombobox.SelectedItem, SimpleComboboxItem).Value, XmlEggrt.StateTerritoryList)
            Else
                mParentCompanyData.State.Value = XmlEggrt.StateTerritoryList.XX
            End If
            mParentCompanyData.Zip.Value = AddressZipTextbox.Text
            mParentCompanyData.PercentOwnershipInterest.Value = OwnershipTextbox.Text
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name + "-0075", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try

        Return success
    End Function

    Private Sub PopulateAddressStateCombobox()
        ' Load can run after Setup has already filled and selected an item, and this return stops
        ' a second set of items from being added.
        If AddressStateCombobox.Items.Count <> 0 Then Return
        For Each s As XmlEggrt.StateTerritoryList In [Enum].GetValues(GetType(XmlEggrt.StateTerritoryList))
            ' Value keeps the enum's integer for matching in SelectStateInCombobox. Description
            ' holds the text from GetXmlEnumValue.
            AddressStateCombobox.Items.Add(New SimpleComboboxItem() With {.Value = CInt(s), .Description = Global.Lantarel.Common.General.Conversion.GetXmlEnumValue(s, True)})
        Next
    End Sub

    ''' <summary>
    ''' iterate thru combobox items to find and select based on state value
    ''' </summary>
    Private Sub SelectStateInCombobox(ByVal s As XmlEggrt.StateTerritoryList)
        If AddressStateCombobox.Items.Count = 0 Then
            PopulateAddressStateCombobox()
        End If
        For i As Integer = 0 To AddressStateCombobox.Items.Count - 1
            Dim ci As SimpleComboboxItem = CType(AddressStateCombobox.Items(i), SimpleComboboxItem)
            ' The search is linear, and the first matching item wins. If nothing matches, the
            ' current selection is left as it was.
            If ci.Value = CInt(s) Then
                AddressStateCombobox.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

#End Region

#Region "Item Class"
    ''' <summary>
    ''' Pairs an enum integer with its text, so the combobox items can be mapped back to
    ''' StateTerritoryList values.
    ''' </summary>
    Public Class SimpleComboboxItem
        Public Property Value As Integer

        Public Property Description As String
    End Class

#End Region
End Class
