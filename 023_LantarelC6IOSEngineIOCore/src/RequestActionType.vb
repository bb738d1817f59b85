Public Enum RequestActionType
    Unknown = 0

    'Read actions
    Read = 11
    ReadMulti = 12
    ReadHDR = 13

    ''' <summary>
    ''' Each simulated action is its real action plus 1000. For example, Read 11 pairs with
    ''' SimulateRead 1011.
    ''' </summary>
    SimulateRead = 1011
    SimulateReadMulti = 1012
    SimulateReadHDR = 1013


    'Write actions
    Write = 21
    SimulateWrite = 1021

    'Marker action
    Marker = 30
End Enum
