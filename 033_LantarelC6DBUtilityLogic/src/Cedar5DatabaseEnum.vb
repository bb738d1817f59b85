''' <summary>
''' Numbers the five databases 1 to 5, so zero, the Integer default, names none of them.
''' </summary>
Public Enum Cedar5DatabaseEnum As Integer
    Cedar5Database_Data = 1
    Cedar5Database_DataShortterm = 2
    Cedar5Database_Config = 3
    Cedar5Database_Alarms = 4
    Cedar5Database_Realtime = 5
End Enum
