''' <summary>
''' Integer-backed setting state: -1 unknown, 0 disabled, 1 enabled, 2 to 4 automatic variants.
''' </summary>
Public Enum AutoOutputEnabledCompleteEnum As Integer

    Unknown = -1

    Disabled = 0

    Enabled = 1

    AutoPrimaryDas = 2

    AutoSecondaryDas = 3

    AutoDahsID = 4

End Enum
