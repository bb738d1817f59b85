' STAND-IN for the data-acquisition host's COM server "CWrapperDN.StringServerWrapper" (version 4;
' C5WrapperDN.StringServerWrapper inherits it). It answers from Cedar5.INI (see HostComponent): the
' DAHS sections there are the DAHSes this machine knows; GetDahsIDFromUser lists them to choose from.

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Class StringServerWrapper
    Inherits HostComponent

    ''' <summary>
    ''' The host's release numbers, from the INI's [Release] keys Full, Short, SupportFiles and
    ''' MajorMinor; empty when the INI does not give them.
    ''' </summary>
    Private Shared Function Release(ByVal key As String) As String
        For Each section In ReadDahsSections().Values
            If section.ContainsKey("Release" & key) Then Return section("Release" & key)
        Next section
        Return ""
    End Function

    Public Function GetCedarReleaseNumber_Full() As String
        Return Release("Full")
    End Function

    Public Function GetCedarReleaseNumber_Short() As String
        Return Release("Short")
    End Function

    Public Function GetCedarReleaseNumber_SupportFiles() As String
        Return Release("SupportFiles")
    End Function

    Public Function GetCedarReleaseNumber_MajorMinorNumber() As Integer
        Return CInt(Val(Release("MajorMinor")))
    End Function

    ''' <summary>
    ''' The stand-in is never the factory's computer.
    ''' </summary>
    Public Function IsFactoryComputer() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Asks the user for a DAHS: a window lists the DAHS sections (ID, SiteID, description) with
    ''' the default selected, the initial DAHS when it is defined, else the first one. OK (or a
    ''' double-click) gives the one chosen, Cancel the default. False when Cedar5.INI defines none.
    ''' </summary>
    Public Function GetDahsIDFromUser(ByVal initialDahsID As Integer, ByRef userSelectedDahsID As Integer) As Boolean
        Dim sections = ReadDahsSections()
        If sections.Count = 0 Then Return False
        userSelectedDahsID = If(sections.ContainsKey(initialDahsID), initialDahsID, sections.Keys.First())

        Using window As New Form With {.Text = "Select DAHS", .ClientSize = New Size(420, 200), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                       .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen}
            Dim list As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False,
                                           .Location = New Point(8, 8), .Size = New Size(404, 146)}
            list.Columns.Add("DAHS", 50)
            list.Columns.Add("Site ID", 110)
            list.Columns.Add("Description", 220)
            For Each section In sections.Values
                Dim item As ListViewItem = list.Items.Add(section("DahsID"))
                item.SubItems.Add(section("SiteID"))
                item.SubItems.Add(Field(section, "DahsDescription"))
                item.Selected = (CInt(section("DahsID")) = userSelectedDahsID)
            Next section
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(256, 164)}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(337, 164)}
            AddHandler list.DoubleClick, Sub() window.DialogResult = DialogResult.OK
            window.Controls.AddRange(New Control() {list, ok, cancel})
            window.AcceptButton = ok
            window.CancelButton = cancel
            If window.ShowDialog() = DialogResult.OK AndAlso list.SelectedItems.Count = 1 Then
                userSelectedDahsID = CInt(list.SelectedItems(0).Text)
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' A DAHS is remote when its computer is another one than this.
    ''' </summary>
    Friend Shared Function IsRemote(ByVal dahsComputerName As String) As Boolean
        Return dahsComputerName <> "" AndAlso Not {Environment.MachineName, "localhost", "."}.Contains(dahsComputerName, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Version 4: the DAHS's folders and database names.
    ''' </summary>
    Public Function GetPathsForDahsID(ByVal dahsID As Integer, ByRef dahsDesc As String, ByRef cedarDir As String, ByRef cedarSystemDir As String, ByRef configDBName As String, ByRef dataDBName As String, ByRef selectedDahsIsRemote As Boolean, ByRef userDBName As String) As Boolean
        If Not SelectDahs(dahsID) Then Return False
        dahsDesc = Dahs("DahsDescription")
        cedarDir = Folder
        cedarSystemDir = Path.Combine(Folder, "System")
        configDBName = Dahs("ConfigDB")
        dataDBName = Dahs("DataDB")
        userDBName = Dahs("UserDB")
        selectedDahsIsRemote = IsRemote(Dahs("DahsComputerName"))
        Return True
    End Function

    ''' <summary>
    ''' Version 5: the DAHS's folders and connection strings.
    ''' </summary>
    Public Function GetPathsForDahsID(ByVal dahsID As Integer, ByRef dahsDesc As String, ByRef cedarDir As String, ByRef cedarSystemDir As String, ByRef alarmConnection As String, ByRef configConnection As String, ByRef dataConnection As String, ByRef datashorttermConnection As String, ByRef realtimeConnection As String) As Boolean
        If Not SelectDahs(dahsID) Then Return False
        dahsDesc = Dahs("DahsDescription")
        cedarDir = Folder
        cedarSystemDir = Path.Combine(Folder, "System")
        alarmConnection = Dahs("SQLAlarms")
        configConnection = Dahs("SQLConfig")
        dataConnection = Dahs("SQLData")
        datashorttermConnection = Dahs("SQLDataShortTerm")
        realtimeConnection = Dahs("SQLRealtime")
        Return True
    End Function
End Class
