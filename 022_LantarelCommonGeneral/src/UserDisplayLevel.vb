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
        ''' <summary>
        ''' YesWithMsgBox (3) is the largest value; every alias below maps to one of 0 through 3.
        ''' </summary>
        [YesWithMsgBox] = 3
        ''' <summary>
        ''' Aliases share values with the four base members, so Enum.Parse of a name such as
        ''' Developer yields the same value as [No].
        ''' </summary>
        User = [Yes]
        All = [Yes]
        ''' <summary>
        ''' Normal, High and UserError also name SeverityLevel members, with unrelated values.
        ''' </summary>
        Normal = [Yes]
        Administrator = [Yes]
        None = [No]
        Developer = [No]
        ReferenceStandard = [Yes]
        UserActionRequired = [YesWithEmphasis]
        High = [YesWithEmphasis]
        BothUserAndAuditor = [Yes]
        Always = [Yes]
        Technical = [No]
        Advanced = [No]
        NMY = [No]
        ErrorMsgBox = [YesWithMsgBox]
        DetailedErrorsOnly = [No]
        DetailedInfoOnly = [No]
        Detailed = [No]
        Medium = [Yes]
        Low = [No]
        FieldEngineer = [No]
        TechnicalCustomerSupport = [No]
        Lab = [No]
        General = [Yes]
        Supervisor = [Yes]
        [Operator] = [Yes]
        UserError = [YesWithEmphasis]
        Summary = [Yes]
        Standard = [Yes]
        Customer = [Yes]
        Basic = [Yes]
        Intermediate = [Yes]
        Simple = [Yes]
        End_User = [Yes]
        u1_UserError = [YesWithEmphasis]
        u3_EmployeeError = [No]
        Gui = [YesWithMsgBox]
        AlwaysToUser = [YesWithMsgBox]
        ErrorToUser = [YesWithEmphasis]
        NeverToUser = [No]
        Urgent = [YesWithMsgBox]
        DebugPopup = [YesWithMsgBox]
        DialogBox = [YesWithMsgBox]
        AlertBox = [YesWithMsgBox]
        ''' <summary>
        ''' This LogOnly is 0, while SeverityLevel.LogOnly is 6; converting one enum to the other by
        ''' value does not keep the name.
        ''' </summary>
        LogOnly = [No]
        BreezeRaiseUserMessageWithMsgBox = [YesWithMsgBox]
        BreezeRaiseUserMessageHighlighted = [YesWithEmphasis]
        RecordInLogOnly = [No]
        StandOut = [YesWithEmphasis]
        FullyHandled = [YesWithMsgBox]
        ''' <summary>
        ''' A member appended without a value would take NoDisplay + 1 = 1, the same as [Yes].
        ''' </summary>
        NoDisplay = [No]
    End Enum
End Namespace
