''' <summary>
''' Defines two integer enumerations: auto-output states, with -1 for unknown and 0 for disabled,
''' and application categories starting at 0.
''' </summary>
Public Enum AutoOutputEnabledCompleteEnum As Integer
    Unknown = -1
    Disabled = 0    'No Auto Output enabled
    Enabled = 1
    AutoPrimaryDas = 2
    AutoSecondaryDas = 3
    AutoDahsID = 4
End Enum


#Region " NON-MODIFIABLE ENUMERATIONS!!! "

Public Enum AppCategoryForProcessorAffinityEnum As Integer
    NotApplicable = 0
    IOS = 1
    DM = 2
    RG = 3
    DBE = 4
    DR = 5
End Enum

#End Region
