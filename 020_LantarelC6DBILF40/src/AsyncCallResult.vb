' Carries the outcome of an asynchronous call: a result code and, optionally, the exception behind
' it. Both are fixed in the constructor and read-only afterwards.
Option Explicit On
Option Strict On

Public Class AsyncCallResult

    Public Enum AsyncCallResultEnum
        Unknown = 0
        Success = 1
        ApplicationException = -1
        SqlError = -2
        SqlLockout = -3
        SqlCallException = -4
        ''' <summary>The sync was locked by another run, so the call did nothing.</summary>
        NoWorkToDo = SqlLockout
        ''' <summary>
        ''' The aliases reuse existing codes (-3 and -4), so NoWorkToDo equals SqlLockout and a
        ''' Select Case cannot tell them apart.
        ''' </summary>
        ExceptionErrorInStoredProcedure = SqlCallException
    End Enum


    Public ReadOnly Property Result As AsyncCallResultEnum

    Public ReadOnly Property Exception As Exception

    Public Sub New(ByVal result As AsyncCallResultEnum)
        Me.Result = result
        Me.Exception = Nothing
    End Sub

    Public Sub New(ByVal result As AsyncCallResultEnum, ByVal ex As Exception)
        Me.Result = result
        Me.Exception = ex
    End Sub

End Class
