Imports System.Reflection

''' <summary>
''' Names and families of the hardware data types.
''' </summary>
Public Class HardwareDataTypeFunctions

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any spelling of a member, in any case; unknown or empty text gives None.
    ''' </summary>
    Public Shared Function GetHardwareDataTypeIDForName(ByVal name As String) As HardwareDataTypeID
        Dim id As HardwareDataTypeID
        If String.IsNullOrEmpty(name) OrElse IsNumeric(name) OrElse Not [Enum].TryParse(name.Trim(), True, id) Then
            Return HardwareDataTypeID.None
        End If
        Return id
    End Function

    ''' <summary>
    ''' The first declared name of the value, or the number when the value has no name.
    ''' </summary>
    Public Shared Function GetHardwareDataTypeNameForID(ByVal id As HardwareDataTypeID) As String
        For Each f As FieldInfo In GetType(HardwareDataTypeID).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If CType(f.GetValue(Nothing), HardwareDataTypeID) = id Then Return f.Name
        Next
        Return CInt(id).ToString()
    End Function

    ''' <summary>
    ''' No hardware data type here is a user-defined (multi-member) type.
    ''' </summary>
    Public Shared Function IsHardwareDataTypeIDaUDT(ByVal id As HardwareDataTypeID) As Boolean
        Return False
    End Function

    Public Shared Function IsHardwareDataTypeALogixString(ByVal id As HardwareDataTypeID) As Boolean
        Select Case id
            Case HardwareDataTypeID.String, HardwareDataTypeID.String32, HardwareDataTypeID.String96
                Return True
        End Select
        Return False
    End Function

    Public Shared Function IsHardwareDataTypeAnyString(ByVal id As HardwareDataTypeID) As Boolean
        Select Case id
            Case HardwareDataTypeID.Astring, HardwareDataTypeID.PackedString,
                 HardwareDataTypeID.PackedBytes8_3Val, HardwareDataTypeID.PackedBytes12_7Val, HardwareDataTypeID.PackedBytes23_15Val
                Return True
        End Select
        Return IsHardwareDataTypeALogixString(id)
    End Function

    Public Shared Function IsHardwareDataTypeAnIntegerRealOrBool(ByVal id As HardwareDataTypeID) As Boolean
        Select Case id
            Case HardwareDataTypeID.Bool, HardwareDataTypeID.SINT, HardwareDataTypeID.USINT, HardwareDataTypeID.INT,
                 HardwareDataTypeID.UINT, HardwareDataTypeID.DINT, HardwareDataTypeID.DoubleWord, HardwareDataTypeID.Float
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' A new, empty value of the .NET type that holds one element of the hardware type.
    ''' </summary>
    Public Shared Function GetNewInstanceForHardwareDataType(ByVal id As HardwareDataTypeID) As Object
        Select Case id
            Case HardwareDataTypeID.Bool : Return False
            Case HardwareDataTypeID.SINT : Return CSByte(0)
            Case HardwareDataTypeID.USINT : Return CByte(0)
            Case HardwareDataTypeID.INT : Return CShort(0)
            Case HardwareDataTypeID.UINT : Return CUShort(0)
            Case HardwareDataTypeID.DINT : Return 0
            Case HardwareDataTypeID.DoubleWord : Return CUInt(0)
            Case HardwareDataTypeID.Float : Return 0.0F
            Case HardwareDataTypeID.None : Return Nothing
        End Select
        Return String.Empty
    End Function

End Class
