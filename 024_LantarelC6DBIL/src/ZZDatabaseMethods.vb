Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Lantarel.C6.Messages
Imports Lantarel.C6.Messages.MessageRaising
Imports System.Diagnostics
Imports Lantarel

''' <summary>
''' Holds only shared helpers. The private constructor keeps the class from being instantiated.
''' </summary>
Friend Class ZZDatabaseMethods

    Private Sub New()
    End Sub

    Shared Sub New()
    End Sub

#Region " Get Connection "
    ''''''''''''''''''''''''''''''''''' Get Connection ''''''''''''''''''''''''''''''''''''''''''
    '' Purpose: Provides connection to the data store                            ''
    '''''''
    ' Creates a new connection, opens it and returns it on success; Nothing on Failure
    Public Shared Function GetNewConnection(ByVal connString As String, ByVal readWriteAccessRequested As Boolean) As IDbConnection
        ' Check connection string
        If String.IsNullOrEmpty(connString) OrElse String.IsNullOrEmpty(connString.Trim) Then
            ' A string holding only whitespace is refused as blank too.
            RaiseMessage(SeverityLevel.Error, "ZZ-0191", "Cannot open connection for blank connection string")
            Return Nothing
        End If
        Dim cn As IDbConnection
        ' Create connection
        Try
            ' Building SqlConnection parses the string and throws on an unknown keyword or a
            ' bad format. No server is contacted yet.
            cn = New SqlConnection(connString)
        Catch exc As Exception
            RaiseMessage(SeverityLevel.Error, "ZZ-0192", String.Format("Connection string is invalid; {0}", exc.Message))
            Return Nothing
        End Try
        ' Open connection
        Try
            cn.Open()
            ' The caller owns the open connection and must close it.
            Return cn
        Catch exc As Exception
            RaiseMessage(SeverityLevel.Error, "ZZ-0193", String.Format("Cannot connect to database; {0}", exc.Message))
            Return Nothing
        End Try
    End Function
    ''''''''''''''''''''''''''''''''' End of Get Connection '''''''''''''''''''''''''''''''''''''
#End Region

#Region " Command Execution"
    ''''''''''''''''''''''''''''''''''' Command Execution ''''''''''''''''''''''''''''''''''''''
    '' Purpose: Executes the commands against the datastore                                ''
    '''''''
    ' Executes a command and returns a DataReader on success; False on Failure
    Public Shared Function ExecuteCommandAndReturnDataReader(ByVal cmd As IDbCommand, ByVal connString As String, ByRef cn As IDbConnection, ByRef dr As IDataReader, Optional ByVal commandBehavior As CommandBehavior = CommandBehavior.Default) As Boolean
        ' Asserts act only in DEBUG builds. In release a non-Nothing dr is still closed below.
        Debug.Assert(cmd IsNot Nothing, "ZZ-0194")
        Debug.Assert(dr Is Nothing, "ZZ-0195")

        ' Close older versions of DataReader 
        If dr IsNot Nothing Then
            dr.Close()
            dr = Nothing
        End If
        ' Close the connection
        Try
            If cn IsNot Nothing Then
                ' An open connection is reused as is. Any other state is closed, disposed and
                ' cleared, so that a new connection is made.
                If cn.State <> ConnectionState.Open Then
                    cn.Close()
                    cn.Dispose()
                    cn = Nothing
                End If
            End If
        Catch exc As Exception
            ' If closing throws, cn stays set and no new connection is opened, so the command
            ' then runs against the old one.
            RaiseMessage(SeverityLevel.Error, "ZZ-0196", String.Format("Error closing connection; {0}", exc.Message))
        End Try
        ' Create a new connection if needed
        If cn Is Nothing Then
            ' cn is ByRef, so the caller receives the new connection and owns it.
            cn = GetNewConnection(connString, False)
        End If
        ' Exit if connection is not established
        If cn Is Nothing Then
            Return False
        End If
        ' Execute the command with the connnection that should be available from this point on
        Return ExecuteCommandAndReturnDataReader(cmd, cn, dr, commandBehavior)
    End Function
    ' Executes a command and returns a DataReader on success; False on Failure
    Public Shared Function ExecuteCommandAndReturnDataReader(ByVal cmd As IDbCommand, ByVal cn As IDbConnection, ByRef dr As IDataReader, Optional ByVal commandBehavior As CommandBehavior = CommandBehavior.Default) As Boolean
        Debug.Assert(cmd IsNot Nothing, "ZZ-0197")
        ' Asserted only in DEBUG. A Nothing cn makes the method return False below with no
        ' message.
        Debug.Assert(cn IsNot Nothing, "ZZ-0198")

        ' Close older versions of DataReader 
        If dr IsNot Nothing Then
            dr.Close()
            dr = Nothing
        End If
        ' Execute the command with the connnection that should be available from this point on
        If cn IsNot Nothing Then
            Try
                ' Replaces whatever connection cmd already had.
                cmd.Connection = cn
                ' With CommandBehavior.CloseConnection, closing the reader also closes cn.
                dr = cmd.ExecuteReader(commandBehavior)
                ' cn stays open while dr is read. The caller must close dr and then the
                ' connection.
                Return True
            Catch exc As Exception
                RaiseMessage(SeverityLevel.Error, "ZZ-0199", String.Format("Error executing command or getting recordset; {0}", exc.Message))
            End Try
            Try
                ' The connection is closed but not disposed. cn is ByVal, so the caller's
                ' reference stays set. Through the connString overload, the Closed state makes
                ' the next call replace it.
                cn.Close()
            Catch exc As Exception
                RaiseMessage(SeverityLevel.Error, "ZZ-0200", String.Format("Error closing connection; {0}", exc.Message))
            End Try
        End If
        ' Reached only on failure.
        Return False
    End Function

    ' Executes a command against and returns a scalar on success; False on Failure
    Public Shared Function ExecuteCommandAndReturnScalar(ByVal cmd As IDbCommand, ByVal connString As String, ByRef cn As IDbConnection, ByRef scalar As Object) As Boolean
        Debug.Assert(cmd IsNot Nothing, "ZZ-0201")

        ' Initialize the scalar
        scalar = Nothing
        ' Close the connection
        Try
            If cn IsNot Nothing Then
                If cn.State <> ConnectionState.Open Then
                    cn.Close()
                    cn.Dispose()
                    cn = Nothing
                End If
            End If
        Catch exc As Exception
            RaiseMessage(SeverityLevel.Error, "ZZ-0202", String.Format("Error closing connection; {0}", exc.Message))
        End Try
        ' Create a new connection if needed
        If cn Is Nothing Then
            cn = GetNewConnection(connString, False)
        End If
        ' Exit if connection is not established
        If cn Is Nothing Then
            Return False
        End If
        ' Execute the command with the connnection that should be available from this point on
        Return ExecuteCommandAndReturnScalar(cmd, cn, scalar)
    End Function
    ' Executes a command against and returns a scalar on success; False on Failure
    Public Shared Function ExecuteCommandAndReturnScalar(ByVal cmd As IDbCommand, ByVal cn As IDbConnection, ByRef scalar As Object) As Boolean
        ' No assert for cn here. A Nothing cn returns False with scalar left Nothing and no
        ' message.
        Debug.Assert(cmd IsNot Nothing, "ZZ-0203")

        ' Initialize the scalar
        scalar = Nothing
        ' Execute the command with the connnection that should be available from this point on
        If cn IsNot Nothing Then
            Try
                cmd.Connection = cn
                ' ExecuteScalar gives Nothing when no row comes back and DBNull.Value for a
                ' null first column. So True with a Nothing scalar means an empty result.
                scalar = cmd.ExecuteScalar()
                ' On success cn stays open and remains the caller's to close.
                Return True
            Catch exc As Exception
                RaiseMessage(SeverityLevel.Error, "ZZ-0204", String.Format("Error executing command or getting recordset; {0}", exc.Message))
            End Try
            Try
                cn.Close()
            Catch exc As Exception
                RaiseMessage(SeverityLevel.Error, "ZZ-0205", String.Format("Error closing connection; {0}", exc.Message))
            End Try
        End If
        Return False
    End Function
    ''''''''''''''''''''''''''''''''' End of Command Execution '''''''''''''''''''''''''''''''''''
#End Region

#Region " Command Creation/Initialization "
    ''''''''''''''''''''''''''''''''' Command Creation/Initialization '''''''''''''''''''''''''''
    '' Purpose: Creates and initializes the commands                                ''
    '''''''
    ' Creates a new command for a stored procedure on success; Nothing on Failure
    Public Shared Function GetNewCommandForStoredProcedure(ByVal cn As IDbConnection, ByVal storedProcedureName As String) As IDbCommand
        Try
            ' cn may be Nothing. The execute methods set the command's connection again
            ' anyway.
            Dim cmd As New SqlCommand()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = storedProcedureName
            Return cmd
        Catch exc As Exception
            RaiseMessage(SeverityLevel.Error, "ZZ-0206", String.Format("Could not create command instance; {0}", exc.Message))
            Return Nothing
        End Try
    End Function
    ''''''''''''''''''''''''''' End of Command Creation/Initialization ''''''''''''''''''''''''''
#End Region

#Region " Unit Tests "
    ''''''''''''''''''''''''''''''''' Unit Tests ''''''''''''''''''''''''''''''''''''''''''''''
    '' Purpose: Units test the functions in this class and continuously help while   ''
    ''          maintaining the code.                                               ''
    '''''''
    ' Run the unit tests and output the result.
    <Conditional("DEBUG")> _
    Public Shared Sub RunUnitTests()

    End Sub
    ''''''''''''''''''''''''' End of Unit Tests '''''''''''''''''''''''''''''''''''''''''''''''
#End Region

End Class
