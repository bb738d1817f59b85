' Builds a grid cell editor for picking a process code from a drop-down list. CreateNewInstance
' fills an ArrayList of items, either as one flat list of every value PCFunctions.IsProcessCode
' accepts, or as three groups (normal, startup, shutdown) each led by a header item, and binds the
' combo with PCString as value and LongName as text. Header items carry their code plus 10000, so
' their value differs from the item with the same code, and choosing a header moves the selection
' to that code's item. PCComboBoxEditor wraps the combo for the grid: it selects by code string on
' activation and hands back the selection as a TermiteDecimal. When the list drops down, its
' visible item count grows to fit the larger free space on the screen.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

#Region "Imports statements"

Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General
Imports Xceed.Grid
Imports Xceed.Grid.Editors

#End Region ' Imports statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    Friend Module XceedGridPCComboBox

        ''' <summary>
        ''' Permit gives one flat list with no headers; MATS gives the three headed groups.
        ''' </summary>
        Enum GridPCGrouping
            Permit
            MATS
        End Enum

#Region "ProcessCodeGridComboBoxItem class"

        ''' <summary>
        ''' One combo entry, which is either a real process code or a group header drawn in bold.
        ''' </summary>
        Public Class ProcessCodeGridComboBoxItem

#Region "Variables"

            Public ReadOnly IsSeparator As Boolean
            Public ReadOnly PC As PCFunctions.PCEnum
            ''' <summary>
            ''' Keeps the code exactly as passed; for headers PC is shifted and this is the code the
            ''' selection jumps to.
            ''' </summary>
            Friend ReadOnly UnmodifiedPC As PCFunctions.PCEnum
            Private ReadOnly mLongName As String

#End Region

#Region "ProcessCodeGridComboBoxItem class constructor"

            ''' <summary>
            ''' Example: code 5 named "X" gives LongName "05: X" and PC 5; as a header, the name
            ''' stays verbatim and PC becomes 10005.
            ''' </summary>
            Friend Sub New(itemPC As PCFunctions.PCEnum, itemLongName As String, itemIsSeparator As Boolean)

                Me.PC = itemPC
                Me.UnmodifiedPC = itemPC
                Me.IsSeparator = itemIsSeparator

                If itemIsSeparator Then
                    mLongName = itemLongName
                    Me.PC = CType(itemPC + 10000, PCFunctions.PCEnum)
                Else
                    ' The "00" format pads to two digits only, so codes of 100 or more print with
                    ' all their digits.
                    mLongName = CInt(itemPC).ToString("00") & ": " & itemLongName
                End If
            End Sub

#End Region

#Region "ProcessCodeGridComboBoxItem class ToString"

            ''' <summary>
            ''' Returns the numeric code as text, which PCString exposes as the bound value, so
            ''' SelectedValue is a string such as "5" or "10005".
            ''' </summary>
            Public Overrides Function ToString() As String
                Return CInt(Me.PC).ToString()
            End Function

#End Region

#Region "ProcessCodeGridComboBoxItem class properties"

            Public ReadOnly Property PCString As String
                Get
                    Return ToString()
                End Get
            End Property

            Public ReadOnly Property LongName As String
                Get
                    Return mLongName
                End Get
            End Property

#End Region

        End Class

#End Region

#Region "ProcessCodeGridComboBoxCore class"

        Public Class ProcessCodeGridComboBoxCore
            Inherits GridComboBox

#Region "Constants"
            ' ********  These constants DO NOT match the msftgrid constants
            Const cDefaultMaxDropdownItems As Integer = 13
            Const cDefaultDropDownWidth As Integer = 300
#End Region

#Region "Cretae new instance function"

            ''' <summary>
            ''' Any grouping other than the two handled leaves the list empty; the returned combo is
            ''' bound to whatever the list holds.
            ''' </summary>
            Public Shared Function CreateNewInstance(di As DIWrapper, filter As GridPCGrouping) _
                As ProcessCodeGridComboBoxCore

                ' Assemble list for the combobox.
                Dim lst As New ArrayList

                ' Put items into the ArrayList
                Select Case filter
                    Case GridPCGrouping.MATS

                        ' The codes these calls return are listed in the order received and are
                        ' not checked with IsProcessCode.
                        Dim startups = di.Utils_MATSStartupCodes()
                        Dim shutdowns = di.Utils_MATSShutdownCodes()

                        Dim normals As New List(Of Integer)
                        ' Several enum names can share one value, so the Contains check keeps each
                        ' code once; codes in the startup or shutdown lists are left out of the
                        ' normal group.
                        For Each pc As PCFunctions.PCEnum In [Enum].GetValues(GetType(PCFunctions.PCEnum))
                            If PCFunctions.IsProcessCode(pc) Then
                                If Not normals.Contains(CInt(pc)) _
                                    AndAlso Not startups.Contains(CInt(pc)) _
                                    AndAlso Not shutdowns.Contains(CInt(pc)) Then
                                    normals.Add(CInt(pc))
                                End If
                            End If
                        Next

                        Dim item As ProcessCodeGridComboBoxItem
                        ' Each header takes a real code so that picking it redirects to that
                        ' code's item, if that code appears among the items.
                        item = New ProcessCodeGridComboBoxItem(
                            PCFunctions.PCEnum.NormalOperation, "--- Codes for Normal operations ---", True)
                        lst.Add(item)

                        ' The list holds Integers, and each one is converted back to PCEnum as the
                        ' loop reads it.
                        For Each npcEnum As PCFunctions.PCEnum In normals
                            item = New ProcessCodeGridComboBoxItem(npcEnum, di.Utils_GetLongPCName(npcEnum), False)
                            lst.Add(item)
                        Next

                        item = New ProcessCodeGridComboBoxItem(
                            PCFunctions.PCEnum.OutOfService, "--- Codes for Startups ---", True)
                        lst.Add(item)

                        For Each startupPCEnum As PCFunctions.PCEnum In startups
                            item = New ProcessCodeGridComboBoxItem(startupPCEnum, di.Utils_GetLongPCName(startupPCEnum), False)
                            lst.Add(item)
                        Next

                        item = New ProcessCodeGridComboBoxItem(
                            PCFunctions.PCEnum.Inside_OOS_Operation, "--- Codes for Shutdowns ---", True)
                        lst.Add(item)

                        For Each shutdownPCEnum As PCFunctions.PCEnum In shutdowns
                            item = New ProcessCodeGridComboBoxItem(shutdownPCEnum, di.Utils_GetLongPCName(shutdownPCEnum), False)
                            lst.Add(item)
                        Next

                        normals.Clear()
                        normals = Nothing

                    Case GridPCGrouping.Permit
                        Dim pcs As New List(Of PCFunctions.PCEnum)
                        ' Follows enum declaration order and drops repeated values, the same way
                        ' the MATS branch does.
                        For Each pc As PCFunctions.PCEnum In [Enum].GetValues(GetType(PCFunctions.PCEnum))
                            If PCFunctions.IsProcessCode(pc) Then
                                If Not pcs.Contains(pc) Then
                                    pcs.Add(pc)
                                    Dim item = New ProcessCodeGridComboBoxItem(pc, di.Utils_GetLongPCName(pc), False)
                                    lst.Add(item)
                                End If
                            End If
                        Next
                        pcs.Clear()
                        pcs = Nothing
                End Select

                ' ValueMember and DisplayMember are already set when DataSource is assigned, so
                ' the binding uses them from the start.
                Return New ProcessCodeGridComboBoxCore() With _
                    { _
                        .ValueMember = "PCString", _
                        .DisplayMember = "LongName", _
                        .DataSource = lst _
                    }

            End Function

#End Region

#Region "ProcessCodeGridComboBoxCore class constructor"

            Public Sub New()
                SetDefaults()
            End Sub

#End Region

#Region "ProcessCodeGridComboBoxCore class SetDefaults"

            Private Sub SetDefaults()
                ' Thirteen visible items and a 300-pixel drop-down width are the starting point;
                ' the DropDown handler may raise the item count later.
                MyBase.MaxDropDownItems = cDefaultMaxDropdownItems
                MyBase.DropDownWidth = cDefaultDropDownWidth
            End Sub

#End Region
#Region "ProcessCodeGridComboBoxCore class Handlers"

            ''' <summary>
            ''' Index -1 means there is no item to draw and is passed straight to the base. For a
            ''' header, new event args carry a bold copy of the font; the base call raises DrawItem
            ''' with these args, so the DrawItem handler below draws the header in bold.
            ''' </summary>
            Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
                If e.Index = -1 Then
                    MyBase.OnDrawItem(e)
                    Return
                End If

                Dim currentItem As ProcessCodeGridComboBoxItem = TryCast(MyBase.Items(e.Index), ProcessCodeGridComboBoxItem)
                If currentItem IsNot Nothing Then
                    Dim pc As PCFunctions.PCEnum = currentItem.PC
                    Dim foreColor As Color = e.ForeColor
                    Dim font As Font = e.Font
                    If currentItem.IsSeparator Then
                        If e.Font.FontFamily.IsStyleAvailable(FontStyle.Bold) Then
                            font = New Font(e.Font, FontStyle.Bold)
                        End If
                    End If
                    Dim newE As New System.Windows.Forms.DrawItemEventArgs(e.Graphics,
                        font, e.Bounds, e.Index, e.State, foreColor, e.BackColor)
                    MyBase.OnDrawItem(newE)
                    ' Only a font created here is disposed; e.Font belongs to the caller.
                    If font IsNot e.Font Then font.Dispose()
                Else
                    MyBase.OnDrawItem(e)
                End If
            End Sub

            Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
                Dim currentItem As ProcessCodeGridComboBoxItem = TryCast(MyBase.SelectedItem, ProcessCodeGridComboBoxItem)
                If currentItem IsNot Nothing AndAlso currentItem.IsSeparator Then
                    ' Picking a header moves the selection to the item for the header's original
                    ' code.
                    MyBase.SelectedValue = CInt(currentItem.UnmodifiedPC).ToString()
                End If
                ' The base call comes after the redirect, so listeners see the redirected value
                ' and not the header.
                MyBase.OnSelectionChangeCommitted(e)
            End Sub

            ''' <summary>
            ''' Writes LongName at the top-left of the item bounds in the item's foreground colour,
            ''' with the font from the args, which is bold for headers.
            ''' </summary>
            Private Sub ProcessCodeGridComboBox_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) _
                Handles MyBase.DrawItem
                ' Draw the item ourself.
                If e.Index < 0 Then Return
                Dim currentItem As ProcessCodeGridComboBoxItem = TryCast(MyBase.Items(e.Index), ProcessCodeGridComboBoxItem)
                If currentItem IsNot Nothing Then
                    Dim pc As PCFunctions.PCEnum = currentItem.PC
                    e.DrawBackground()
                    Dim foreBrush As Brush = New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(currentItem.LongName, e.Font, foreBrush, _
                        e.Bounds.X, e.Bounds.Y)
                    foreBrush.Dispose()
                    e.DrawFocusRectangle()
                End If
            End Sub

            Private Sub ProcessCodeGridComboBox_DropDown(sender As Object, e As EventArgs) _
                Handles MyBase.DropDown

                ' Determine the max size of the dropdown for the screen.
                MyBase.MaxDropDownItems = cDefaultMaxDropdownItems

                Try

                    ' Location is relative to the parent, so PointToScreen turns it into screen
                    ' coordinates.
                    Dim screenAbsCoord As Point = MyBase.Parent.PointToScreen(MyBase.Location)
                    Dim currentScreen As Screen = Screen.FromControl(Me)

                    ' The space above runs from the screen top to the control top, and the space
                    ' below from the control bottom to the screen bottom. A control that is partly
                    ' off screen can give negatives, which are clamped to zero.
                    Dim offsetAbove As Integer = screenAbsCoord.Y - currentScreen.Bounds.Top
                    Dim offsetBelow As Integer = _
                        currentScreen.Bounds.Top + currentScreen.Bounds.Height - (screenAbsCoord.Y + MyBase.Height)

                    If offsetAbove < 0 Then offsetAbove = 0
                    If offsetBelow < 0 Then offsetBelow = 0

                    Dim maxHeight = offsetBelow
                    If offsetAbove > maxHeight Then maxHeight = offsetAbove

                    ' The "-4" is for the top and bottom borders.
                    maxHeight = maxHeight - 4

                    ' Example: 400 pixels below, 200 above, ItemHeight 15 gives (400 - 4) \ 15 =
                    ' 26, which exceeds 13, so 26 items show. The count is only ever raised, and
                    ' any exception, such as a missing parent, leaves it at 13.
                    Dim maxItems As Integer = maxHeight \ MyBase.ItemHeight
                    If maxItems > cDefaultMaxDropdownItems Then
                        MyBase.MaxDropDownItems = maxItems
                    End If

                Catch ex As Exception
                End Try

            End Sub

#End Region

        End Class

#End Region

#Region "PCComboBoxEditor"

        Public Class PCComboBoxEditor
            Inherits CellEditorManager

#Region "PCComboBoxEditor Variables"

            Private mDefaultBackColor As Color
            Private mDefaultForeColor As Color
            Private mDefaultFont As Font

#End Region

#Region "PCComboBoxEditor Constructor"

            ''' <summary>
            ''' Builds the combo through CreateNewInstance and captures the template's colours and a
            ''' copy of its font for SetControlAppearanceCore.
            ''' </summary>
            Sub New(di As DIWrapper, Optional filter As GridPCGrouping = GridPCGrouping.Permit)
                MyBase.New(ProcessCodeGridComboBoxCore.CreateNewInstance(di, filter), True, True)
                mDefaultBackColor = MyBase.TemplateControl.BackColor
                mDefaultForeColor = MyBase.TemplateControl.ForeColor
                mDefaultFont = New Font(MyBase.TemplateControl.Font, MyBase.TemplateControl.Font.Style)
            End Sub

#End Region

#Region "PCComboBoxEditor class methods"

#Region "PCComboBoxEditor class SetControlValueCore"

            Protected Overrides Sub SetControlValueCore(control As System.Windows.Forms.Control, cell As Cell)
                ' An empty or null cell shows as blank text; any other value shows as its ToString
                ' text.
                If (cell.Value IsNot Nothing) AndAlso (cell.Value IsNot cell.NullValue) Then
                    CType(control, ProcessCodeGridComboBoxCore).Text = cell.Value.ToString()
                Else
                    CType(control, ProcessCodeGridComboBoxCore).Text = ""
                End If
            End Sub

#End Region

#Region "PCComboBoxEditor class GetControlValueCore"

            Protected Overrides Function GetControlValueCore(control As Control, cell As Cell, returnDataType As Type) As Object
                ' SelectedValue is the PCString text, so "5" converts to 5 and is wrapped in a
                ' TermiteDecimal; returnDataType is not consulted.
                Return New TermiteDecimal(CType(CType(control, ProcessCodeGridComboBoxCore).SelectedValue, Integer))
            End Function

#End Region

#Region "PCComboBoxEditor class ActivateControlCore"

            Protected Overrides Sub ActivateControlCore(control As System.Windows.Forms.Control, cell As Cell)

                ' PC_Normal is preselected unless the cell holds a TermiteDecimal.
                Dim pc As Integer = PCFunctions.PCEnum.PC_Normal
                If cell.Value IsNot Nothing Then
                    If (TypeOf (cell.Value) Is TermiteDecimal) Then
                        Dim td As TermiteDecimal = CType(cell.Value, TermiteDecimal)
                        pc = Convert.ToInt32(td.Value)
                    End If
                End If

                ' Selection is by string, to match the PCString value member; for example, a cell
                ' value of 3 selects the item whose PCString is "3".
                CType(control, ProcessCodeGridComboBoxCore).SelectedValue = CStr(pc)

            End Sub

#End Region

#Region "PCComboBoxEditor class SetControlAppearanceCore"

            ''' <summary>
            ''' Cell styles are ignored: every activation gets the colours and font captured in the
            ''' constructor.
            ''' </summary>
            Protected Overrides Sub SetControlAppearanceCore(control As System.Windows.Forms.Control, cell As Cell)
                ' Set the cell style back color and fore color to the property values
                control.BackColor = mDefaultBackColor
                control.ForeColor = mDefaultForeColor
                control.Font = mDefaultFont
            End Sub

#End Region

#End Region

        End Class

#End Region

    End Module

End Namespace
