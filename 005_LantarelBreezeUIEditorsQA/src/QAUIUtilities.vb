' Lets QA editors pick a monitoring system, or an existing QA test, from a monitoring plan through
' the shared frmSelectOneItem picker. Each system selector walks every unit, stack or pipe in the
' plan and its monitoring systems. It keeps those of the wanted kind that are active on the given
' date, or all of them when no date is given, and wraps each one with its owner in a
' MonSysUSP_Selection behind a display label. A single match is returned without asking, several
' open the picker, and cancelling yields Nothing. The file also holds a string comparer that
' orders numeric text and a grid text box whose button opens the gas code editor.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert

Namespace Lantarel.Breeze.UI.Editors.QA
Module QAUIUtilities

    ''' <summary>
    ''' Returns the FLOW system to use, or Nothing when none matches or the dialog is cancelled.
    ''' </summary>
    Public Function SelectFlowSystem(mp As MonitoringPlan, dtmSystemDateCheck As Date?, Optional blnInformIfNoSystemFound As Boolean = True) As MonSysUSP_Selection
        Dim monsysusp As MonSysUSP_Selection = Nothing
        Dim listItemsForSelection As New List(Of frmSelectOneItem.ComboElement)
        ' In a simplex plan the label drops the unit/stack/pipe ID, so it reads "F01" instead of
        ' "101:F01".
        Dim blnSimplex As Boolean = mp.IsSimplex_()
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            For Each ms As MonitoringSystemData In usp.MonitoringSystemData
                If ms.SystemTypeCode = SystemTypeCodeType.FLOW Then
                    ' A date limits the list to systems active on that day; with no date every
                    ' FLOW system qualifies.
                    If Not dtmSystemDateCheck.HasValue OrElse ms.IsSystemActive(dtmSystemDateCheck.Value) Then
                        Dim muspSelection As New MonSysUSP_Selection : muspSelection.UnitStackPipe = usp : muspSelection.MonitorSystem = ms
                        If blnSimplex Then
                            listItemsForSelection.Add(New frmSelectOneItem.ComboElement(
                              String.Format("{0}", ms.MID_), muspSelection))
                        Else
                            listItemsForSelection.Add(New frmSelectOneItem.ComboElement(
                              String.Format("{0}:{1}", usp.ID_(), ms.MID_), muspSelection))
                        End If
                    End If
                End If
            Next
        Next
        ' With no matches and blnInformIfNoSystemFound False, no branch runs and monsysusp stays
        ' Nothing, so the caller gets Nothing without a message.
        If listItemsForSelection.Count = 0 AndAlso blnInformIfNoSystemFound Then
            MsgBox("No Stack Flow Systems defined in monitoring plan.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Return Nothing
        ElseIf listItemsForSelection.Count = 1 Then
            Return TryCast(listItemsForSelection(0).Item, MonSysUSP_Selection)
        ElseIf listItemsForSelection.Count > 1 Then
            Dim frmItem As New frmSelectOneItem
            frmItem.Text = "Select Flow System" : frmItem.lblItem.Text = "Flow System:"
            frmItem.AddComboItems(listItemsForSelection)
            If frmItem.ShowDialog() = DialogResult.OK Then
                ' The selection object is the MonSysUSP_Selection stored with the chosen label, so
                ' the system and its owner come back together.
                monsysusp = TryCast(frmItem.GetSelectionObject, MonSysUSP_Selection)
            Else : monsysusp = Nothing
            End If
            frmItem.Close() : frmItem = Nothing
        End If
        Return monsysusp
    End Function


    ''' <summary>
    ''' Follows the same selection flow as SelectFlowSystem, but the candidates are gas or oil flow
    ''' systems and each label adds the fuel code in parentheses.
    ''' </summary>
    Public Function SelectFuelSystem(mp As MonitoringPlan, dtmSystemDateCheck As Date?, Optional blnInformIfNoSystemFound As Boolean = True) As MonSysUSP_Selection
        Dim monsysusp As MonSysUSP_Selection = Nothing
        Dim listItemsForSelection As New List(Of frmSelectOneItem.ComboElement)
        Dim blnSimplex As Boolean = mp.IsSimplex_()
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            For Each ms As MonitoringSystemData In usp.MonitoringSystemData
                ' A system passes if it is either a gas or an oil flow system; any other system is
                ' ignored whatever the date.
                If ms.IsGasFlowSystem_ OrElse ms.IsOilFlowSystem_ Then
                    If Not dtmSystemDateCheck.HasValue OrElse ms.IsSystemActive(dtmSystemDateCheck.Value) Then
                        Dim muspSelection As New MonSysUSP_Selection : muspSelection.UnitStackPipe = usp : muspSelection.MonitorSystem = ms
                        If blnSimplex Then
                            listItemsForSelection.Add(New frmSelectOneItem.ComboElement(
                             String.Format("{0} ({1})", ms.MID_, ms.FuelCode_), muspSelection))
                        Else
                            listItemsForSelection.Add(New frmSelectOneItem.ComboElement(
                             String.Format("{0}:{1} ({2})", usp.ID_(), ms.MID_, ms.FuelCode_), muspSelection))
                        End If
                    End If
                End If
            Next
        Next
        If listItemsForSelection.Count = 0 AndAlso blnInformIfNoSystemFound Then
            MsgBox("No Fuel Flow Systems defined in monitoring plan.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Return Nothing
        ElseIf listItemsForSelection.Count = 1 Then
            Return TryCast(listItemsForSelection(0).Item, MonSysUSP_Selection)
        ElseIf listItemsForSelection.Count > 1 Then
            Dim frmItem As New frmSelectOneItem
            frmItem.Text = "Select Fuel System" : frmItem.lblItem.Text = "Fuel System:"
            frmItem.AddComboItems(listItemsForSelection)
            If frmItem.ShowDialog() = DialogResult.OK Then
                monsysusp = TryCast(frmItem.GetSelectionObject, MonSysUSP_Selection)
            Else : monsysusp = Nothing
            End If
            frmItem.Close() : frmItem.Dispose() : frmItem = Nothing
        End If
        Return monsysusp
    End Function


    ''' <summary>
    ''' Offers every active system whose type is in the RATA list below, labelled with its type so
    ''' that, for instance, a FLOW and a NOX system under the same stack can be told apart.
    ''' </summary>
    Public Function SelectSystemForRATA(mp As MonitoringPlan, dtmSystemDateCheck As Date?, Optional blnInformIfNoSystemFound As Boolean = True) As MonSysUSP_Selection
        Dim monsysusp As MonSysUSP_Selection = Nothing
        Dim listItemsForSelection As New List(Of frmSelectOneItem.ComboElement)
        Dim blnSimplex As Boolean = mp.IsSimplex_()
        For Each usp As IUnitStackPipe In mp.UnitsStacksPipes_()
            For Each ms As MonitoringSystemData In usp.MonitoringSystemData
                ' Here the date test comes before the type test, which gives the same result as
                ' the other selectors because both tests must pass.
                If Not dtmSystemDateCheck.HasValue OrElse ms.IsSystemActive(dtmSystemDateCheck.Value) Then
                    Select Case ms.SystemTypeCode
                        Case SystemTypeCodeType.FLOW, SystemTypeCodeType.CO2, SystemTypeCodeType.DP, SystemTypeCodeType.HG,
                          SystemTypeCodeType.HCL, SystemTypeCodeType.HF, SystemTypeCodeType.O2, SystemTypeCodeType.H2O,
                          SystemTypeCodeType.NH3, SystemTypeCodeType.NOX, SystemTypeCodeType.NOXC, SystemTypeCodeType.SO2
                            Dim muspSelection As New MonSysUSP_Selection : muspSelection.UnitStackPipe = usp : muspSelection.MonitorSystem = ms
                            If blnSimplex Then
                                listItemsForSelection.Add(New frmSelectOneItem.ComboElement(String.Format("{0} ({1})", ms.MID_, ms.SystemTypeCode.ToString), muspSelection))
                            Else
                                listItemsForSelection.Add(New frmSelectOneItem.ComboElement(String.Format("{0}:{1} ({2})", usp.ID_(), ms.MID_, ms.SystemTypeCode.ToString), muspSelection))
                            End If
                    End Select
                End If
            Next
        Next
        If listItemsForSelection.Count = 0 AndAlso blnInformIfNoSystemFound Then
            MsgBox("No systems requiring a RATA defined in monitoring plan.", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
            Return Nothing
        ElseIf listItemsForSelection.Count = 1 Then
            Return TryCast(listItemsForSelection(0).Item, MonSysUSP_Selection)
        ElseIf listItemsForSelection.Count > 0 Then
            Dim frmItem As New frmSelectOneItem
            frmItem.Text = "Select System"
            frmItem.lblItem.Text = "System:"
            frmItem.AddComboItems(listItemsForSelection)
            If frmItem.ShowDialog() = DialogResult.OK Then
                monsysusp = TryCast(frmItem.GetSelectionObject, MonSysUSP_Selection)
            Else : monsysusp = Nothing
            End If
            frmItem.Close() : frmItem.Dispose() : frmItem = Nothing
        End If
        Return monsysusp
    End Function

    ''' <summary>
    ''' Lets the user pick one of the given tests by test number; unlike the system selectors it
    ''' shows the dialog even for a single test and shows no message when there are none.
    ''' </summary>
    Public Function SelectQATest(mp As MonitoringPlan, qaTests As List(Of TestSummaryData)) As TestSummaryData
        Dim testSummary As TestSummaryData = Nothing
        Dim listItemsForSelection As New List(Of frmSelectOneItem.ComboElement)
        If qaTests IsNot Nothing AndAlso qaTests.Count > 0 Then
            For Each test As TestSummaryData In qaTests
                ' Nothing entries are skipped, so a list holding only Nothing returns Nothing
                ' without opening a dialog.
                If test IsNot Nothing Then
                    listItemsForSelection.Add(New frmSelectOneItem.ComboElement(String.Format("{0}", test.TestNumber), test))
                End If
            Next
        End If

        If listItemsForSelection.Count > 0 Then
            Dim frmItem As New frmSelectOneItem : frmItem.Width = 300
            frmItem.Text = "Use run time data from existing RATA" : frmItem.lblItem.Text = "Test:"
            frmItem.AddComboItems(listItemsForSelection)
            If frmItem.ShowDialog() = DialogResult.OK Then
                testSummary = TryCast(frmItem.GetSelectionObject, TestSummaryData)
            Else : testSummary = Nothing
            End If
            frmItem.Close() : frmItem = Nothing
        End If
        Return testSummary
    End Function

    ''' <summary>
    ''' Pairs a chosen monitoring system with the unit, stack or pipe it was found under in the
    ''' plan.
    ''' </summary>
    Public Class MonSysUSP_Selection
        Public MonitorSystem As MonitoringSystemData
        Public UnitStackPipe As IUnitStackPipe
    End Class

    ''' <summary>
    ''' Non-generic comparer for text that may hold numbers: numeric pairs sort in descending
    ''' numeric order, and other text falls back to StrComp.
    ''' </summary>
    Friend Class TextNumberComparer
        Implements IComparer
        Function NumberCompare(x As Object, y As Object) As Integer _
          Implements IComparer.Compare
            ' Only two strings are compared; any other pair, including Nothing values (whose
            ' TypeName is "Nothing"), counts as equal.
            If TypeName(x) = "String" AndAlso TypeName(y) = "String" Then
                Return Compare(CStr(x), CStr(y))
            Else
                Return 0
            End If
        End Function

        Public Function Compare(str1 As String, str2 As String) As Integer
            ' Both sides must parse as numbers, so "10" and "9" compare as the values 10 and 9
            ' rather than as text.
            If IsNumeric(str1) AndAlso IsNumeric(str2) Then
                If CDbl(str1) = CDbl(str2) Then
                    Compare = 0
                ElseIf CDbl(str1) < CDbl(str2) Then
                    ' The smaller number yields 1, so Compare("2", "10") is 1 and a sort puts "10"
                    ' ahead of "2", which gives descending order.
                    Compare = 1
                Else : Compare = -1
                End If
            ElseIf str1 IsNot Nothing OrElse str2 IsNot Nothing Then
                ' Mixed or non-numeric text, such as "A1" against "7", falls back to StrComp,
                ' which orders ascending, unlike the numeric branch.
                Compare = StrComp(str1, str2)
            ElseIf str1 Is Nothing Then
                Compare = 1
            ElseIf str2 Is Nothing Then
                Compare = -1
            Else
                Compare = 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Text box cell editor for gas codes that accepts typed text and adds a "..." side button that
    ''' opens the gas code editor.
    ''' </summary>
    Public Class XceedGasCodeEditor
        Inherits Xceed.Editors.WinTextBox
        Public Sub New()
            MyBase.New(Xceed.Editors.EnhancedBorderStyle.ThemeControlLoose)
            Me.TextBoxArea.WordWrap = True
            ' Single-line entry that does not take Enter as text.
            Me.TextBoxArea.Multiline = False : Me.TextBoxArea.AcceptsReturn = False
            Me.mdialogueButton = New Xceed.Editors.WinButton("...")
            Me.mdialogueButton.Width = 20
            Me.SideButtons.Add(Me.mdialogueButton)
        End Sub

        ''' <summary>
        ''' Held per instance, but its click is wired through the shared handlers below rather than
        ''' through a Handles clause.
        ''' </summary>
        Private WithEvents mdialogueButton As Xceed.Editors.WinButton

        ''' <summary>
        ''' Meant for the grid's activating event: hooks the click of the editor control's first
        ''' side button when the cell editor becomes active.
        ''' </summary>
        Public Shared Sub ActivatingControl(sender As Object, e As Xceed.Grid.Editors.CellEditorEventArgs)
            If TypeOf e.Control Is Xceed.Editors.WinTextBox Then
                Dim control As Xceed.Editors.WinTextBox = DirectCast(e.Control, Xceed.Editors.WinTextBox)
                ' DeactivatingControl removes this same handler; if it is not called, each
                ' activation adds another subscription and one click opens the dialog several
                ' times.
                AddHandler control.SideButtons(0).Click, AddressOf mdialogueButton_Click
            End If
        End Sub

        Public Shared Sub DeactivatingControl(sender As Object, e As Xceed.Grid.Editors.CellEditorEventArgs)
            If TypeOf e.Control Is Xceed.Editors.WinTextBox Then
                Dim control As Xceed.Editors.WinTextBox = DirectCast(e.Control, Xceed.Editors.WinTextBox)
                RemoveHandler control.SideButtons(0).Click, AddressOf mdialogueButton_Click
            End If
        End Sub

        ''' <summary>
        ''' Finds the text box through the button's parent and opens frmGasCodeEditor seeded with
        ''' the current text. It writes the edited code back only when the dialog ends with OK, so a
        ''' cancel leaves the text unchanged.
        ''' </summary>
        Public Shared Sub mdialogueButton_Click(sender As Object, e As EventArgs)
            Dim btn As Control = TryCast(sender, Xceed.Editors.WinButton)
            Dim dataentrybox As Xceed.Editors.WinTextBox = TryCast(btn.Parent, Xceed.Editors.WinTextBox)
            If btn IsNot Nothing AndAlso dataentrybox IsNot Nothing Then
                Dim gasCodeEditor As New Lantarel.Breeze.General.frmGasCodeEditor
                gasCodeEditor.GasCode = dataentrybox.TextBoxArea.Text : gasCodeEditor.ShowDialog()
                If gasCodeEditor.DialogResult = DialogResult.OK Then
                    dataentrybox.TextBoxArea.Text = gasCodeEditor.GasCode
                End If
                ' The dialog was shown modally, so it is disposed here explicitly.
                gasCodeEditor.Dispose() : gasCodeEditor = Nothing
            End If
        End Sub
    End Class

End Module
End Namespace
