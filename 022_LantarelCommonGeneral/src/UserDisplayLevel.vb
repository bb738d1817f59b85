Namespace Lantarel.Common.General
    ''' <summary>
    ''' Message display values.
    ''' </summary>
    Public Enum UserDisplayLevel
        ''' <summary>
        ''' The values are explicit, so reordering the members keeps their numbers.
        ''' </summary>
        [No] = 0
        [Yes] = 1
        [YesWithEmphasis] = 2
        [YesWithMsgBox] = 3
        User = [Yes]
        All = [Yes]
    End Enum
End Namespace
