Friend Class ctrlParameterPerfomance

    ''' <summary>
    ''' The unit's downtime and exceedence occurrence parameters; Nothing when the unit has none.
    ''' </summary>
    Public Property DowntimePID As Integer?
    Public Property ExceedencePID As Integer?

    Public Sub SetReportSheets(shts As List(Of String))
        FillSheetList(Me.cmbReportSheet, shts)
    End Sub
    Public Sub SetAttachementSheets(shts As List(Of String))
        FillSheetList(Me.cmbAttachmentSheet, shts)
    End Sub
    Private Sub FillSheetList(cmb As ComboBox, shts As List(Of String))
        cmb.Items.Clear()
        If Not shts Is Nothing AndAlso shts.Count > 0 Then
            For Each itm As String In shts
                If Not String.IsNullOrEmpty(itm) Then cmb.Items.Add(itm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Both read the combo text, so a typed name not in the list is returned as typed.
    ''' </summary>
    Public Property ReportSheet As String
        Get
            Return Me.cmbReportSheet.Text
        End Get
        Set(value As String)
            Me.cmbReportSheet.Text = value
        End Set
    End Property
    Public Property AttachmentSheet As String
        Get
            Return Me.cmbAttachmentSheet.Text
        End Get
        Set(value As String)
            Me.cmbAttachmentSheet.Text = value
        End Set
    End Property
End Class
