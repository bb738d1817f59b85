' Wraps SQL Server calls so that each failure is reported through MessageRaising with a ZZ- code
' and returned as Nothing or False instead of thrown. The synchronous executors take the
' connection and reader ByRef so that a caller can reuse one connection across calls. Their
' connString overloads drop a connection that is not open, open a new one through
' GetNewConnection, then hand off to the cn overloads that run the command. The async executors
' open a fresh connection through GetNewConnectionAsync on each call and close it before
' returning.
Imports System.Data.SqlClient
Imports Lantarel.C6.Messages

Friend Class ZZDatabaseMethods

  Private Sub New()
  End Sub

  <Conditional("DEBUG")>
  Public Shared Sub RunUnitTests()
  End Sub

  ''' <summary>
  ''' Returns an open connection or Nothing; a string of only spaces counts as blank, and failures
  ''' to construct and to open are reported under separate codes (ZZ-0192 and ZZ-0193).
  ''' </summary>
  Public Shared Function GetNewConnection(ByVal connString As String, ByVal readWriteAccessRequested As Boolean) As IDbConnection
    If String.IsNullOrEmpty(connString) OrElse String.IsNullOrEmpty(connString.Trim) Then
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0191", "Cannot open connection for blank connection string")
      Return Nothing
    End If
    Dim cn As IDbConnection

    Try
      cn = New SqlConnection(connString)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0192", $"Connection string is invalid; {ex.Message}")
      Return Nothing
    End Try

    Try
      cn.Open()
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0193", $"Cannot connect to database; {ex.Message}")
      Return Nothing
    End Try

    Return cn

  End Function

  ''' <summary>
  ''' After this call the caller owns cn and dr and must close them; passing the same cn variable
  ''' back in reuses it for as long as it stays open.
  ''' </summary>
  Public Shared Function ExecuteCommandAndReturnDataReader(ByVal cmd As IDbCommand, ByVal connString As String, ByRef cn As IDbConnection, ByRef dr As IDataReader, Optional commandBehavior As CommandBehavior = CommandBehavior.Default) As Boolean
    Debug.Assert(cmd IsNot Nothing, "ZZ-0194")
    Debug.Assert(dr Is Nothing, "ZZ-0195")
    ' In release builds the assert is compiled away, so a leftover reader is closed here before dr
    ' is reassigned.
    If dr IsNot Nothing Then
      dr.Close()
      dr = Nothing
    End If

    Try
      ' A connection closed by an earlier failed call (State = Closed after ZZ-0200) is disposed
      ' and set to Nothing, so a new one is opened below.
      If cn IsNot Nothing AndAlso cn.State <> ConnectionState.Open Then
        cn.Close()
        cn.Dispose()
        cn = Nothing
      End If
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0196", $"Error closing connection; {ex.Message}")
    End Try

    If cn Is Nothing Then
      cn = GetNewConnection(connString, False)
    End If

    If cn Is Nothing Then Return False

    Return ExecuteCommandAndReturnDataReader(cmd, cn, dr, commandBehavior)

  End Function
  ''' <summary>
  ''' Sets dr only on success; on failure it closes cn but leaves the variable pointing at it, which
  ''' the connString overload later sees as not open and replaces.
  ''' </summary>
  Public Shared Function ExecuteCommandAndReturnDataReader(ByVal cmd As IDbCommand, ByVal cn As IDbConnection, ByRef dr As IDataReader, Optional commandBehavior As CommandBehavior = CommandBehavior.Default) As Boolean
    Debug.Assert(cmd IsNot Nothing, "ZZ-0197")
    Debug.Assert(cn IsNot Nothing, "ZZ-0198")

    If dr IsNot Nothing Then
      dr.Close()
      dr = Nothing
    End If

    If cn Is Nothing Then Return False

    Try
      cmd.Connection = cn
      ' With CommandBehavior.CloseConnection, closing dr would also close cn; with Default the
      ' caller must close both.
      dr = cmd.ExecuteReader(commandBehavior)
      Return True
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0199", $"Error executing command or getting recordset; {ex.Message}")
    End Try

    Try
      cn.Close()
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0200", $"Error closing connection; {ex.Message}")
    End Try
    Return False

  End Function

  ''' <summary>
  ''' Handles the connection the same way as the reader overload; scalar is Nothing whenever False
  ''' is returned.
  ''' </summary>
  Public Shared Function ExecuteCommandAndReturnScalar(ByVal cmd As IDbCommand, ByVal connString As String, ByRef cn As IDbConnection, ByRef scalar As Object) As Boolean

    Debug.Assert(cmd IsNot Nothing, "ZZ-0201")

    scalar = Nothing
    Try
      If cn IsNot Nothing AndAlso cn.State <> ConnectionState.Open Then
        cn.Close()
        cn.Dispose()
        cn = Nothing
      End If
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0202", $"Error closing connection; {ex.Message}")
    End Try

    If cn Is Nothing Then
      cn = GetNewConnection(connString, False)
    End If

    If cn Is Nothing Then Return False

    Return ExecuteCommandAndReturnScalar(cmd, cn, scalar)

  End Function
  Public Shared Function ExecuteCommandAndReturnScalar(ByVal cmd As IDbCommand, ByVal cn As IDbConnection, ByRef scalar As Object) As Boolean

    Debug.Assert(cmd IsNot Nothing, "ZZ-0203")

    ' Cleared first so a failed call never leaves a value from an earlier call; a True result can
    ' still carry Nothing (no rows) or DBNull (a null value).
    scalar = Nothing

    If cn Is Nothing Then Return False

    Try
      cmd.Connection = cn
      scalar = cmd.ExecuteScalar()
      Return True
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0204", $"Error executing command or getting recordset; {ex.Message}")
    End Try

    Try
      cn.Close()
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0205", $"Error closing connection; {ex.Message}")
    End Try
    Return False

  End Function

  ''' <summary>
  ''' Returns a stored-procedure command bound to cn, or Nothing when cn is not a SqlConnection,
  ''' because the CType cast then throws and is caught.
  ''' </summary>
  Public Shared Function GetNewCommandForStoredProcedure(ByVal cn As IDbConnection, ByVal storedProcedureName As String) As IDbCommand

    Dim cmd As SqlCommand

    Try
      cmd = New SqlCommand
      cmd.Connection = CType(cn, SqlConnection)
      cmd.CommandType = CommandType.StoredProcedure
      cmd.CommandText = storedProcedureName
      Return cmd
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0206", $"Could not create command instance; {ex.Message}")
    End Try

    Return Nothing

  End Function

  ''' <summary>
  ''' Opens and closes its own connection, overwriting cmd.Connection; returns True only when
  ''' ExecuteNonQueryAsync completes without error.
  ''' </summary>
  Public Shared Async Function ExecuteCommandNonQueryAsync(ByVal cmd As SqlCommand, ByVal connString As String) As Task(Of Boolean)
    Debug.Assert(cmd IsNot Nothing, "ZZ-0210")

    Dim cn As SqlConnection = Nothing
    Try
      cn = Await GetNewConnectionAsync(connString, False)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0211", $"Error getting new connection; {ex.Message}")
      Return False
    End Try
    If cn Is Nothing Then Return False

    Try
      cmd.Connection = cn
      ' ConfigureAwait(False) lets the rest of the method, including the Finally close, run
      ' without returning to the caller's context.
      Await cmd.ExecuteNonQueryAsync.ConfigureAwait(False)
      Return True
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0212", $"Error executing command; {ex.Message}")
      Return False
    Finally
      If cn IsNot Nothing Then
        Try
          cn.Close()
        Catch ex As Exception
          MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0213", $"Error closing connection; {ex.Message}")
        End Try
      End If
    End Try

  End Function

  ''' <summary>
  ''' Returns the scalar, Nothing, or, when returnExceptionIfError is True, the caught Exception
  ''' itself, so callers using that flag must test TypeOf result Is Exception; a blank connection
  ''' string still yields Nothing, because GetNewConnectionAsync reports it without throwing.
  ''' </summary>
  Public Shared Async Function ExecuteCommandAndReturnScalarAsync(ByVal cmd As SqlCommand, ByVal connString As String, ByVal returnExceptionIfError As Boolean) As Task(Of Object)
    Debug.Assert(cmd IsNot Nothing, "ZZ-0217")

    Dim cn As SqlConnection = Nothing
    Try
      cn = Await GetNewConnectionAsync(connString, False)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0218", $"Error getting new connection; {ex.Message}")
      If returnExceptionIfError Then
        Return ex
      Else
        Return Nothing
      End If
    End Try
    If cn Is Nothing Then Return Nothing

    Try
      cmd.Connection = cn
      Return Await cmd.ExecuteScalarAsync.ConfigureAwait(False)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0219", $"Error executing command; {ex.Message}")
      If returnExceptionIfError Then
        Return ex
      Else
        Return Nothing
      End If
    Finally
      If cn IsNot Nothing Then
        Try
          cn.Close()
        Catch ex As Exception
          MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0220", $"Error closing connection; {ex.Message}")
        End Try
      End If
    End Try

  End Function

  ''' <summary>
  ''' Async counterpart of GetNewConnection that returns a SqlConnection, which the async command
  ''' methods need.
  ''' </summary>
  Public Shared Async Function GetNewConnectionAsync(ByVal connString As String, ByVal readWriteAccessRequested As Boolean) As Task(Of SqlConnection)
    If String.IsNullOrEmpty(connString) OrElse String.IsNullOrEmpty(connString.Trim) Then
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0207", "Cannot open connection for blank connection string")
      Return Nothing
    End If

    Dim cn As SqlConnection
    Try
      cn = New SqlConnection(connString)
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0208", $"Connection string is invalid; {ex.Message}")
      Return Nothing
    End Try

    Try
      Await cn.OpenAsync.ConfigureAwait(False)
      Return cn
    Catch ex As Exception
      MessageRaising.RaiseMessage(SeverityLevel.Error, "ZZ-0209", $"Cannot connect to database; {ex.Message}")
      Return Nothing
    End Try

  End Function

End Class
