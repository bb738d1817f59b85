' Converts the reference-method and probe-type enum values into display text and converts that
' text back into enum values. Each UserFriendlyEnumText overload produces text that the matching
' FromFriendlyText function is built to reverse: a leading "Item" is stripped and later restored,
' and a comma inserted into NOx reference codes is later removed. The parsers return the enum's
' zero value when the text is empty or names no defined member.
Option Strict On

Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Common.General.EnumHelpers

Imports Lantarel.Breeze.EmissionsMain.PubProfPlotHelper
Imports Lantarel.Breeze.QACertMain.DataPrep_F_Factor
Imports Lantarel.Breeze.EmissionsMain
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.QACertMain

    Public Module QACertMainCommon

        Public Function UserFriendlyEnumText(ByVal refMethod As CO2OrO2ReferenceMethodType) As String
            Dim result As String = Lantarel.Common.General.FirstEnumName(refMethod)
            ' The check ignores case, and Remove(0, 4) drops exactly the four prefix characters,
            ' so "ItemX" becomes "X".
            If (result.ToUpper.StartsWith("ITEM")) Then
                result = result.Remove(0, 4)
            End If

            Return result
        End Function

        Public Function UserFriendlyEnumText(ByVal refMethod As RefMethodCodeType) As String
            Dim result As String = Lantarel.Common.General.FirstEnumName(refMethod)

            If (result.ToUpper.StartsWith("ITEM")) Then
                result = result.Remove(0, 4)
            End If

            ' Only codes that IsRefCodeForSystem reports as NOx get the comma split; all other
            ' codes return the prefix-stripped name.
            If DataPrep_RATA.IsRefCodeForSystem(refMethod, DataPrep_RATA.SystemTypeCodeEnum.NOx) = True Then
                Dim gasCodeText As String = ""
                Dim lstGasTypeNames As String() = System.Enum.GetNames(GetType(CO2OrO2ReferenceMethodType))
                For Each gasType As String In lstGasTypeNames
                    ' Skips any name that FirstEnumName does not return for that name's own parsed
                    ' value, so only one name per value is compared.
                    If Lantarel.Common.General.FirstEnumName(DirectCast(System.Enum.Parse(GetType(CO2OrO2ReferenceMethodType), gasType), System.Enum)) <> gasType Then Continue For
                    If (gasType.ToUpper().StartsWith("ITEM")) Then
                        gasType = gasType.Remove(0, 4)
                    End If
                    If Not String.IsNullOrEmpty(gasType) Then
                        ' Matching stops at the first diluent name, in declaration order, that
                        ' ends the result.
                        If result.EndsWith(gasType) Then
                            gasCodeText = gasType
                            Exit For
                        End If
                    End If
                Next
                If Not String.IsNullOrEmpty(gasCodeText) Then
                    ' The matched suffix is cut off and added back after a comma, so a result "AB"
                    ' with gas name "B" becomes "A,B".
                    result = result.Remove(result.Length - gasCodeText.Length, gasCodeText.Length)
                    result = String.Concat(result, ",", gasCodeText)
                End If
            End If

            Return result
        End Function

        Public Function UserFriendlyEnumText(ByVal probeCode As ProbeTypeCodeType) As String
            Dim result As String

            Select Case probeCode
                Case ProbeTypeCodeType.PRANDT1, ProbeTypeCodeType.PRISM, ProbeTypeCodeType.SPHERE
                    result = probeCode.ToString()

                Case ProbeTypeCodeType.SA 'this is forced for 2.0-check-2.2
                    result = "TYPE-SA"

                Case ProbeTypeCodeType.PRISMT 'this is forced for 2.0-check-2.2
                    result = "PRISM-T"

                Case ProbeTypeCodeType.SM
                    result = "TYPE-SM"

                ' Any probe code not listed above yields an empty string.
                Case Else
                    result = ""

            End Select

            Return result
        End Function

        Public Function DiluentRefMethodEnumFromFriendlyText(ByVal str As String) As CO2OrO2ReferenceMethodType
            ' Stays at the zero value unless the text names a defined member.
            Dim myEnum As CO2OrO2ReferenceMethodType = CType(0, CO2OrO2ReferenceMethodType)
            Dim strToParse As String = str

            If (String.IsNullOrEmpty(str) = True) Then
                Return CType(0, CO2OrO2ReferenceMethodType)
            End If

            ' Substring is safe here because empty input has already returned. The prefix added
            ' here reverses the one removed in UserFriendlyEnumText.
            If (IsNumeric(strToParse.Substring(0, 1)) = True) Then
                'add a fake Title to it that allows the enum to parse correctly, example, "Item1" for 1
                strToParse = String.Concat("Item", strToParse)
            End If

            ' IsDefined matches the name case-sensitively, so text with different casing falls
            ' back to the zero value.
            If System.Enum.IsDefined(GetType(CO2OrO2ReferenceMethodType), strToParse) Then
                myEnum = CType(CO2OrO2ReferenceMethodType.Parse(GetType(CO2OrO2ReferenceMethodType), strToParse), CO2OrO2ReferenceMethodType)
            End If

            Return myEnum
        End Function

        Public Function RefMethodEnumFromFriendlyText(ByVal str As String) As RefMethodCodeType
            Dim myEnum As RefMethodCodeType = CType(0, RefMethodCodeType)
            Dim strToParse As String = str

            If (String.IsNullOrEmpty(str) = True) Then
                Return CType(0, RefMethodCodeType)
            End If

            If (IsNumeric(strToParse.Substring(0, 1)) = True) Then
                'add a fake Title to it that allows the enum to parse correctly, example, "Item1" for 1
                strToParse = String.Concat("Item", strToParse)
            End If
            'remove any commas
            strToParse = strToParse.Replace(",", "")
            ' Stripping commas undoes the NOx split, so "A,B" parses as "AB".
            If System.Enum.IsDefined(GetType(RefMethodCodeType), strToParse) Then
                myEnum = CType(RefMethodCodeType.Parse(GetType(RefMethodCodeType), strToParse), RefMethodCodeType)
            End If

            Return myEnum
        End Function

        Public Function ProbeTypeEnumFromFriendlyText(ByVal str As String) As ProbeTypeCodeType
            Dim myEnum As ProbeTypeCodeType = CType(0, ProbeTypeCodeType)

            If (String.IsNullOrEmpty(str) = True) Then
                Return CType(0, ProbeTypeCodeType)
            End If

            ' Hyphens are removed so that display text such as "PRISM-T" maps back to the member
            ' name PRISMT.
            Dim strToParse As String = str.Replace("-", "")

            If System.Enum.IsDefined(GetType(ProbeTypeCodeType), strToParse) Then
                myEnum = CType(ProbeTypeCodeType.Parse(GetType(ProbeTypeCodeType), strToParse), ProbeTypeCodeType)
            End If

            Return myEnum
        End Function

    End Module

End Namespace
