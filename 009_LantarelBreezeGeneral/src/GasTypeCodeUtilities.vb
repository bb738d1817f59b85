''' <summary>
''' Translates legacy combined gas type codes into comma-separated component lists, checks such
''' lists for errors, normalises their text, and answers which of O2, CO2, NO/NO2/NOX and SO2 a list
''' covers. Codes are matched by their exact enum names through Enum.IsDefined, Enum.Parse and
''' ToString, and the Contains tests are case-sensitive, so a list should pass through
''' NormalizeGasTypeCodeList before it is validated or tested. Eight codes (AIR, APPVD, GMIS, NTRM,
''' PRM, RGM, SRM, ZERO) stand for a whole list on their own. They are excluded from legacy
''' detection and accepted by the validator only when used alone. In the contains tests, AIR counts
''' only as holding O2, while the other seven count as holding every tested gas.
''' </summary>
Public Module GasTypeCodeUtilities


''' <summary>
''' Member names are compared as text in IsLegacyGasCode, so renaming a member changes which input
''' strings are recognised.
''' </summary>
Public Enum LegacyGasTypeCodesEnum
    [AIR]
    [APPVD]
    [CO2]
    [GMIS]
    [N2C]
    [N2C2]
    [N2CC]
    [NC]
    [NC2]
    [NCC]
    [NO]
    [NO2]
    [NTRM]
    [NX]
    [NXC]
    [NXC2]
    [NXCC]
    [O2]
    [OC]
    [OC2]
    [OCC]
    [PRM]
    [RGM]
    [SC]
    [SC2]
    [SN]
    [SN2]
    [SN2C]
    [SN2C2]
    [SN2CC]
    [SNC]
    [SNC2]
    [SNCC]
    [SNX]
    [SNXC]
    [SNXC2]
    [SNXCC]
    [SO]
    [SO2]
    [SOC]
    [SRM]
    [ZERO]
End Enum

''' <summary>
''' These are the valid entries of a component list as checked by FindGasTypeCodeErrors; BALA and
''' BALN are the balance gases, and an error-free list holds exactly one of them.
''' </summary>
Public Enum CylinderGasComponentsEnum
    [BALA]
    [BALN]
    [AIR]
    [SO2]
    [NO]
    [NO2]
    [NOX]
    [CO]
    [CO2]
    [O2]
    [N2O]
    [PPN]
    [CH4]
    [HE]
    [H2S]
    [APPVD]
    [SRM]
    [NTRM]
    [GMIS]
    [RGM]
    [PRM]
    [ZERO]
End Enum

''' <summary>
''' Components come out in alphabetical order (CO, CO2, NO, NO2, O2, SO2) with BALN appended last,
''' so every combined result passes FindGasTypeCodeErrors with no messages; for example NXC gives
''' "CO,NO,NO2,BALN".
''' </summary>
Public Function ConvertLegacyCode(oldCode As LegacyGasTypeCodesEnum) As String
    Select Case oldCode
        Case LegacyGasTypeCodesEnum.AIR : Return "AIR"
        Case LegacyGasTypeCodesEnum.CO2 : Return "CO2,BALN"
        Case LegacyGasTypeCodesEnum.N2C : Return "CO,NO2,BALN"
        Case LegacyGasTypeCodesEnum.N2C2 : Return "CO2,NO2,BALN"
        Case LegacyGasTypeCodesEnum.N2CC : Return "CO,CO2,NO2,BALN"
        Case LegacyGasTypeCodesEnum.NC : Return "CO,NO,BALN"
        Case LegacyGasTypeCodesEnum.NC2 : Return "CO2,NO,BALN"
        Case LegacyGasTypeCodesEnum.NCC : Return "CO,CO2,NO,BALN"
        Case LegacyGasTypeCodesEnum.NO : Return "NO,BALN"
        Case LegacyGasTypeCodesEnum.NO2 : Return "NO2,BALN"
        Case LegacyGasTypeCodesEnum.NX : Return "NO,NO2,BALN"
        Case LegacyGasTypeCodesEnum.NXC : Return "CO,NO,NO2,BALN"
        Case LegacyGasTypeCodesEnum.NXC2 : Return "CO2,NO,NO2,BALN"
        Case LegacyGasTypeCodesEnum.NXCC : Return "CO,CO2,NO,NO2,BALN"
        Case LegacyGasTypeCodesEnum.O2 : Return "O2,BALN"
        Case LegacyGasTypeCodesEnum.OC : Return "CO,O2,BALN"
        Case LegacyGasTypeCodesEnum.OC2 : Return "CO2,O2,BALN"
        Case LegacyGasTypeCodesEnum.OCC : Return "CO,CO2,O2,BALN"
        Case LegacyGasTypeCodesEnum.SC : Return "CO,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SC2 : Return "CO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SN : Return "NO,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SN2 : Return "NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SN2C : Return "CO,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SN2C2 : Return "CO2,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SN2CC : Return "CO,CO2,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNC : Return "CO,NO,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNC2 : Return "CO2,NO,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNCC : Return "CO,CO2,NO,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNX : Return "NO,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNXC : Return "CO,NO,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNXC2 : Return "CO2,NO,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SNXCC : Return "CO,CO2,NO,NO2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SO : Return "O2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.SO2 : Return "SO2,BALN"
        Case LegacyGasTypeCodesEnum.SOC : Return "CO,O2,SO2,BALN"
        Case LegacyGasTypeCodesEnum.NTRM : Return "NTRM"
        Case LegacyGasTypeCodesEnum.APPVD : Return "APPVD"
        Case LegacyGasTypeCodesEnum.SRM : Return "SRM"
        Case LegacyGasTypeCodesEnum.GMIS : Return "GMIS"
        Case LegacyGasTypeCodesEnum.PRM : Return "PRM"
        Case LegacyGasTypeCodesEnum.RGM : Return "RGM"
        Case LegacyGasTypeCodesEnum.ZERO : Return "ZERO"
        ' Every member has a case above, so the empty string is returned only for integer values
        ' cast to the enum that name no member.
        Case Else
            Return ""
    End Select
End Function

''' <summary>
''' Returns True only when the whole string is exactly the name of a combined code, such as "NX" or
''' "SNC2", and names shared with components such as "NO2" count too; "CO2,BALN", lower-case "nx"
''' and standalone "AIR" all give False.
''' </summary>
Public Function IsLegacyGasCode(strGasCode As String) As Boolean
    Dim ret As Boolean = False
    Dim code As LegacyGasTypeCodesEnum

    If String.IsNullOrEmpty(strGasCode) Then Return False
    If System.Enum.IsDefined(GetType(LegacyGasTypeCodesEnum), strGasCode) Then
        ret = True
        code = CType(System.Enum.Parse(GetType(LegacyGasTypeCodesEnum), strGasCode), LegacyGasTypeCodesEnum)
        ' IsDefined has already accepted the name, so Parse succeeds here, and the Select only
        ' clears the flag for the eight standalone codes.
        Select Case code
            Case LegacyGasTypeCodesEnum.AIR, LegacyGasTypeCodesEnum.APPVD, _
                    LegacyGasTypeCodesEnum.GMIS, LegacyGasTypeCodesEnum.NTRM, _
                    LegacyGasTypeCodesEnum.PRM, LegacyGasTypeCodesEnum.RGM, _
                    LegacyGasTypeCodesEnum.SRM, LegacyGasTypeCodesEnum.ZERO
                ret = False
        End Select
    End If

    Return ret
End Function

''' <summary>
''' Returns every problem found as a message, and an empty list means the code is acceptable;
''' "CO,NOX,CO,BALA,BALN" yields, in order, the duplicate message for CO, the single-balance message
''' at BALN, and the NOX message after the loop.
''' </summary>
Public Function FindGasTypeCodeErrors(strGasCode As String) As List(Of String)
    Dim result As New List(Of String)
    If String.IsNullOrEmpty(strGasCode) Then
        result.Add("Gas code cannot be blank.")
        Return result
    End If

    ' A standalone code used alone is valid and must return here; without this exit, "ZERO" would
    ' reach the loop and collect both the combination error and the missing-balance error.
    If strGasCode = CylinderGasComponentsEnum.AIR.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.APPVD.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.GMIS.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.NTRM.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.PRM.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.RGM.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.SRM.ToString OrElse _
            strGasCode = CylinderGasComponentsEnum.ZERO.ToString Then
        Return result
    End If

    Dim gca() As String = Split(strGasCode, ",")
    ' The dictionary is keyed by the entry as written: 1 means the code has been seen once and 2
    ' means its duplicate message was already issued, so a code repeated many times is reported
    ' once. Unrecognised entries are stored here too, so each is reported once and never as a
    ' duplicate.
    Dim gasCodeCounts As New Dictionary(Of String, Integer)
    Dim haveBalnOrBala As Boolean = False
    Dim haveNoOrNo2 As Boolean = False
    Dim haveNox As Boolean = False

    For Each gc As String In gca
        If Not [Enum].IsDefined(GetType(CylinderGasComponentsEnum), gc.Trim()) Then
            If Not gasCodeCounts.ContainsKey(gc) Then
                result.Add(String.Format("'{0}' is not a recognized gas code.", gc))
                gasCodeCounts.Add(gc, 1)
            End If
        Else
            Dim gcEnum As CylinderGasComponentsEnum = CType([Enum].Parse(GetType(CylinderGasComponentsEnum), gc), CylinderGasComponentsEnum)
            If gasCodeCounts.ContainsKey(gc) Then
                If gasCodeCounts(gc) = 1 Then
                    result.Add(String.Format("Code '{0}' is listed multiple times.", gc))
                    gasCodeCounts(gc) = 2
                End If
            Else
                gasCodeCounts.Add(gc, 1)
                ' The checks for each code type run only on a code's first sighting.
                Select Case gcEnum
                    Case CylinderGasComponentsEnum.BALA, CylinderGasComponentsEnum.BALN
                        ' The message fires on the second different balance gas, as in BALA
                        ' followed by BALN; a repeated BALN goes to the duplicate branch instead.
                        If haveBalnOrBala Then
                            result.Add("Only one balance gas (BALN or BALA) is allowed.")
                        End If
                        haveBalnOrBala = True
                    Case CylinderGasComponentsEnum.AIR, CylinderGasComponentsEnum.APPVD, _
                            CylinderGasComponentsEnum.GMIS, CylinderGasComponentsEnum.NTRM, _
                            CylinderGasComponentsEnum.PRM, CylinderGasComponentsEnum.RGM, _
                            CylinderGasComponentsEnum.SRM, CylinderGasComponentsEnum.ZERO
                        ' For example, "AIR,BALN" gets this message for AIR and no other error.
                        result.Add(String.Format("Code '{0}' is not allowed in combination with other codes.", gc))
                    Case CylinderGasComponentsEnum.NOX
                        haveNox = True
                    Case CylinderGasComponentsEnum.NO, CylinderGasComponentsEnum.NO2
                        haveNoOrNo2 = True
                End Select
            End If
        End If
    Next

    ' This check runs after the loop, so NO or NO2 may appear before or after NOX: "NOX,NO,BALN"
    ' passes and "NOX,BALN" fails.
    If haveNox AndAlso Not haveNoOrNo2 Then
        result.Add("Code 'NOX' may only be used with 'NO' and/or 'NO2'.")
    End If

    If Not haveBalnOrBala Then
        result.Add("No balance gas (BALN or BALA) found in list.")
    End If

    Return result
End Function

''' <summary>
''' Nothing or an empty string is returned unchanged; otherwise the text is trimmed, upper-cased
''' with the current culture and stripped of every space, so " co, no2 ,baln" becomes "CO,NO2,BALN".
''' </summary>
Public Function NormalizeGasTypeCodeList(gasList As String) As String
    If String.IsNullOrEmpty(gasList) Then
        Return gasList
    Else
        Return gasList.Trim().ToUpper().Replace(" ", "")
    End If
End Function

''' <summary>
''' This is a case-sensitive substring test on the whole list, with O2 matched only as a whole
''' entry, so the list should be normalised first. AIR counts as containing O2.
''' </summary>
Public Function GasCodeContainsO2(gc As String) As Boolean
    If String.IsNullOrEmpty(gc) Then
        Return False
    End If

    ' Wrapping the list in commas lets ",O2," match only a whole entry: "CO2,BALN" becomes
    ' ",CO2,BALN," and fails, whereas a plain Contains("O2") would have matched inside CO2, NO2 or
    ' SO2.
    If gc.Contains(CylinderGasComponentsEnum.AIR.ToString()) OrElse _
            ("," & gc & ",").Contains("," & CylinderGasComponentsEnum.O2.ToString() & ",") Then
        Return True
    End If

    ' The seven standalone codes other than AIR count as containing every tested gas, and the same
    ' block recurs in the three functions below.
    If gc.Contains(CylinderGasComponentsEnum.APPVD.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.GMIS.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NTRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.PRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.RGM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.SRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.ZERO.ToString()) Then
        Return True
    End If

    Return False
End Function

''' <summary>
''' A plain substring test is enough because no other component name contains "CO2", so "CO,BALN"
''' returns False.
''' </summary>
Public Function GasCodeContainsCO2(gc As String) As Boolean
    If String.IsNullOrEmpty(gc) Then
        Return False
    End If

    If gc.Contains(CylinderGasComponentsEnum.CO2.ToString()) Then
        Return True
    End If

    If gc.Contains(CylinderGasComponentsEnum.APPVD.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.GMIS.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NTRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.PRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.RGM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.SRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.ZERO.ToString()) Then
        Return True
    End If

    Return False
End Function

''' <summary>
''' A list holding NO, NO2 or NOX as a substring returns True, as "NO2,BALN" does, while "N2O,BALN"
''' returns False because N2O contains none of them.
''' </summary>
Public Function GasCodeContainsNX(gc As String) As Boolean
    If String.IsNullOrEmpty(gc) Then
        Return False
    End If

    If gc.Contains(CylinderGasComponentsEnum.NO.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NO2.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NOX.ToString) Then
        Return True
    End If

    If gc.Contains(CylinderGasComponentsEnum.APPVD.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.GMIS.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NTRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.PRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.RGM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.SRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.ZERO.ToString()) Then
        Return True
    End If

    Return False
End Function

''' <summary>
''' No other component name contains "SO2", so the substring test matches only that entry, and AIR
''' does not count here.
''' </summary>
Public Function GasCodeContainsSO2(gc As String) As Boolean
    If String.IsNullOrEmpty(gc) Then
        Return False
    End If

    If gc.Contains(CylinderGasComponentsEnum.SO2.ToString()) Then
        Return True
    End If

    If gc.Contains(CylinderGasComponentsEnum.APPVD.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.GMIS.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.NTRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.PRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.RGM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.SRM.ToString()) OrElse _
            gc.Contains(CylinderGasComponentsEnum.ZERO.ToString()) Then
        Return True
    End If

    Return False
End Function
End Module
