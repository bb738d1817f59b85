''' <summary>
''' Workspace pages that show one of the program's HTML texts (My.Resources).
''' </summary>
Public Class ReportYear2012Notice
    Inherits WebBrowser

    Public Sub New()
        ' The page's HTML is loaded once, when the control is constructed.
        Me.DocumentText = My.Resources.ReportingYear2012NoticeHTML
    End Sub

End Class

Public Class ReportYear2013Notice
    Inherits WebBrowser

    Public Sub New()
        Me.DocumentText = My.Resources.ReportingYear2013NoticeHTML
    End Sub

End Class

Public Class SubpartDD
    Inherits WebBrowser

    Public Sub New()
        Me.DocumentText = My.Resources.SubpartDDSummaryHTML
    End Sub

End Class

''' <summary>
''' Window showing one of the 40 CFR 98 tables.
''' </summary>
Public Class Part98TableDisplayForm
    Inherits Form

    ''' <summary>
    ''' One browser is reused, so each Show call replaces the previous table.
    ''' </summary>
    Private ReadOnly mBrowser As New WebBrowser With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Size = New Size(700, 500)
        Me.Controls.Add(mBrowser)
    End Sub

    Public Sub ShowPart98TableA1()
        ShowTable("40 CFR 98 Table A-1", My.Resources.TableA1HTML)
    End Sub

    Public Sub ShowPart98TableC1()
        ShowTable("40 CFR 98 Table C-1", My.Resources.TableC1HTML)
    End Sub

    Public Sub ShowPart98TableC2()
        ShowTable("40 CFR 98 Table C-2", My.Resources.TableC2HTML)
    End Sub

    ''' <summary>
    ''' Only sets the title and content. The caller still has to show the form.
    ''' </summary>
    Private Sub ShowTable(ByVal title As String, ByVal html As String)
        Me.Text = title
        mBrowser.DocumentText = html
    End Sub

End Class
