''' <summary>
''' Two table choices, 0 and 1; Cedar and UserConfig are aliases for them.
''' </summary>
Public Enum ConfigTableEnum
    ConfigTable = 0
    UserConfigTable = 1
    Cedar = ConfigTable
    UserConfig = UserConfigTable
End Enum
