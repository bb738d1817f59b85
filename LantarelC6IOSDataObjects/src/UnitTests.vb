''' <summary>
''' Checks, in DEBUG builds only, that each HardwareDataTypeID value maps to its name and back
''' unchanged.
''' </summary>
Public Module UnitTests

    <Conditional("DEBUG")>
    Public Sub RunUnitTests()
        For Each id As HardwareDataTypeID In [Enum].GetValues(GetType(HardwareDataTypeID))
            Debug.Assert(HardwareDataTypeFunctions.GetHardwareDataTypeIDForName(HardwareDataTypeFunctions.GetHardwareDataTypeNameForID(id)) = id, "IOSDO-0001")
        Next
    End Sub

End Module
