''' <summary>How an interval's firing is enabled when it is added.</summary>
Public Enum EnabledEnum
    ''' <summary>Fires while its own Enabled is True.</summary>
    Enabled = 0
    ''' <summary>Fires while its own Enabled is True and its parent instance, when that is an
    ''' interval, is enabled too.</summary>
    IfParentInstanceIsEnabled = 1
End Enum
