Namespace Lantarel.Breeze.UI.Editors.QA
''' <summary>
''' Asks the user to pick one item from a drop-down list (a system, a test). The caller sets the
''' caption and lblItem's text, fills the list with AddComboItems and reads GetSelectionObject
''' after ShowDialog returns OK.
''' </summary>
Public Class frmSelectOneItem
    Inherits Form

    Friend WithEvents lblItem As Label
    Friend WithEvents cboItem As ComboBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    ''' <summary>
    ''' One list entry: the text shown and the object handed back when it is chosen.
    ''' </summary>
    Public Class ComboElement
        Public ReadOnly Text As String
        Public ReadOnly Item As Object

        Public Sub New(ByVal text As String, ByVal item As Object)
            Me.Text = text
            Me.Item = item
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Sub New()
        lblItem = New Label With {.AutoSize = True, .Location = New Point(12, 15), .Text = "Item:"}
        cboItem = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 12),
                                     .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right}
        btnOK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        btnCancel = New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Me.ClientSize = New Size(260, 80)
        cboItem.Width = Me.ClientSize.Width - 102
        btnOK.Location = New Point(Me.ClientSize.Width - 168, 45)
        btnCancel.Location = New Point(Me.ClientSize.Width - 87, 45)
        Me.Controls.AddRange(New Control() {lblItem, cboItem, btnOK, btnCancel})
        Me.AcceptButton = btnOK : Me.CancelButton = btnCancel
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Fills the list in the given order and selects the first entry.
    ''' </summary>
    Public Sub AddComboItems(ByVal items As List(Of ComboElement))
        cboItem.Items.Clear()
        For Each element As ComboElement In items
            cboItem.Items.Add(element)
        Next
        If cboItem.Items.Count > 0 Then cboItem.SelectedIndex = 0
        btnOK.Enabled = cboItem.Items.Count > 0
    End Sub

    ''' <summary>
    ''' The object of the chosen entry, or Nothing when none is chosen.
    ''' </summary>
    Public Function GetSelectionObject() As Object
        Dim element As ComboElement = TryCast(cboItem.SelectedItem, ComboElement)
        If element Is Nothing Then Return Nothing
        Return element.Item
    End Function
End Class
End Namespace
