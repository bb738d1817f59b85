' Lets the user choose an approval ID, a month and a year for a report, and raises
' SelectionChanged whenever any of the three changes. All three combo boxes start disabled and are
' enabled only when SetApprovalIDs receives at least one ID. SelectedApprovalID and
' SelectedReportTime turn the current combo text back into values and yield Nothing when it cannot
' be parsed.
Imports System.ComponentModel

Public Class ReportSelection

    Public Event SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cmbApproval.Items.Clear()
        cmbMonth.Items.Clear()
        cmbYear.Items.Clear()

        Dim defaultDate As Date = Date.Now
        ' The default is the previous month, so a form opened in January selects December of the
        ' previous year.
        defaultDate = defaultDate.AddMonths(-1)

        For M As Integer = 1 To 12
            ' The year only makes the date valid; each entry is the month name in the current
            ' culture.
            cmbMonth.Items.Add(String.Format("{0:MMMM}", New Date(defaultDate.Year, M, 1)))
        Next
        ' Index 0 is January, so month 12 maps to index 11.
        cmbMonth.SelectedIndex = defaultDate.Month - 1
        ' Lists the default year and the two years before it, newest first, so index 0 is the
        ' default year.
        For Y As Integer = 0 To -2 Step -1
            cmbYear.Items.Add(String.Format("{0:0000}", defaultDate.Year + Y))
        Next
        cmbYear.SelectedIndex = 0

        ' The combo boxes stay disabled until SetApprovalIDs supplies IDs.
        cmbApproval.Enabled = False
        cmbMonth.Enabled = False
        cmbYear.Enabled = False
    End Sub

    ''' <summary>
    ''' Add the specified approval IDs to the combo box
    ''' </summary>
    ''' <param name="appIDs"></param>
    ''' <remarks></remarks>
    Public Sub SetApprovalIDs(ByVal appIDs As List(Of Integer))
        cmbApproval.Items.Clear()
        If appIDs Is Nothing OrElse appIDs.Count = 0 Then
            cmbYear.Enabled = False
            cmbMonth.Enabled = False
            ' A single placeholder item keeps the SelectedIndex assignment below in range.
            cmbApproval.Items.Add("")
            cmbApproval.Enabled = False
        Else
            For Each K As Integer In appIDs
                ' IDs are zero-padded to eight digits, so 1234 shows as 00001234, and
                ' SelectedApprovalID parses it back to 1234.
                cmbApproval.Items.Add(String.Format("{0:00000000}", K))
            Next
            cmbApproval.Enabled = True
            cmbMonth.Enabled = True
            cmbYear.Enabled = True
        End If
        cmbApproval.SelectedIndex = 0
    End Sub

    Public Function SelectedApprovalID() As Integer?
        SelectedApprovalID = Nothing
        ' CInt would throw on non-numeric text; the IsNumeric check turns that case into Nothing.
        If IsNumeric(cmbApproval.Text) Then
            SelectedApprovalID = CInt(cmbApproval.Text)
        End If
    End Function

    Public Function SelectedReportTime() As Date?
        SelectedReportTime = Nothing
        Try
            If IsNumeric(cmbYear.Text) Then
                ' Month index 0 to 11 maps to month 1 to 12. A year outside 1 to 9999, or no month
                ' selected (index -1, giving month 0), makes the Date constructor throw, and the
                ' Catch turns that into Nothing.
                SelectedReportTime = New Date(CInt(cmbYear.Text), cmbMonth.SelectedIndex + 1, 1)
            End If
        Catch ex As Exception
            SelectedReportTime = Nothing
        End Try
    End Function

    Private Sub cmbYear_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbYear.Validating
        ' Cancelling keeps focus on the year box until it holds a usable year.
        If Not SelectedReportTime.HasValue Then
            MsgBox(String.Format("{0} is not a valid year.", cmbYear.Text))
            e.Cancel = True
        End If
    End Sub

    Private Sub cmbApproval_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbApproval.SelectedIndexChanged
        RaiseEvent SelectionChanged(Me, New EventArgs())
    End Sub

    Private Sub cmbMonth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMonth.SelectedIndexChanged
        RaiseEvent SelectionChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' The year box uses TextChanged, so each typed character raises SelectionChanged before
    ''' validation runs. Listeners may meanwhile get Nothing from SelectedReportTime.
    ''' </summary>
    Private Sub cmbYear_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbYear.TextChanged
        RaiseEvent SelectionChanged(Me, New EventArgs())
    End Sub
End Class
