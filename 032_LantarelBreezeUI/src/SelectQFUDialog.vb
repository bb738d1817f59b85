Imports Lantarel.Breeze.General
Imports ComboElement = Lantarel.Breeze.UI.Editors.QA.frmSelectOneItem.ComboElement

Namespace Lantarel.Breeze.UI
''' <summary>
''' Asks for the quarter, facility and unit to work on, from the facilities and units of the
''' facility configuration file (the FacilityFile setting). OK gives SelectedQFU, Cancel leaves it
''' Nothing, and "Edit List..." closes with Retry so the caller can open the list for editing.
''' </summary>
Public Class SelectQFUDialog
    Inherits Form

    ''' <summary>
    ''' Read once in the constructor. Its facilities fill cboFacility, and each facility's units
    ''' fill cboUnit.
    ''' </summary>
    Private ReadOnly mConfig As New BreezeConfigWrapper
    ''' <summary>
    ''' Stays Nothing unless btnOK_Click finds DAHS info. Cancel, Retry and a failed lookup all
    ''' leave it Nothing.
    ''' </summary>
    Private mSelectedQFU As UserQFU

    ''' <summary>
    ''' WithEvents lets a facility change refill the unit list and a unit change switch OK on or
    ''' off.
    ''' </summary>
    Private WithEvents cboFacility As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 12), .Width = 260}
    Private WithEvents cboUnit As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 42), .Width = 120}
    ''' <summary>
    ''' This range also decides when SetQFU falls back to the previous quarter.
    ''' </summary>
    Private ReadOnly nudYear As New NumericUpDown With {.Minimum = 2000, .Maximum = 2099, .Location = New Point(90, 72), .Width = 70}
    ''' <summary>
    ''' Items are 1 to 4, so the selected index is always the quarter number minus 1.
    ''' </summary>
    Private ReadOnly cboQuarter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(170, 72), .Width = 40}
    ''' <summary>
    ''' OK has no DialogResult of its own. The Click handler sets it only after the DAHS lookup
    ''' succeeds, so a failed lookup keeps the dialog open.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(114, 110)}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(194, 110)}
    ''' <summary>
    ''' Closes the dialog with Retry without any handler, so the caller can tell "Edit List..."
    ''' apart from Cancel.
    ''' </summary>
    Private ReadOnly btnEditList As New Button With {.Text = "Edit List...", .DialogResult = DialogResult.Retry, .Location = New Point(274, 110)}

    Public Sub New()
        Text = "Select Quarter, Facility and Unit"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(362, 145)
        AcceptButton = btnOK
        CancelButton = btnCancel
        ' The quarters must be added before SetQFU below sets cboQuarter.SelectedIndex.
        cboQuarter.Items.AddRange(New Object() {1, 2, 3, 4})
        Controls.AddRange(New Control() {New Label With {.Text = "Facility:", .Location = New Point(12, 15), .AutoSize = True}, cboFacility,
                                         New Label With {.Text = "Unit:", .Location = New Point(12, 45), .AutoSize = True}, cboUnit,
                                         New Label With {.Text = "Quarter:", .Location = New Point(12, 75), .AutoSize = True}, nudYear, cboQuarter,
                                         btnOK, btnCancel, btnEditList})
        ' A file that can't be read leaves the lists empty; the reason is raised as a message.
        If mConfig.ReadFromFile(My.Settings.FacilityFile, True) Then
            For Each facility As BreezeConfigFacility In mConfig.Facilities
                ' Each item wraps its facility object, with "ORIS name" as the text shown.
                ' FindItem and the event handlers read the object back through ComboElement.Item.
                cboFacility.Items.Add(New ComboElement(facility.ORIS & " " & facility.FacilityName, facility))
            Next
        End If
        ' Nothing as a Date has year 1, which is below the minimum, so the dialog opens on the
        ' quarter before today. ORIS 0 matches no facility unless one has ORIS 0, so the first
        ' facility is selected.
        SetQFU(Nothing, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Preselects a quarter (any date in it; a date outside 2000 to 2099 gives the previous
    ''' quarter), a facility by ORIS and a unit by ID; what isn't listed falls back to the first.
    ''' </summary>
    Public Sub SetQFU(ByVal firstDateInQuarter As Date, ByVal oris As Integer, ByVal unitID As String)
        If firstDateInQuarter.Year < nudYear.Minimum OrElse firstDateInQuarter.Year > nudYear.Maximum Then
            ' For example, a Date of Nothing (year 1) called on 15 May gives 1 January of that
            ' year, quarter 1.
            firstDateInQuarter = Common.General.CalendarRoutines.GetFirstDateInPreviousQuarter(Date.Today)
        End If
        nudYear.Value = firstDateInQuarter.Year
        ' For example, a date in May is quarter 2, which gives index 1.
        cboQuarter.SelectedIndex = Common.General.CalendarRoutines.GetQuarterNumber(firstDateInQuarter) - 1
        ' The facility is set before the unit because selecting a facility runs
        ' cboFacility_SelectedIndexChanged, which refills cboUnit. Math.Max turns a missing match
        ' (-1) into 0, the first item, or keeps -1 when the list is empty. ORIS is compared as a
        ' number, so an ORIS text that isn't numeric never matches.
        cboFacility.SelectedIndex = Math.Max(FindItem(cboFacility, Function(f As BreezeConfigFacility) IsNumeric(f.ORIS) AndAlso CInt(f.ORIS) = oris), If(cboFacility.Items.Count > 0, 0, -1))
        ' The unit ID is matched ignoring case. An ID not in the refilled list falls back to the
        ' first unit.
        cboUnit.SelectedIndex = Math.Max(FindItem(cboUnit, Function(u As BreezeConfigFacilityUnit) String.Compare(u.UnitID, unitID, True) = 0), If(cboUnit.Items.Count > 0, 0, -1))
    End Sub

    ''' <summary>
    ''' Disabling these only locks the controls. The year and quarter set by SetQFU still go into
    ''' SelectedQFU.
    ''' </summary>
    Public Property AllowQuarterSelection() As Boolean
        Get
            Return nudYear.Enabled
        End Get
        Set(ByVal value As Boolean)
            nudYear.Enabled = value
            cboQuarter.Enabled = value
        End Set
    End Property

    Public Property AllowFacilitySelection() As Boolean
        Get
            Return cboFacility.Enabled
        End Get
        Set(ByVal value As Boolean)
            cboFacility.Enabled = value
        End Set
    End Property

    Public Property AllowUnitSelection() As Boolean
        Get
            Return cboUnit.Enabled
        End Get
        Set(ByVal value As Boolean)
            cboUnit.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Hiding this button removes the Retry route, so the dialog can only end in OK or Cancel.
    ''' </summary>
    Public Property AllowEditListButton() As Boolean
        Get
            Return btnEditList.Visible
        End Get
        Set(ByVal value As Boolean)
            btnEditList.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' The chosen quarter, facility and unit with the unit's settings and the facility's DAHS of
    ''' that quarter; Nothing until OK.
    ''' </summary>
    Public ReadOnly Property SelectedQFU() As UserQFU
        Get
            Return mSelectedQFU
        End Get
    End Property

    Private Sub cboFacility_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFacility.SelectedIndexChanged
        cboUnit.Items.Clear()
        ' The unit list is rebuilt from the selected facility's units and the first unit is
        ' selected. A facility with no units leaves OK disabled.
        For Each unit As BreezeConfigFacilityUnit In CType(CType(cboFacility.SelectedItem, ComboElement).Item, BreezeConfigFacility).Units
            cboUnit.Items.Add(New ComboElement(unit.UnitID, unit))
        Next
        If cboUnit.Items.Count > 0 Then cboUnit.SelectedIndex = 0
        btnOK.Enabled = cboUnit.Items.Count > 0
    End Sub

    Private Sub cboUnit_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboUnit.SelectedIndexChanged
        ' OK is only available while a unit is selected.
        btnOK.Enabled = cboUnit.SelectedIndex >= 0
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The quarter's first month is index * 3 + 1. For example, index 2 gives 1 July of the
        ' chosen year.
        Dim firstDate As Date = New Date(CInt(nudYear.Value), cboQuarter.SelectedIndex * 3 + 1, 1)
        Dim facility As BreezeConfigFacility = CType(CType(cboFacility.SelectedItem, ComboElement).Item, BreezeConfigFacility)
        ' The DAHS info is looked up by the quarter's first date. When none is found, a message
        ' box names the quarter, ORIS and configuration file, and the dialog stays open.
        Dim dahsInfo As BreezeConfigFacilityDahsInfo = facility.FindDahsInfo(firstDate)
        If dahsInfo Is Nothing Then
            MsgBox(String.Format("Can't find DAHS info for {0}q{1} for ORIS '{2}' in facility configuration file '{3}'.", firstDate.Year, cboQuarter.SelectedIndex + 1, facility.ORIS, My.Settings.FacilityFile), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Exit Sub
        End If
        ' The result is built only here. Setting DialogResult afterwards closes the modal dialog
        ' with OK.
        mSelectedQFU = AutoGenEM.GetQFU(firstDate, facility, CType(CType(cboUnit.SelectedItem, ComboElement).Item, BreezeConfigFacilityUnit), dahsInfo)
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' A linear search that casts each item's wrapped object to T. It returns the first matching
    ''' index, or -1 when nothing matches.
    ''' </summary>
    Private Shared Function FindItem(Of T)(ByVal combo As ComboBox, ByVal match As Func(Of T, Boolean)) As Integer
        For i As Integer = 0 To combo.Items.Count - 1
            If match(CType(CType(combo.Items(i), ComboElement).Item, T)) Then Return i
        Next
        Return -1
    End Function

End Class
End Namespace
