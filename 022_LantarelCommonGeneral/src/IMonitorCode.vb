Namespace Lantarel.Common.General
    ''' <summary>
    ''' Specifies that a class has a Monitor Code.
    ''' </summary>
    Public Interface IMonitorCode
        ''' <summary>
        ''' TermiteStringMC implements this through its MC property.
        ''' </summary>
        Property MC() As MCFunctions.MCEnum
    End Interface
End Namespace
