' Dialog that lists imported linearity QA records in a combo box and collects one free-text
' comment per record. Setup imports the records for the given PIDs and time window and adds one
' combo item for each test time found under each PID and QA date. Selecting an item loads its
' comment into the text box, and validating the text box writes the text back to the selected
' item. GetComments then gathers the stored comments keyed by PID and test time. When the form is
' shown modeless, a user close only hides it, so the comments are still there when they are read.
Imports Lantarel.Common.CedarAxBridge

Public Class frmLinearityComments

    ''' <summary>
    ''' Combo entry for one linearity record. mComment holds that record's edited comment and starts
    ''' empty. ToString supplies the text the combo box shows.
    ''' </summary>
    Private Class LinearityComboItem
        Friend mPID As Integer
        Friend mTestTime As Date

        Friend mDesc As String
        Friend mQAData As QARecordWrapper
        Friend mComment As String

        Friend Sub New(ByVal pid As Integer, ByVal testTime As Date, ByVal desc As String, _
                       ByVal qa As QARecordWrapper)
            mPID = pid
            mTestTime = testTime
            mDesc = desc
            mQAData = qa
            mComment = ""
        End Sub

        Public Overrides Function ToString() As String
            ' Shows the PID description with the test time to the minute, so entries for one PID
            ' are told apart by their times.
            Return mDesc & " (" & mTestTime.ToString("yyyy-MM-dd HH:mm") & ")"
        End Function
    End Class

    Public Function Setup(ByVal di As DIWrapper, ByVal linPIDs As Dictionary(Of Integer, String), _
                          ByVal retrieveStart As DateTime, ByVal retrieveEnd As DateTime) As Boolean
        Dim linsOK As Boolean = True

        Dim linearities As Dictionary(Of Integer, Dictionary(Of DateTime, SortedList(Of DateTime, QARecordWrapper))) = Nothing

        cboLinearities.Items.Clear()

        ' Without a usable source or PID list nothing is imported, so linearities stays Nothing
        ' and the later branch returns False.
        If di Is Nothing OrElse Not di.SetupIsOK OrElse linPIDs Is Nothing Then
            cboLinearities.Enabled = False
            txtComments.Enabled = False
        Else
            cboLinearities.Enabled = True
            txtComments.Enabled = True
            Dim linPIDList As New List(Of Integer)
            For Each pid As Integer In linPIDs.Keys
                linPIDList.Add(pid)
            Next
            ' Only the PID keys are passed to the import. The descriptions in linPIDs are used
            ' afterwards as the item text.
            linearities = DataImport.Import_Linearities(linPIDList, di, retrieveStart, retrieveEnd, Nothing)
            linPIDList = Nothing
        End If

        If Not linearities Is Nothing AndAlso linearities.Count > 0 Then
            For Each pid As Integer In linearities.Keys
                For Each qaDate As Date In linearities(pid).Keys
                    For Each testTime As Date In linearities(pid)(qaDate).Keys
                        Dim qa As QARecordWrapper = linearities(pid)(qaDate)(testTime)
                        ' Items are timed by the inner test time, not the outer QA date. Every
                        ' imported pid must be a key of linPIDs.
                        Dim comboItem As New LinearityComboItem(pid, testTime, linPIDs(pid), qa)
                        cboLinearities.Items.Add(comboItem)
                    Next
                Next
            Next
            ' Selecting the first item raises SelectedIndexChanged, which loads that item's empty
            ' comment into the text box.
            cboLinearities.SelectedIndex = 0
            cboLinearities.Enabled = True
            txtComments.Enabled = True
        Else
            ' An empty import result also returns False and disables both controls, even when the
            ' source itself was usable.
            linsOK = False
            cboLinearities.Enabled = False
            txtComments.Enabled = False
        End If

        Return (linsOK)
    End Function

    Public Sub ClearComments()
        cboLinearities.Items.Clear()
        txtComments.Text = ""
    End Sub

    Public Function GetComments() As Dictionary(Of Integer, Dictionary(Of Date, String))
        Dim pidComments As New Dictionary(Of Integer, Dictionary(Of Date, String))

        For Each item As Object In cboLinearities.Items
            Dim qaCboItem As LinearityComboItem = TryCast(item, LinearityComboItem)
            If Not qaCboItem Is Nothing Then
                If Not pidComments.ContainsKey(qaCboItem.mPID) Then
                    pidComments.Add(qaCboItem.mPID, New Dictionary(Of Date, String))
                End If
                ' If two records of one PID share a test time, for example under different QA
                ' dates, only the first item's comment is kept.
                If Not pidComments(qaCboItem.mPID).ContainsKey(qaCboItem.mTestTime) Then
                    pidComments(qaCboItem.mPID).Add(qaCboItem.mTestTime, qaCboItem.mComment)
                End If
            End If
        Next

        Return pidComments
    End Function

    Private Sub cboLinearities_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLinearities.SelectedIndexChanged
        Dim qaCboItem As LinearityComboItem = TryCast(cboLinearities.SelectedItem, LinearityComboItem)
        If qaCboItem Is Nothing Then
            txtComments.Text = ""
        Else
            txtComments.Text = qaCboItem.mComment
        End If
    End Sub

    Private Sub txtComments_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtComments.Validated
        Dim qaCboItem As LinearityComboItem = TryCast(cboLinearities.SelectedItem, LinearityComboItem)
        If qaCboItem Is Nothing Then
            'nothing selected
        Else
            ' Comments reach the items only through this handler, so text is stored against
            ' whichever item is selected when validation runs.
            qaCboItem.mComment = txtComments.Text
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' The handler is called directly so that text still in the text box is stored in the
        ' selected item before the dialog result is set.
        txtComments_Validated(Me, New System.EventArgs)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub frmLinearityComments_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close of the form shown modeless only hides it, keeping its entries and comments
        ' for GetComments; closing the dialog (ShowDialog) hides it anyway. Other close reasons
        ' proceed.
        If (e.CloseReason = CloseReason.UserClosing) AndAlso Not Me.Modal Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
