' Decides which rows of the hourly grid to hide, and provides the grid cell editor and combo box
' used to pick monitor codes. Each row filter works out its hidden rows once, in its constructor,
' from an array of HourRowTag entries. It then only exposes them through the read-only IRowFilter
' members. The cell editor wraps a MonitorCodeGridComboBox built by CreateNewInstance, whose items
' bind a numeric value string and show a display name. Codes go into the combo as that string and
' come back out as an Integer. Section headers are separator items whose values are shifted by
' 10000, and the combo swaps them for a real item when one is committed.
Option Explicit On
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports Xceed.Grid
Imports Xceed.Grid.Editors
Imports Xceed.Editors
Imports Lantarel.Common
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MCFunctions
Imports Lantarel.Breeze.DistData
Imports Lantarel.Breeze.UI.Editors.HourlyData.RowFilters
Imports Lantarel.Breeze.DataImport


Namespace Lantarel.Breeze.UI.Editors.HourlyData.RowFilters
	''' <summary>
	''' Hides every hour more than numberHoursBeforeAfter rows away from the nearest hour that has a
	''' switched-on conflict kind, so each conflict shows with its surrounding context.
	''' </summary>
	Friend Class RowFilterConflictHours
		Implements RowFilters.IRowFilter

		Private ReadOnly mKey As String
		Private mRowsToHide As Xceed.Grid.DataRow()

		ReadOnly Property Key() As String Implements IRowFilter.Key
			Get
				Return mKey
			End Get
		End Property

		Property RowsToHide() As Xceed.Grid.DataRow() Implements RowFilters.IRowFilter.RowsToHide
			Get
				Return mRowsToHide
			End Get
			Set(ByVal Value As Xceed.Grid.DataRow())
				' The hidden rows are fixed at construction, so assigning them afterwards throws.
				Throw New System.NotImplementedException("Not implemented. [BUIHR-0001]")
			End Set
		End Property

		Sub New(ByVal key As String, _
						ByVal gcHours As Xceed.Grid.GridControl, _
						ByVal hourRowTags As HourRowTag(), _
						ByVal numberHoursBeforeAfter As Integer, _
						ByVal showSeriousConflicts As Boolean, _
						ByVal showOnlineWarningConflicts As Boolean, _
						ByVal showOfflineWarningConflicts As Boolean, _
						ByVal showInfoConflicts As Boolean)

			mKey = key

			Dim dataRows As New List(Of Xceed.Grid.DataRow)
			' n is the last index; an empty tag array gives -1, the loop never runs and no rows
			' are hidden.
			Dim n As Integer = hourRowTags.GetUpperBound(0)
			' Index of the most recent selected conflict row at or before i, or -1 before the
			' first one.
			Dim lastConflictIndex As Integer = -1
			' Index of the next selected conflict at or after i; -1 means it must be searched for,
			' which happens at the start and right after each conflict row is passed.
			Dim nextConflictIndex As Integer = -1
			For i As Integer = 0 To n
				If nextConflictIndex = -1 Then
					For j As Integer = i To n
						Dim htag As HourRowTag = hourRowTags(j)
						If (htag.HasSeriousConflict AndAlso showSeriousConflicts) OrElse _
									(htag.HasOnlineWarningConflict AndAlso showOnlineWarningConflicts) OrElse _
									(htag.HasOfflineWarningConflict AndAlso showOfflineWarningConflicts) OrElse _
									(htag.HasInfoConflict AndAlso showInfoConflicts) Then
							nextConflictIndex = j
							Exit For
						End If
					Next
					If nextConflictIndex = -1 Then
						' No later conflict exists: this sentinel makes the "before next conflict"
						' test true for every remaining i (i <= n < n + 1), so only distance from
						' the last conflict decides.
						nextConflictIndex = n + numberHoursBeforeAfter + 1
					End If
				End If
				' Conflict rows themselves are never hidden.
				If i = nextConflictIndex Then
					nextConflictIndex = -1
					lastConflictIndex = i
				Else
					' Example with 10 rows, k = 2 and one conflict at index 5: rows 0-2 are hidden
					' (before 5 - 2), rows 3-7 stay, rows 8-9 are hidden (after 5 + 2).
					If nextConflictIndex = -1 OrElse i < nextConflictIndex - numberHoursBeforeAfter Then
						If lastConflictIndex = -1 OrElse i > lastConflictIndex + numberHoursBeforeAfter Then
							dataRows.Add(hourRowTags(i).HourRow)
						End If
					End If
				End If
			Next

			mRowsToHide = dataRows.ToArray

		End Sub

	End Class

	''' <summary>
	''' Hides only hours explicitly flagged as not online; hours whose online state is null or not
	''' applicable stay visible.
	''' </summary>
	Friend Class RowFilterOnlineHours
		Implements RowFilters.IRowFilter

		Private ReadOnly mKey As String
		Private mRowsToHide As Xceed.Grid.DataRow()

		ReadOnly Property Key() As String Implements IRowFilter.Key
			Get
				Return mKey
			End Get
		End Property

		Property RowsToHide() As Xceed.Grid.DataRow() Implements RowFilters.IRowFilter.RowsToHide
			Get
				Return mRowsToHide
			End Get
			Set(ByVal Value As Xceed.Grid.DataRow())
				Throw New System.NotImplementedException("Not implemented. [BUIHR-0012]")
			End Set
		End Property

		Sub New(ByVal key As String, ByVal gcHours As Xceed.Grid.GridControl, ByVal hourRowTags As HourRowTag())

			mKey = key

			Dim dataRows As New List(Of Xceed.Grid.DataRow)
			Dim n As Integer = hourRowTags.GetUpperBound(0)
			For i As Integer = 0 To n
				Dim htag As HourRowTag = hourRowTags(i)
				If Not htag.IsOnline AndAlso _
							Not htag.IsOnlineNull AndAlso _
							Not htag.IsOnlineNA Then
					dataRows.Add(htag.HourRow)
				End If
			Next

			mRowsToHide = dataRows.ToArray

		End Sub

	End Class

End Namespace

Namespace Lantarel.Breeze.UI.Editors.HourlyData

	''' <summary>
	''' Grid editor for monitor-code cells, using a MonitorCodeGridComboBox filled from the
	''' DIWrapper's long code names as its template control.
	''' </summary>
	Public Class MCComboboxEditor
		Inherits Xceed.Grid.Editors.CellEditorManager

		'------------------------------------------------------------------------------------
		'  The default font (which, unlike others, is not the same for all cells).
		'------------------------------------------------------------------------------------
		Private mDefaultBackColor As System.Drawing.Color
		Private mDefaultForeColor As System.Drawing.Color
		Private mDefaultFont As System.Drawing.Font

		'------------------------------------------------------------------------------------

		Sub New(ByVal di As DIWrapper)

			MyBase.New(MonitorCodeGridComboBox.CreateNewInstance(di), True, True)

			' The template's look is captured once so SetControlAppearanceCore can reset every
			' activated control to it, whatever styling the cell has.
			mDefaultBackColor = TemplateControl.BackColor
			mDefaultForeColor = TemplateControl.ForeColor
			' A separate Font instance owned by this editor and reused on every activation.
			mDefaultFont = New System.Drawing.Font(TemplateControl.Font, TemplateControl.Font.Style)

		End Sub
		
		'------------------------------------------------------------------------------------

		Protected Overrides Sub SetControlValueCore(ByVal control As System.Windows.Forms.Control, ByVal cell As Xceed.Grid.Cell)

			Dim c As MonitorCodeGridComboBox = DirectCast(control, MonitorCodeGridComboBox)

			' Null or the cell's NullValue shows as blank text.
			If cell.Value IsNot Nothing AndAlso cell.Value IsNot cell.NullValue Then
			  c.Text = cell.Value.ToString
			Else
			  c.Text = ""
			End If

		End Sub

		'------------------------------------------------------------------------------------

		Protected Overrides Function GetControlValueCore(ByVal control As System.Windows.Forms.Control, _
																							ByVal cell As Xceed.Grid.Cell, _
																							ByVal returnDataType As System.Type) As Object

			' SelectedValue is the item's MCString (the ValueMember), a decimal string of the
			' code, which the runtime conversion turns into an Integer for the cell.
			Return CType(CType(control, MonitorCodeGridComboBox).SelectedValue, Integer)

		End Function

		'------------------------------------------------------------------------------------

		Protected Overrides Sub ActivateControlCore(ByVal control As System.Windows.Forms.Control, ByVal cell As Xceed.Grid.Cell)

			' An empty cell falls back to MCEnum.Invalid, so the combo is still given a value to
			' select.
			Dim mc As MCEnum = MCEnum.Invalid
			If cell.Value IsNot Nothing AndAlso cell.Value IsNot cell.NullValue Then
			  mc = CType(cell.Value, MCEnum)
			End If

			' CStr of an enum gives its numeric text, which matches the items' MCString values;
			' for example, code 7 selects the item whose value is "7".
			CType(control, MonitorCodeGridComboBox).SelectedValue = CStr(mc)

		End Sub

		'------------------------------------------------------------------------------------

		Protected Overrides Sub SetControlAppearanceCore(ByVal control As System.Windows.Forms.Control, ByVal cell As Xceed.Grid.Cell)

			'------------------------------------------------------------------------------------
			'  Set the font to the grid's default font.
			'------------------------------------------------------------------------------------
			Dim c As MonitorCodeGridComboBox = DirectCast(control, MonitorCodeGridComboBox)

			' Applied on every activation, so colours and fonts from the cell being edited never
			' carry into the combo.
			c.BackColor = mDefaultBackColor
			c.ForeColor = mDefaultForeColor

			c.Font = mDefaultFont

		End Sub

		'------------------------------------------------------------------------------------

	End Class

	''' <summary>
	''' A combo box used specifically for editing monitor codes.
	''' </summary>
	''' <remarks></remarks>
	Partial Public Class MonitorCodeGridComboBox

		''' <summary>
		''' Floor for the visible drop-down rows; the DropDown handler may raise it but never lowers
		''' it below this.
		''' </summary>
		Private Const cDefaultMaxDropdownItems As Integer = 16
		Private Const cDefaultDropDownWidth As Integer = 300

		''' <summary>
		''' Builds the list in three sections, valid, down and invalid, each headed by a separator
		''' item; substituted and SCAQMD-specific codes are left out of every section.
		''' </summary>
		Shared Function CreateNewInstance(ByVal di As DIWrapper) As MonitorCodeGridComboBox

			Dim theItems As New ArrayList
			Dim item As MonitorCodeGridComboBoxItem

			item = New MonitorCodeGridComboBoxItem(MCEnum.Valid_Section, "--- Monitor codes for VALID data ---", True)
			theItems.Add(item)
			' Valid section: good codes, excluding Missing.
			For mc As MCEnum = MCFunctions.MinMonitorCode To MCFunctions.MaxMonitorCode

				If MCFunctions.IsMonitorCodeGood(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSubstitutedData(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSpecificToSCAQMD(mc) AndAlso
					mc <> MCEnum.Missing Then

					item = New MonitorCodeGridComboBoxItem(mc, di.Utils_GetLongMCName(mc), False)
					theItems.Add(item)

				End If

			Next

			item = New MonitorCodeGridComboBoxItem(MCEnum.Down_Section, "--- Monitor codes for DOWN data ---", True)
			theItems.Add(item)
			For mc As MCEnum = MCFunctions.MinMonitorCode To MCFunctions.MaxMonitorCode

				If MCFunctions.IsMonitorCodeDown(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSubstitutedData(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSpecificToSCAQMD(mc) Then

					item = New MonitorCodeGridComboBoxItem(mc, di.Utils_GetLongMCName(mc), False)
					theItems.Add(item)

				End If

			Next

			item = New MonitorCodeGridComboBoxItem(MCEnum.Invalid_Section, "--- Monitor codes for INVALID data ---", True)
			theItems.Add(item)
			' Invalid section: the remaining codes that are neither down nor good.
			For mc As MCEnum = MCFunctions.MinMonitorCode To MCFunctions.MaxMonitorCode

				If MCFunctions.IsMonitorCode(mc) AndAlso
					Not MCFunctions.IsMonitorCodeDown(mc) AndAlso
					Not MCFunctions.IsMonitorCodeGood(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSubstitutedData(mc) AndAlso
					Not MCFunctions.IsMonitorCodeSpecificToSCAQMD(mc) Then

					item = New MonitorCodeGridComboBoxItem(mc, di.Utils_GetLongMCName(mc), False)
					theItems.Add(item)

				End If

			Next

			Dim c As New MonitorCodeGridComboBox
			' Items bind by MCString (the numeric code text) and show LongName.
			c.ValueMember = "MCString"
			c.DisplayMember = "LongName"
			c.DataSource = theItems

			Return c

		End Function

		Sub New(ByVal Container As System.ComponentModel.IContainer)
			Me.New()
			' Registers the combo with the container so the container's disposal also disposes it.
			Container.Add(Me)
		End Sub

		Sub New()
			MyBase.New()
			InitializeComponent()
			' Runs after InitializeComponent, so these two values win over anything set there.
			SetDefaults()
		End Sub

		Private Sub SetDefaults()

			Me.MaxDropDownItems = cDefaultMaxDropdownItems
			Me.DropDownWidth = cDefaultDropDownWidth

		End Sub

		Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)

			' Index -1 has no item to style, so the base draws it unchanged.
			If e.Index = -1 Then
				MyBase.OnDrawItem(e)
				Return
			End If

			Dim o As Object = Items(e.Index)

			If TypeOf o Is MonitorCodeGridComboBoxItem Then

				Dim mcItem As MonitorCodeGridComboBoxItem = DirectCast(o, MonitorCodeGridComboBoxItem)
				Dim mc As MCEnum = mcItem.MC

				Dim foreColor As System.Drawing.Color = e.ForeColor
				Dim font As System.Drawing.Font = e.Font

				' Separators are drawn bold, down codes gray, good codes blue and all other codes
				' red.
				If mcItem.IsSeparator Then

					' Bold is used only if the family supports it; otherwise e.Font is kept.
					If e.Font.FontFamily.IsStyleAvailable(System.Drawing.FontStyle.Bold) Then
						font = New System.Drawing.Font(e.Font, System.Drawing.FontStyle.Bold)
					End If

				Else If MCFunctions.IsMonitorCodeDown(mc) Then
					foreColor = System.Drawing.Color.Gray
				Else If MCFunctions.IsMonitorCodeGood(mc) Then
					foreColor = System.Drawing.Color.Blue
				Else
					foreColor = System.Drawing.Color.Red
				End If

				' DrawItemEventArgs exposes font and colour read-only, so new args are built; the
				' base raises DrawItem, which MonitorCodeGridComboBox_DrawItem paints using these
				' values.
				Dim e2 As System.Windows.Forms.DrawItemEventArgs = _
							New System.Windows.Forms.DrawItemEventArgs(e.Graphics, _
																												 font, _
																												 e.Bounds, _
																												 e.Index, _
																												 e.State, _
																												 foreColor, _
																												 e.BackColor)
				MyBase.OnDrawItem(e2)
				' Only a font created here is disposed; e.Font belongs to the caller.
				If font IsNot e.Font Then
					font.Dispose()
				End If

			Else

				MyBase.OnDrawItem(e)

			End If

		End Sub

		Protected Overrides Sub OnSelectionChangeCommitted(e As System.EventArgs)

			If TypeOf Me.SelectedItem Is MonitorCodeGridComboBoxItem Then

				Dim mcItem As MonitorCodeGridComboBoxItem = DirectCast(Me.SelectedItem, MonitorCodeGridComboBoxItem)

				' Section headers cannot stay selected and are replaced before listeners are told.
				If mcItem.IsSeparator Then
					' FindString returns the first item whose display text starts with the given
					' text, so this picks the first entry whose LongName begins with the section's
					' unshifted code digits.
					Me.SelectedItem = Me.Items(Me.FindString(CType(mcItem.UnmodifiedMC, Integer).ToString))
				End If

			End If

			' Raised after the substitution, so SelectionChangeCommitted handlers see the
			' replacement item.
			MyBase.OnSelectionChangeCommitted(e)

		End Sub

		Private Sub MonitorCodeGridComboBox_DrawItem(ByVal sender As Object, _
																								 ByVal e As System.Windows.Forms.DrawItemEventArgs) _
																							Handles MyBase.DrawItem

			If e.Index = -1 Then
				Return
			End If

			Dim o As Object = Items(e.Index)

			If TypeOf o Is MonitorCodeGridComboBoxItem Then

				Dim mcItem As MonitorCodeGridComboBoxItem = DirectCast(o, MonitorCodeGridComboBoxItem)
				Dim mc As MCEnum = mcItem.MC

				' Paints the background, then LongName at the top-left of the bounds in the colour
				' chosen by OnDrawItem, then the focus rectangle.
				e.DrawBackground()

				Using brush As New System.Drawing.SolidBrush(e.ForeColor)

					e.Graphics.DrawString(mcItem.LongName, e.Font, brush, e.Bounds.X, e.Bounds.Y)

				End Using

				e.DrawFocusRectangle()

			End If

		End Sub

		Private Sub MonitorCodeGridComboBox_DropDown(ByVal sender As Object, _
																								 ByVal e As System.EventArgs) _
																							Handles MyBase.DropDown

			' Reset on each opening, so a larger count from an earlier opening at another screen
			' position does not persist.
			MaxDropDownItems = cDefaultMaxDropdownItems

			' Any failure, for example having no Parent, leaves the default of 16.
			Try
				' Example: on a 1080-pixel screen with the combo at Y 300 and height 21, there are
				' 300 pixels above and 759 below; 759 - 4 = 755 and 755 \ 15 (ItemHeight) = 50
				' rows, which exceeds 16, so 50 is used.
				Dim dropDownLocation As System.Drawing.Point = Me.Parent.PointToScreen(Location)
				Dim currentScreen As System.Windows.Forms.Screen = System.Windows.Forms.Screen.FromControl(Me)
				Dim spaceAbove As Integer = dropDownLocation.Y - currentScreen.Bounds.Top
				Dim spaceBelow As Integer = _
							(currentScreen.Bounds.Top + currentScreen.Bounds.Height) - _
							(dropDownLocation.Y + Me.Height)
				If spaceAbove < 0 Then
					spaceAbove = 0
				End If
				If spaceBelow < 0 Then
					spaceBelow = 0
				End If
				Dim vertSpace As Integer = spaceBelow
				If spaceAbove > vertSpace Then
					vertSpace = spaceAbove
				End If
				' Keeps a 4-pixel margin so the list does not touch the screen edge.
				vertSpace -= 4
				Dim maxNumItems As Integer = vertSpace \ ItemHeight
				If maxNumItems > cDefaultMaxDropdownItems Then
					MaxDropDownItems = maxNumItems
				End If
			Catch ex As Exception
				'do nothing
			End Try

		End Sub

		Private Sub MonitorCodeGridComboBox_FontChanged(ByVal sender As Object, _
																										ByVal e As System.EventArgs) _
																									Handles MyBase.FontChanged
		End Sub

	End Class

	''' <summary>
	''' One combo entry; separators keep their section code in UnmodifiedMC while MC holds the
	''' shifted value used for binding.
	''' </summary>
	Public Class MonitorCodeGridComboBoxItem

		Public ReadOnly IsSeparator As Boolean
		Public ReadOnly MC As MCEnum
		Friend ReadOnly UnmodifiedMC As MCEnum
		Private ReadOnly mLongName As String

		Friend Sub New(ByVal monitorCode As MCEnum, ByVal name As String, ByVal separator As Boolean)
			MC = monitorCode
			UnmodifiedMC = monitorCode
			Me.IsSeparator = separator
			If separator Then
				mLongName = name
				' Shifting by 10000 gives a header a bound value different from its own section
				' code; for example, section code 5 binds as "10005".
				MC = CType(CType(monitorCode, Integer) + 10000, MCEnum)
			Else
				' Real codes are shown as a two-digit code and the name; for example, code 3 with
				' the name "X" becomes "03: X".
				mLongName = CType(monitorCode, Integer).ToString("00") & ": " & name
			End If
		End Sub

		''' <summary>
		''' Used as the combo's ValueMember, so the bound value is always the decimal text of MC.
		''' </summary>
		ReadOnly Property MCString() As String
			Get
				Return ToString()
			End Get
		End Property

		ReadOnly Property LongName() As String
			Get
				Return mLongName
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return CType(MC, Integer).ToString
		End Function

	End Class

End Namespace
