''' <summary>
''' Data type of a hardware register. Later names of the same value are the spellings other
''' callers use; the first name of each value is the one GetHardwareDataTypeNameForID gives.
''' </summary>
Public Enum HardwareDataTypeID
    None = 0
    Bool = 1
    SINT = 2
    USINT = 3
    INT = 4
    UINT = 5
    DINT = 6
    DoubleWord = 7
    Float = 8
    ''' <summary>Logix strings: 16, 32 and 96 data bytes.</summary>
    [String] = 10
    String32 = 11
    String96 = 12
    ''' <summary>ASCII text held as zero-terminated bytes.</summary>
    Astring = 13
    PackedString = 14
    ''' <summary>Packed byte blocks of 16, 24 and 48 bytes (address.DATA).</summary>
    PackedBytes8_3Val = 15
    PackedBytes12_7Val = 16
    PackedBytes23_15Val = 17

    [Boolean] = Bool
    DiscreteLevel = Bool
    Int8 = SINT
    UInt8 = USINT
    [Byte] = USINT
    SingleInteger = INT
    Word = UINT
    DoubleInteger = DINT
    SinglePrecision = Float
    StringType = [String]
    SimpleMessage = PackedBytes8_3Val
    FixedString = PackedBytes12_7Val
    Locator = PackedBytes23_15Val
End Enum
