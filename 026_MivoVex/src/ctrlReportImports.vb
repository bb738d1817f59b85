''' <summary>
''' Presents configured reports in a checked list and attachment sheet names in a combo box. The
''' SetDisplayedReportList overloads fill the list and fall back to one "No Reports Found" entry
''' with ID 0. GetCheckedReportIDs later reads the checked entries back as report IDs.
''' SetAttachmentSheetList fills the combo box, and AttachmentSheet reads or sets its text.
''' </summary>
Friend Class ctrlReportImports

    Public Function GetCheckedReportIDs() As List(Of Integer)
        Dim rtn As New List(Of Integer)

        Dim itms As System.Windows.Forms.CheckedListBox.CheckedItemCollection
        itms = Me.CheckedListBox1.CheckedItems
        ' Only items that cast to ConfiguredReportItem count, and each ReportID is added once, in
        ' check order.
        If Not itms Is Nothing AndAlso itms.Count > 0 Then
            For Each oitm As Object In itms
                Dim rpti As frmMain.ConfiguredReportItem = TryCast(oitm, frmMain.ConfiguredReportItem)
                If Not rpti Is Nothing Then
                    If Not rtn.Contains(rpti.ReportID) Then rtn.Add(rpti.ReportID)
                End If
            Next
        End If

        Return rtn
    End Function
    ''' <summary>
    ''' Each dictionary value becomes that item's initial checked state.
    ''' </summary>
    Public Sub SetDisplayedReportList(rpts As Dictionary(Of frmMain.ConfiguredReportItem, Boolean))
        Me.CheckedListBox1.Items.Clear()
        If Not rpts Is Nothing AndAlso rpts.Count > 0 Then
            For Each itm As frmMain.ConfiguredReportItem In rpts.Keys
                Me.CheckedListBox1.Items.Add(itm, rpts(itm))
            Next
        End If
        If Me.CheckedListBox1.Items.Count = 0 Then
            Me.CheckedListBox1.Items.Add(New frmMain.ConfiguredReportItem("No Reports Found", 0), False)
        End If
    End Sub
    ''' <summary>
    ''' Items added by this overload start unchecked.
    ''' </summary>
    Public Sub SetDisplayedReportList(rpts As List(Of frmMain.ConfiguredReportItem))
        Me.CheckedListBox1.Items.Clear()
        If Not rpts Is Nothing AndAlso rpts.Count > 0 Then
            For Each itm As frmMain.ConfiguredReportItem In rpts
                Me.CheckedListBox1.Items.Add(itm)
            Next
        End If
        If Me.CheckedListBox1.Items.Count = 0 Then
            Me.CheckedListBox1.Items.Add(New frmMain.ConfiguredReportItem("No Reports Found", 0))
        End If
    End Sub
    Public Sub SetAttachmentSheetList(shts As List(Of String))
        Me.ComboBox1.Items.Clear()
        If Not shts Is Nothing AndAlso shts.Count > 0 Then
            For Each itm As String In shts
                ' Null or empty names are skipped, and an empty input leaves the box empty with no
                ' placeholder.
                If Not String.IsNullOrEmpty(itm) Then Me.ComboBox1.Items.Add(itm)
            Next
        End If
    End Sub
    Public Property AttachmentSheet As String
        Get
            Return Me.ComboBox1.Text
        End Get
        Set(value As String)
            Me.ComboBox1.Text = value
        End Set
    End Property
End Class
