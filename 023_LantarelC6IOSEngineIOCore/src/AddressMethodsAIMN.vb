''' <summary>
''' Finds where a single-element hardware address sits inside a block of hardware addresses, giving
''' an array offset and, for UDT blocks, a member index. GetAIMN resets both outputs and dispatches
''' on the PLC type string. GE Series 90 register addresses are compared by register type and
''' number. GEPAC addresses starting with "%" take that same register path, and all other GEPAC
''' addresses go through the symbolic-name parser, which splits off base name, bracketed index and
''' member name. A False result means the element is not in the block, but arrayIndex may already
''' have been changed by then.
''' </summary>
Public Class AddressMethodsAIMN

    Public Shared Function GetAIMN(ByVal plcType As String, _
                                   ByVal singleElementHWAddress As String, _
                                   ByVal blockHWAddress As String, _
                                   ByVal blockHWQty As Integer, _
                                   ByVal blockHWDataType As DataObjects.HardwareDataTypeID, _
                                   ByRef arrayIndex As Integer, _
                                   ByRef memberIndex As Integer) As Boolean
        ' The outputs are reset before dispatch because the Series 90 routine asserts in debug
        ' builds that memberIndex arrives as -1.
        arrayIndex = 0
        memberIndex = -1

        Select Case plcType
            Case "GESERIES90"
                Return GetAIMN_GESERIES90(plcType, singleElementHWAddress, _
                                          blockHWAddress, blockHWQty, blockHWDataType, _
                                          arrayIndex, memberIndex)

            Case "GEPAC"
                Return GetAIMN_GEPAC(plcType, singleElementHWAddress, _
                                     blockHWAddress, blockHWQty, blockHWDataType, _
                                     arrayIndex, memberIndex)

            Case Else
                ' An unrecognised PLC type raises a critical message and then falls through to
                ' return False with the reset outputs.
                C6.Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Critical, _
                                                        "C6IOSCORE-0001", _
                                                        String.Format("PLCType '{0}' not recognized", plcType))
        End Select

        Return False
    End Function

    Private Shared Function GetAIMN_GESERIES90(ByVal plcType As String, _
                                               ByVal singleElementHWAddress As String, _
                                               ByVal blockHWAddress As String, _
                                               ByVal blockHWQty As Integer, _
                                               ByVal blockHWDataType As DataObjects.HardwareDataTypeID, _
                                               ByRef arrayIndex As Integer, _
                                               ByRef memberIndex As Integer) As Boolean
        Debug.Assert(plcType = "GESERIES90", _
                     "[C6IOSCORE-0002] Bad PLC type.")
        Debug.Assert(memberIndex = -1, _
                     "[C6IOSCORE-0003] Member index must be -1.")

        arrayIndex = 0
        memberIndex = -1

        ' A case-insensitive exact match means the element is the block's first entry, so index 0
        ' is returned without parsing.
        If String.Compare(singleElementHWAddress, blockHWAddress, True) = 0 Then
            Return True
        End If

        Dim blockRegType As String = AddressMethodsGE.GetRegisterType(blockHWAddress)
        Dim elemRegType As String = AddressMethodsGE.GetRegisterType(singleElementHWAddress)
        ' GetRegisterType recognises only %R, %M, %T and %W, so any other prefix rejects the pair
        ' here.
        If String.IsNullOrEmpty(blockRegType) OrElse String.IsNullOrEmpty(elemRegType) Then
            Return False
        End If

        If String.Compare(blockRegType, elemRegType) <> 0 Then
            Return False
        End If

        Dim blockRegNum As Integer = AddressMethodsGE.GetRegisterNumber(blockHWAddress)
        Dim elemRegNum As Integer = AddressMethodsGE.GetRegisterNumber(singleElementHWAddress)
        If (blockRegNum = -1) OrElse (elemRegNum = -1) Then
            Return False
        End If

        ' The block covers blockHWQty consecutive registers inclusive: block "%R100" with qty 10
        ' accepts %R100 to %R109, so "%R105" gives arrayIndex 5 and "%R110" fails; a qty of 0 or
        ' less rejects everything not caught by the exact match.
        If (elemRegNum < blockRegNum) OrElse (elemRegNum > blockRegNum + blockHWQty - 1) Then
            Return False
        End If

        arrayIndex = elemRegNum - blockRegNum

        Return True
    End Function

    Private Shared Function GetAIMN_GEPAC(ByVal plcType As String, _
                                          ByVal singleElementHWAddress As String, _
                                          ByVal blockHWAddress As String, _
                                          ByVal blockHWQty As Integer, _
                                          ByVal blockHWDataType As DataObjects.HardwareDataTypeID, _
                                          ByRef arrayIndex As Integer, _
                                          ByRef memberIndex As Integer) As Boolean
        Debug.Assert(plcType = "GEPAC", _
                     "[C6IOSCORE-0004] Bad PLC type.")

        ' A leading "%" marks a register-style address, which is handled by the Series 90 logic
        ' even on a GEPAC device.
        If singleElementHWAddress.Substring(0, 1) = "%" Then
            'it's GESERIES90 style SA
            Return GetAIMN_GESERIES90("GESERIES90", _
                                      singleElementHWAddress, _
                                      blockHWAddress, _
                                      blockHWQty, _
                                      blockHWDataType, _
                                      arrayIndex, memberIndex)
        End If

        If DataObjects.HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(blockHWDataType) Then
            ' The UDT warning is only reported; processing continues into the symbolic parser
            ' regardless.
            C6.Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Moderate, _
                                                    "C6IOSCORE-0005", _
                                                    String.Format("'{0}' is not legal data type for a {1} device. {1} devices do not support reading or writing UDTs.", _
                                                                  DataObjects.HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(blockHWDataType), _
                                                                  plcType))
        End If
        Return GetAIMN_SymbolicAddresses(plcType, _
                                         singleElementHWAddress, _
                                         blockHWAddress, _
                                         blockHWQty, _
                                         blockHWDataType, _
                                         arrayIndex, memberIndex)
    End Function

    Private Shared Function GetAIMN_SymbolicAddresses(ByVal plcType As String, _
                                                      ByVal singleElementHWAddress As String, _
                                                      ByVal blockHWAddress As String, _
                                                      ByVal blockHWQty As Integer, _
                                                      ByVal blockHWDataType As DataObjects.HardwareDataTypeID, _
                                                      ByRef arrayIndex As Integer, _
                                                      ByRef memberIndex As Integer) As Boolean
        arrayIndex = 0
        memberIndex = -1

        ' Check for use of an exact match, not handled by pieces below.
        If StrComp(blockHWAddress, singleElementHWAddress, CompareMethod.Text) = 0 Then
            Return True
        End If

        ' Parse the block HW address to separate the base name and an optional array specifier.
        Dim periodIndex As Integer = blockHWAddress.LastIndexOf("."c)
        Dim bracketIndex As Integer = blockHWAddress.LastIndexOf("["c)

        Dim blockBaseName As String
        Dim blockBaseArrayMin As Integer = -1
        ' A bracket counts as the block's array specifier only if it is not the first character
        ' and lies after the last period, so it belongs to the final name segment.
        If (bracketIndex <> 0) AndAlso (bracketIndex > periodIndex) Then
            ' The HW address does contain an array specifier.
            blockBaseName = blockHWAddress.Substring(0, bracketIndex)

            ' CInt throws if the bracketed text is not numeric, unlike the element index below,
            ' which uses TryParse and returns False.
            blockBaseArrayMin = CInt(ZZStringMethods.ExtractEnclosedString(blockHWAddress, "[", "]", bracketIndex, -1, True))
        Else
            ' The HW address doesn't contain an array specifier.
            blockBaseName = blockHWAddress
            blockBaseArrayMin = -1
        End If

        ' The element address must start with the block address...
        If singleElementHWAddress.StartsWith(blockBaseName, StringComparison.OrdinalIgnoreCase) = False Then
            Return False
        End If

        ' ...followed by either a '[' or a '.'.
        If singleElementHWAddress.Length <= blockBaseName.Length Then Return False
        Dim s As String = singleElementHWAddress.Substring(blockBaseName.Length, 1)
        Debug.Assert(String.IsNullOrEmpty(s) = False, _
                     "[C6IOSCORE-0006]")
        If (s <> "[") AndAlso (s <> ".") Then Return False

        periodIndex = -1
        Dim elementBaseArrayMin As Integer
        ' A period directly after the name means a member of the first element. A block starting
        ' above the first element cannot hold it.
        If s = "." Then
            ' No array spec or [n] specified on this address.
            If blockBaseArrayMin > 0 Then Return False
            arrayIndex = 0
            periodIndex = blockBaseName.Length

        Else
            ' An array spec is specified on this address.
            ' Extract the min.
            s = ZZStringMethods.ExtractEnclosedString(singleElementHWAddress, "[", "]", blockBaseName.Length, -1, True)
            If Integer.TryParse(s, elementBaseArrayMin) = False Then Return False
            ' A block without an array specifier is treated as starting at index 0 for the range
            ' test.
            If blockBaseArrayMin = -1 Then blockBaseArrayMin = 0

            ' Now check whether the min and min+qty-1 are also referenced.
            If (elementBaseArrayMin < blockBaseArrayMin) OrElse (elementBaseArrayMin > blockBaseArrayMin + blockHWQty - 1) Then Return False

            ' Finally, we have to check if there is a member reference present at the end of the SA-specified address.
            ' If so, the blockHWDataType must be consistent with that.
            arrayIndex = elementBaseArrayMin - blockBaseArrayMin

            bracketIndex = singleElementHWAddress.IndexOf("]"c, blockBaseName.Length)

            ' Text after the closing bracket is checked only when the bracket is not the last
            ' character, and only a following "." marks a member; in the example the "." at
            ' position 7 becomes periodIndex.
            If bracketIndex < singleElementHWAddress.Length - 1 Then
                Dim sep As String = singleElementHWAddress.Substring(bracketIndex + 1, 1)
                If sep = "." Then
                    periodIndex = bracketIndex + 1
                End If
            End If

        End If

        ' Without a member name, the address only fits a non-UDT block, and memberIndex stays -1.
        If periodIndex = -1 Then
            'No member specified. Therefore the blockHWDataType must not be a UDT.
            If DataObjects.HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(blockHWDataType) Then
                Debug.Assert(False, _
                             String.Format("[C6IOSCORE-0007] Hardware data type functions say data type '{0}' is a UDT, but address '{1}' is not for a UDT.", _
                                           DataObjects.HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(blockHWDataType), singleElementHWAddress))
                Return False
            End If

            memberIndex = -1

            Return True
        End If

        ' Member specified. 
        ' First ensure that this is consistent with the DT of the block.
        If DataObjects.HardwareDataTypeFunctions.IsHardwareDataTypeIDaUDT(blockHWDataType) = False Then
            Debug.Assert(False, _
                         String.Format("[C6IOSCORE-0008] Hardware data type functions say data type '{0}' is not a UDT, but address '{1}' is for a UDT.", _
                                       DataObjects.HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(blockHWDataType), singleElementHWAddress))
            Return False
        End If

        ' Everything after the separating period is the member name, such as "Level" in the
        ' example.
        Dim memberBaseName As String = singleElementHWAddress.Substring(periodIndex + 1)
        memberIndex = -1

        ' Set up test object.
        Dim udtObj As Object = DataObjects.HardwareDataTypeFunctions.GetNewInstanceForHardwareDataType(blockHWDataType)
        If GetType(DataObjects.IUDT).IsAssignableFrom(udtObj.GetType) Then
            Dim udt As DataObjects.IUDT = DirectCast(udtObj, DataObjects.IUDT)
            memberIndex = udt.GetIndexOfMemberName(memberBaseName)
            ' A member name the UDT does not know gives -1 and a False result, leaving arrayIndex
            ' already set.
            If memberIndex = -1 Then Return False

        Else
            Debug.Assert(False, _
                         String.Format("[C6IOSCORE-0009] Hardware data type functions say data type '{0}' is a UDT, but the class does not implement IUDT. (Address '{1}')", _
                                       DataObjects.HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(blockHWDataType), singleElementHWAddress))
            Return False
        End If

        Return True
    End Function

End Class
