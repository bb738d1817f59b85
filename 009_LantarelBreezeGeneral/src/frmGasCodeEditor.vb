' Implements a dialog that edits a comma-separated gas code string. The string lives in a text box
' and is mirrored by check boxes whose control names match CylinderGasComponentsEnum member names.
' The constructor registers each check box found directly on the form in a name-keyed dictionary
' and wires it to one click handler. A click rewrites the text by removing and appending codes,
' and SetCheckBoxes then rebuilds every box from the text, so the text stays the single source of
' truth; typing syncs the same way on certain keys and on validation. Callers set GasCode, show
' the form, check DialogResult and then read GasCode back.
Option Strict On

Public Class frmGasCodeEditor

    ''' <summary>
    ''' Maps each check box's control Name to the box; those names double as the gas code tokens
    ''' that SetCheckBoxes looks up after splitting the text.
    ''' </summary>
    Private mGasCodeCheckBox As Dictionary(Of String, CheckBox)
    ''' <summary>
    ''' Raised only while SetCheckBoxes rewrites Checked states, so CheckBox_Click does nothing
    ''' during that window and never rebuilds the text from a half-updated set of boxes.
    ''' </summary>
    Private mIgnoreCheckBoxClicks As Boolean

    Public Sub New()

        Me.InitializeComponent()

        ' Starts as Cancel so that any way of leaving the form other than an accepted OK reports
        ' Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        mIgnoreCheckBoxClicks = False

        mGasCodeCheckBox = New Dictionary(Of String, CheckBox)
        ' Controls holds only the form's direct children, so a check box placed inside a panel or
        ' group box is neither registered in the dictionary nor wired to CheckBox_Click.
        For Each ctrl As Control In Controls
            Dim c As CheckBox = TryCast(ctrl, CheckBox)
            If c IsNot Nothing Then
                AddHandler c.Click, AddressOf CheckBox_Click
                mGasCodeCheckBox.Add(ctrl.Name, c)
            End If
        Next

    End Sub

    '--------------------------------------------------------------------------------'
    Public Property GasCode() As String
        Get
            ' Returns the text as typed or built, without validating it again, so errors the user
            ' chose to accept in cmdOK_Click stay in the value.
            Return Me.txtGasCode.Text
        End Get
        Set(ByVal Value As String)
            Me.txtGasCode.Text = Value
            ' Rebuilds the boxes from the new text so a reused instance never shows check marks
            ' left over from its previous use.
            Me.SetCheckBoxes(txtGasCode.Text)
        End Set
    End Property

    '--------------------------------------------------------------------------------'
    Public Property ShowZeroGas() As Boolean
        Get
            Return Me.ZERO.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Hiding does not uncheck the box: SetCheckBoxes still sets ZERO from the text, and
            ' CheckBox_Click still reads ZERO.Checked when deciding what to remove or add.
            Me.ZERO.Visible = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------'
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Hides rather than closes, so the instance and its text survive for the next show; for a
        ' form shown with ShowDialog, setting DialogResult already ends the dialog.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Visible = False
    End Sub

    '--------------------------------------------------------------------------------'
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The raw text is checked, not the boxes, so hand-typed tokens are passed along as well; a
        ' Nothing or empty list counts as no errors.
        Dim errorList = GasTypeCodeUtilities.FindGasTypeCodeErrors(txtGasCode.Text)
        ' Defaults to Yes so that with no errors the form is accepted without asking; with errors,
        ' answering No leaves the form open and DialogResult unchanged.
        Dim result As MsgBoxResult = MsgBoxResult.Yes
        If errorList IsNot Nothing AndAlso errorList.Count > 0 Then
            Dim msg As String = "Continue with the following gas code error(s)?" & vbNewLine
            For Each s In errorList
                ' Each error goes on its own indented line below the question, so two errors give
                ' a three-line message.
                msg &= "  " & s & vbNewLine
            Next
            result = MsgBox(msg, MsgBoxStyle.YesNo, "Continue?")
        End If
        If result = MsgBoxResult.Yes Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Visible = False
        End If
    End Sub

    '--------------------------------------------------------------------------------'
    Private Sub CheckBox_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Skips clicks while SetCheckBoxes is resetting boxes, so only user clicks rewrite the
        ' text.
        If Not mIgnoreCheckBoxClicks Then
            Dim c As CheckBox = TryCast(sender, CheckBox)
            If c IsNot Nothing Then
                ' Only boxes whose Name is an exact, case-sensitive member name of
                ' CylinderGasComponentsEnum change the text; any other check box is ignored here,
                ' though SetCheckBoxes still sets it from matching tokens.
                If [Enum].IsDefined(GetType(GasTypeCodeUtilities.CylinderGasComponentsEnum), c.Name) Then
                    Dim clickedCode As GasTypeCodeUtilities.CylinderGasComponentsEnum = CType([Enum].Parse(GetType(GasTypeCodeUtilities.CylinderGasComponentsEnum), c.Name), GasTypeCodeUtilities.CylinderGasComponentsEnum)
                    ' Works on a local copy of the text; the text box is written once at the end,
                    ' so the intermediate removals and additions never show.
                    Dim newGasCode = txtGasCode.Text
                    ' Click is raised after an auto-checking box has toggled itself, so Not
                    ' c.Checked means the user has just cleared this box.
                    If Not c.Checked Then
                        ' The cleared code is removed first; the Select below may then put BALN
                        ' back so the code is not left without a balance gas.
                        newGasCode = RemoveGasCode(clickedCode, newGasCode)
                        'Add correct balance gas to new gases
                        Select Case clickedCode
                            ' A cleared balance gas comes straight back when no standalone box is
                            ' checked, so the box cannot really be cleared. For example, with text
                            ' NO,BALN, clearing BALN gives NO, the check passes, and AddGasCode
                            ' restores NO,BALN; SetCheckBoxes then ticks BALN again.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.BALA
                                'keep the balance gas unless a standalone gas type is selected
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    If clickedCode = GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN Then
                                        newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                    Else
                                        newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALA, newGasCode)
                                    End If
                                End If
                            ' Each standalone case (AIR, APPVD, SRM, NTRM, GMIS, RGM, PRM, ZERO)
                            ' adds BALN when no other standalone box is still checked; each list
                            ' leaves out the clicked box itself. For example, with text AIR,
                            ' clearing AIR gives an empty string and AddGasCode returns BALN.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD
                                If (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                AndAlso (Not Me.ZERO.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO
                                If (Not Me.APPVD.Checked) _
                                AndAlso (Not Me.AIR.Checked) _
                                AndAlso (Not Me.GMIS.Checked) _
                                AndAlso (Not Me.NTRM.Checked) _
                                AndAlso (Not Me.PRM.Checked) _
                                AndAlso (Not Me.SRM.Checked) _
                                AndAlso (Not Me.RGM.Checked) _
                                Then
                                    newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                End If
                        End Select

                    Else 'The checkbox is checked
                        ' Set only by the component cases below, and only when neither balance box
                        ' is checked, so a plain component is paired with BALN unless a balance
                        ' gas is already present.
                        Dim addBaln As Boolean = False
                        Select Case clickedCode
                            ' BALA pushes out BALN and every standalone type. Boxes are read
                            ' before the text changes, so only tokens whose boxes are checked are
                            ' removed. For example, NO,BALN with BALA checked becomes NO and then
                            ' NO,BALA.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.BALA
                                If BALN.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                                If AIR.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, newGasCode)
                                If APPVD.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, newGasCode)
                                If GMIS.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, newGasCode)
                                If NTRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, newGasCode)
                                If PRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, newGasCode)
                                If RGM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, newGasCode)
                                If SRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, newGasCode)
                                If ZERO.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO, newGasCode)
                            ' Same steps as the BALA case, with the roles of the two balance gases
                            ' swapped.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN
                                If BALA.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALA, newGasCode)
                                If AIR.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, newGasCode)
                                If APPVD.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, newGasCode)
                                If GMIS.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, newGasCode)
                                If NTRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, newGasCode)
                                If PRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, newGasCode)
                                If RGM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, newGasCode)
                                If SRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, newGasCode)
                                If ZERO.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO, newGasCode)
                            ' A standalone type replaces everything: the string is emptied, and
                            ' the AddGasCode call after the Select leaves only the clicked code.
                            ' For example, NO,BALN with AIR checked becomes AIR.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO
                                ' These must be the only components so reset the string
                                newGasCode = ""
                            ' A component clears any standalone type and asks for BALN when no
                            ' balance box is checked. For example, with text AIR, checking NO
                            ' removes AIR to leave an empty string, adds NO, then adds BALN,
                            ' giving NO,BALN.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.NO, _
                                 GasTypeCodeUtilities.CylinderGasComponentsEnum.NO2
                                If AIR.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, newGasCode)
                                If APPVD.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, newGasCode)
                                If GMIS.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, newGasCode)
                                If NTRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, newGasCode)
                                If PRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, newGasCode)
                                If RGM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, newGasCode)
                                If SRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, newGasCode)
                                If ZERO.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO, newGasCode)
                                addBaln = (Not BALN.Checked) AndAlso (Not BALA.Checked)
                            ' NOX goes through the same removals and the same BALN decision as NO
                            ' and NO2.
                            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.NOX
                                If AIR.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, newGasCode)
                                If APPVD.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, newGasCode)
                                If GMIS.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, newGasCode)
                                If NTRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, newGasCode)
                                If PRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, newGasCode)
                                If RGM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, newGasCode)
                                If SRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, newGasCode)
                                If ZERO.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO, newGasCode)
                                addBaln = (Not BALN.Checked) AndAlso (Not BALA.Checked)
                            ' Any other component is handled the same way; the clicked code is
                            ' appended after the existing tokens, so their order in the text
                            ' follows the order of clicks.
                            Case Else
                                If AIR.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.AIR, newGasCode)
                                If APPVD.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.APPVD, newGasCode)
                                If GMIS.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.GMIS, newGasCode)
                                If NTRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.NTRM, newGasCode)
                                If PRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.PRM, newGasCode)
                                If RGM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.RGM, newGasCode)
                                If SRM.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.SRM, newGasCode)
                                If ZERO.Checked Then newGasCode = RemoveGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.ZERO, newGasCode)
                                addBaln = (Not BALN.Checked) AndAlso (Not BALA.Checked)
                        End Select
                        ' The clicked code is appended before BALN, so the balance gas ends up
                        ' last when both are added in one click.
                        newGasCode = AddGasCode(clickedCode, newGasCode)
                        If addBaln Then
                            newGasCode = AddGasCode(GasTypeCodeUtilities.CylinderGasComponentsEnum.BALN, newGasCode)
                        End If
                    End If
                    ' Writing the text and then rebuilding every box from it brings the boxes in
                    ' line with the removals above; for example, AIR's box is cleared after
                    ' checking NO has removed AIR from the text.
                    Me.txtGasCode.Text = newGasCode
                    Me.SetCheckBoxes(txtGasCode.Text)
                End If
            End If
        End If
    End Sub

    '--------------------------------------------------------------------------------'
    Private Function RemoveGasCode(ByVal codeToRemove As GasTypeCodeUtilities.CylinderGasComponentsEnum, ByVal strOriginalCode As String) As String
        ' Removes a token by plain substring replacement, not by parsing tokens. The three passes
        ' are ordered so the token goes together with one adjacent comma: a leading or middle
        ' token loses its following comma, a last token its preceding comma, and a lone token is
        ' removed outright. For example, removing AIR from NO,AIR,BALN gives NO,BALN in the first
        ' pass.
        Dim cleanedString As String = strOriginalCode

        Select Case codeToRemove
            Case GasTypeCodeUtilities.CylinderGasComponentsEnum.NO
                'special case for NO since NOX and NO2 contain NO
                Dim containsNO2 As Boolean = cleanedString.Contains(GasTypeCodeUtilities.CylinderGasComponentsEnum.NO2.ToString())
                Dim containsNOX As Boolean = cleanedString.Contains(GasTypeCodeUtilities.CylinderGasComponentsEnum.NOX.ToString())
                ' NO2 and NOX are swapped for placeholders that contain no NO, then restored after
                ' the passes. For example, NO2,NO,BALN becomes @@1@@,NO,BALN, then @@1@@,BALN,
                ' then NO2,BALN.
                If containsNO2 Then cleanedString = cleanedString.Replace(GasTypeCodeUtilities.CylinderGasComponentsEnum.NO2.ToString(), "@@1@@")
                If containsNOX Then cleanedString = cleanedString.Replace(GasTypeCodeUtilities.CylinderGasComponentsEnum.NOX.ToString(), "@@2@@")
                cleanedString = cleanedString.Replace(codeToRemove.ToString() & ",", "")
                cleanedString = cleanedString.Replace("," & codeToRemove.ToString(), "")
                cleanedString = cleanedString.Replace(codeToRemove.ToString(), "")
                If containsNO2 Then cleanedString = cleanedString.Replace("@@1@@", GasTypeCodeUtilities.CylinderGasComponentsEnum.NO2.ToString())
                If containsNOX Then cleanedString = cleanedString.Replace("@@2@@", GasTypeCodeUtilities.CylinderGasComponentsEnum.NOX.ToString())
            Case Else
                ' No masking is done for other tokens, so this path relies on the removed name not
                ' appearing inside another token in the text.
                cleanedString = cleanedString.Replace(codeToRemove.ToString() & ",", "")
                cleanedString = cleanedString.Replace("," & codeToRemove.ToString(), "")
                cleanedString = cleanedString.Replace(codeToRemove.ToString(), "")
        End Select

        Return cleanedString
    End Function

    '--------------------------------------------------------------------------------'
    Private Function AddGasCode(ByVal codeToAdd As GasTypeCodeUtilities.CylinderGasComponentsEnum, ByVal strOriginalCode As String) As String
        Dim newString As String
        ' A Nothing or empty string yields just the code, so the result never starts with a comma;
        ' otherwise the code is appended after a comma, so adding BALN to NO gives NO,BALN. No
        ' check for an existing copy is made, so callers decide when an add is needed.
        If String.IsNullOrEmpty(strOriginalCode) Then
            'The code is blank so add the first code
            newString = codeToAdd.ToString()
        Else
            'Append the new code to the end of the original code
            newString = strOriginalCode & "," & codeToAdd.ToString()
        End If
        Return newString
    End Function


    ''' <summary>
    ''' Syncs the boxes while the user types, on Return, comma or Delete; other keys, Backspace
    ''' included, wait until the text box is validated when focus leaves it.
    ''' </summary>
    Private Sub txtGasCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtGasCode.KeyUp
        'Call the Validated Event when Return, "," or Delete keys are hit
        If e.KeyCode = Keys.Return _
        OrElse e.KeyCode = Keys.Oemcomma _
        OrElse e.KeyCode = Keys.Delete Then
            ' Calls the handler directly rather than moving focus, so no Validating event is
            ' raised for these keys.
            Me.txtGasCode_Validated(sender, New EventArgs())
        End If
    End Sub

    Private Sub txtGasCode_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGasCode.Validated
        Me.SetCheckBoxes(txtGasCode.Text)
    End Sub

    Private Sub SetCheckBoxes(ByVal gasCodeText As String)

        ' Splits on commas without trimming, so tokens must match control names exactly; in "NO,
        ' BALN" the second token keeps its leading space and matches no box. An empty string gives
        ' one empty token, which leaves every box cleared.
        Dim codes() As String = Split(gasCodeText, ",")

        ' Raised before any Checked change so CheckBox_Click ignores clicks until every box
        ' matches the text.
        mIgnoreCheckBoxClicks = True

        For Each c As CheckBox In mGasCodeCheckBox.Values
            ' Clearing every box first ensures that boxes whose tokens are gone from the text end
            ' up unchecked.
            c.Checked = False
        Next

        For Each s As String In codes
            ' The dictionary uses the default case-sensitive string comparer, so a lowercase token
            ' leaves its box unchecked; tokens with no matching box are skipped without error.
            If mGasCodeCheckBox.ContainsKey(s) Then
                mGasCodeCheckBox(s).Checked = True
            End If
        Next

        ' Lowered only after the last box is set, so clicks made after this point rewrite the text
        ' again.
        mIgnoreCheckBoxClicks = False

    End Sub

    Private Sub frmGasCodeEditor_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Do not actually close the form.  Just set the Values and hide the form ... so I don't have to create another form
        'prevent the form from actually closing, just hide it instead
        If e.CloseReason = CloseReason.UserClosing AndAlso Not Me.Modal Then
            ' Only a user close of the form shown modeless is cancelled. The form is hidden
            ' instead, so the same instance can be shown again and GasCode still read afterwards;
            ' closing the dialog (ShowDialog) hides it anyway. Other close reasons close it for
            ' real.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
End Class
