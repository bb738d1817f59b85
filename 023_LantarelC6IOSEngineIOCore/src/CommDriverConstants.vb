''' <summary>
''' Default timeouts for the AB TCP and GE SRTP drivers: 2500 for connecting, 2000 per transaction.
''' </summary>
Module CommDriverConstants
    Public Const cABTcpDefaultTimeoutConnection As Integer = 2500
    Public Const cABTcpDefaultTimeoutTransaction As Integer = 2000

    Public Const cGESrtpDefaultTimeoutConnection As Integer = 2500
    Public Const cGESrtpDefaultTimeoutTransaction As Integer = 2000

End Module
