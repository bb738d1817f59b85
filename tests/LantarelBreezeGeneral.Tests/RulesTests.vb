Imports System.Reflection
Imports System.Windows.Forms
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Public Class GasCodeTests

    <Fact>
    Public Sub GasCodeErrorsFollowTheCombinationRules()
        ' A valid list names each gas once with exactly one balance gas, or is SRM alone.
        Assert.Empty(FindGasTypeCodeErrors("SO2,NO,BALN"))
        Assert.Empty(FindGasTypeCodeErrors("SRM"))
        Assert.Equal({"Gas code cannot be blank."}, FindGasTypeCodeErrors(""))
        ' An unknown code given twice produces one message, and the missing balance gas is
        ' reported after it, in this order.
        Assert.Equal({"'XX' is not a recognized gas code.", "No balance gas (BALN or BALA) found in list."}, FindGasTypeCodeErrors("SO2,XX,XX"))
        ' A code given three times still produces only one duplicate message.
        Assert.Equal({"Code 'NO' is listed multiple times."}, FindGasTypeCodeErrors("NO,NO,NO,BALN"))
        Assert.Equal({"Only one balance gas (BALN or BALA) is allowed."}, FindGasTypeCodeErrors("SO2,BALN,BALA"))
        Assert.Equal({"Code 'SRM' is not allowed in combination with other codes."}, FindGasTypeCodeErrors("SRM,BALN"))
        ' NOX is rejected with only a balance gas beside it, but accepted next to NO2 in the
        ' following check.
        Assert.Equal({"Code 'NOX' may only be used with 'NO' and/or 'NO2'."}, FindGasTypeCodeErrors("NOX,BALN"))
        Assert.Empty(FindGasTypeCodeErrors("NOX,NO2,BALN"))
    End Sub

    <Fact>
    Public Sub LegacyCodesExpandAndStandaloneCodesStay()
        ' Legacy codes expand to full lists that end with BALN.
        Assert.Equal("NO,NO2,SO2,BALN", ConvertLegacyCode(LegacyGasTypeCodesEnum.SNX))
        Assert.Equal("CO,O2,BALN", ConvertLegacyCode(LegacyGasTypeCodesEnum.OC))
        Assert.True(IsLegacyGasCode("SNX"))
        Assert.True(IsLegacyGasCode("CO2"))
        Assert.False(IsLegacyGasCode("SRM"))
        ' Lowercase "sn" is not accepted, and Nothing returns False instead of throwing.
        Assert.False(IsLegacyGasCode("sn"))
        Assert.False(IsLegacyGasCode(Nothing))
        ' Normalizing trims the spaces around each code and uppercases it, keeping the order.
        Assert.Equal("NO,BALN", NormalizeGasTypeCodeList(" no, baln "))
    End Sub

    <Fact>
    Public Sub GasCodeContainsCountsReferenceGases()
        ' Reference gas codes count by what they contain: AIR counts as holding O2 but not CO2,
        ' NTRM counts as holding SO2, and an empty code holds nothing.
        Assert.True(GasCodeContainsO2("AIR"))
        Assert.False(GasCodeContainsCO2("AIR"))
        Assert.True(GasCodeContainsCO2("CO2,BALN"))
        Assert.False(GasCodeContainsCO2("CO,BALN"))
        Assert.True(GasCodeContainsNX("NOX,NO,BALN"))
        Assert.False(GasCodeContainsNX("SO2,BALN"))
        Assert.True(GasCodeContainsSO2("NTRM"))
        Assert.False(GasCodeContainsSO2(""))
    End Sub

    ''' <summary>
    ''' Invokes the protected OnClick that a mouse click would reach, so the box's own click
    ''' handling runs without the form being shown. The control is found by name, so the name must
    ''' match a gas code box.
    ''' </summary>
    Private Shared Sub ClickBox(ByVal form As Form, ByVal name As String)
        Dim box As CheckBox = DirectCast(form.Controls(name), CheckBox)
        GetType(CheckBox).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub GasCodeEditorEditsTheCodeThroughItsBoxes()
        Using editor As New frmGasCodeEditor
            ' Setting GasCode checks the matching boxes.
            editor.GasCode = "SO2,BALN"
            Assert.True(DirectCast(editor.Controls("SO2"), CheckBox).Checked)
            ClickBox(editor, "NO")
            ' A newly checked code is appended after the existing list, even after BALN.
            Assert.Equal("SO2,BALN,NO", editor.GasCode)
            ClickBox(editor, "BALN")
            ' After the BALN click the list still holds BALN, but now at the end, behind NO.
            Assert.Equal("SO2,NO,BALN", editor.GasCode)
            ClickBox(editor, "SRM")
            ' Checking SRM replaces the whole list, and unchecking it again leaves just BALN.
            Assert.Equal("SRM", editor.GasCode)
            ClickBox(editor, "SRM")
            Assert.Equal("BALN", editor.GasCode)
            ' Box clicks alone never close the dialog, so its result stays Cancel.
            Assert.Equal(DialogResult.Cancel, editor.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub GasCodeEditorEndsWithOKAndLeavesItsOwnerUsable()
        ' The owner is shown first, so ShowDialog has a visible owner to disable while the editor
        ' is modal.
        Using owner As New Form, dialogs As New DialogAnswers, editor As New frmGasCodeEditor
            owner.Show()
            editor.GasCode = "SO2,BALN"
            ' OK is set as the answer before ShowDialog blocks. The dialog is expected to end with
            ' OK, leave the owner enabled again, and keep the code unchanged.
            dialogs.AnswerButton("OK")
            Assert.Equal(DialogResult.OK, editor.ShowDialog(owner))
            Assert.True(owner.Enabled)
            Assert.Equal("SO2,BALN", editor.GasCode)
        End Using
    End Sub

End Class

Public Class MODCTests

    <Fact>
    Public Sub MODCAvailabilityAndConversionToMC()
        ' 1 is available and 6 is not; values outside the list, such as -1 and 99, return False
        ' instead of failing.
        Assert.True(MODCFunctions.IsMODCAvailable(1))
        Assert.False(MODCFunctions.IsMODCAvailable(6))
        Assert.False(MODCFunctions.IsMODCAvailable(-1))
        Assert.False(MODCFunctions.IsMODCAvailable(99))
        ' Primary and backup monitor codes both map to the normal code, and each substitute code
        ' maps to its own substitute kind.
        Assert.Equal(MCFunctions.MCEnum.MC_Normal, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.PrimaryMonSys01))
        Assert.Equal(MCFunctions.MCEnum.MC_Normal, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.BackupMonSys02))
        Assert.Equal(MCFunctions.MCEnum.MC_200PctValue, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.FullScaleRange200Pct20))
        Assert.Equal(MCFunctions.MCEnum.MC_Substitute_AvgHBHA, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.HBHAAvg06))
        Assert.Equal(MCFunctions.MCEnum.MC_Substitute_75_90Percent, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.Lookback90Pct08))
        Assert.Equal(MCFunctions.MCEnum.MC_Substitute_Other, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.OtherSubstituteData55))
        Assert.Equal(MCFunctions.MCEnum.MC_Substitute_MaxPotential, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.Invalid99))
        ' A lookback code maps to a monitor code that counts as substituted data.
        Assert.True(MCFunctions.IsMonitorCodeSubstitutedData(MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.LookbackMaxX125_15)))
    End Sub

    <Fact>
    Public Sub MATSZeroLoadCodeConvertsToZeroLoadInvalid()
        Assert.Equal(MCFunctions.MCEnum.ZeroLoadInvalid, MODCFunctions.ConvertMODCToMC(MODCFunctions.MODCEnum.MATS_ZeroLoadInvalid39))
    End Sub

    <Fact>
    Public Sub MODCClassesFollowTheirCodeLists()
        Assert.True(MODCFunctions.IsMODCQA(40))
        Assert.False(MODCFunctions.IsMODCQA(19))
        ' 19 is not a QA code, but it passes the check that also admits the 200 percent codes.
        Assert.True(MODCFunctions.IsMODCQAor200Percent(19))
        Assert.True(MODCFunctions.IsMODCQA(1.5D))
        Assert.False(MODCFunctions.IsMODCQA(2.5D + 14D))
        ' 9903 counts as an internal invalid code while 992 does not.
        Assert.True(MODCFunctions.IsMODCInternalInvalidCode(9903))
        Assert.False(MODCFunctions.IsMODCInternalInvalidCode(992))
        Assert.True(MODCFunctions.ShouldMODCBeReplacedWithMaxValueIfAddOnControlsNotOperating(11))
        Assert.False(MODCFunctions.ShouldMODCBeReplacedWithMaxValueIfAddOnControlsNotOperating(12))
    End Sub

End Class

Public Class IdRulesTests

    <Fact>
    Public Sub IdsAreCleanedAndClassified()
        ' Cylinder IDs keep only letters and digits and are uppercased; Nothing passes through as
        ' Nothing.
        Assert.Equal("AB123", FixCylinderID("ab-12 3"))
        Assert.Null(FixCylinderID(Nothing))
        Assert.True(UnitStackPipeIDFunctions.IsCommonStackID("CS001"))
        ' Lowercase "cs001" is not taken for a stack or pipe ID, while "CS001" is a common stack
        ' ID.
        Assert.False(UnitStackPipeIDFunctions.IsStackOrPipeID("cs001"))
        Assert.True(UnitStackPipeIDFunctions.IsMultiplePipeID("MP1"))
        ' "MP1" is a multiple pipe ID and not a stack ID.
        Assert.False(UnitStackPipeIDFunctions.IsStackID("MP1"))
    End Sub

    <Fact>
    Public Sub MonthlyDictionaryKeysByMonth()
        Dim d As New MonthlyDictionary(Of Decimal)
        ' Entries are keyed by month and ID as "yyyy-MM,ID", so any date in the same month reaches
        ' the same entry.
        d.Add("CS1", New Date(2024, 7, 3, 5, 0, 0), 1.5D)
        Assert.True(d.ContainsKey("2024-07,CS1"))
        Assert.Equal(1.5D, d.Item("CS1", New Date(2024, 7, 31)))
        Assert.False(d.ContainsKey("CS1", New Date(2024, 8, 1)))
        ' A second add in July hits the same key and throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() d.Add("CS1", New Date(2024, 7, 20), 2D))
        ' Removing with any July date deletes the entry, leaving the dictionary empty.
        d.Remove("CS1", New Date(2024, 7, 1))
        Assert.Empty(d)
    End Sub

End Class
