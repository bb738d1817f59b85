Imports System.Data

Namespace Lantarel.Common.General
''' <summary>
''' Collection of routines to work with MS Access Databases under the Jet OLEDB Driver.
''' </summary>
''' <remarks>
''' MSJetDB does not really provide a complete API to work with databases. .Net 3.5
''' provides OleDB interfaces that allows use of the Jet database engine. MSJetDB contains
''' therefore only routines that complement .Net 3.5's code or complete missing functionality.
''' </remarks>
Public Class MSJetDB
	Const cJetDbProvider As String = "Provider=Microsoft.Jet.OLEDB.4.0"
    ''' <summary>
    ''' Placeholder for creating a new DB file given the full path. Not implemented.
    ''' </summary>
    ''' <returns>Always False.</returns>
    Public Shared Function CreateDB(ByVal filename As String) As Boolean

        MessageRaising.RaiseMessage(SeverityLevel.CodeError, "CGL-0010", "MSJetDB.CreateDB() not implemented.")
        Return False

    End Function

    ''' <summary>
    ''' Get a Jet OleDB Connection to a given MS Access file, using .Net Library as the OLEDB bridge.
    ''' </summary>
    ''' <param name="filename">Filename of the mdb database.</param>
    ''' <returns>The IDbConnection object or Nothing if it fails.</returns>
    Public Shared Function OpenDB(ByVal filename As String) As System.Data.IDbConnection


        Dim cn As System.Data.IDbConnection
        ' A rejected path comes back as an empty string, so the connection string gets an empty
        ' Data Source and Open below fails. The caller then receives Nothing after two messages:
        ' the path check's own and CGL-0014.
        Dim cs As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & CheckForInjection(filename)

        Try
            cn = New System.Data.OleDb.OleDbConnection(cs)
            ' Opening inside the Try turns every provider failure into a logged CGL-0014 and a
            ' Nothing result. On success the caller owns the open connection and must close it.
            cn.Open()
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0014", "Can't open Jet database." _
                                        , "Path=""" & filename & """", "Msg=" & ex.Message)

            cn = Nothing
        End Try

        Return cn

    End Function
	''' <summary>
	''' Get a Jet DataReader for a given query once opened by OpenDB().
	''' </summary>
	''' <param name="cn">The open Connection returned previously by OpenDB().</param>
	''' <param name="sql">The query string to execute. It must not be empty and should return data.</param>
	''' <returns>An IDataReader that can be used to iterate through the result of 'sql'. 
	''' Otherwise, null is returned if 'cn' is invalid, closed, if the 'sql' is invalid, etc.</returns>
	''' <remarks>Remember to call 'Dr.Close()' to free resources held by the returned datareader.</remarks>
	Public Shared Function GetDataReader(ByVal cn As System.Data.IDbConnection, ByVal sql As String) As System.Data.IDataReader

		If cn Is Nothing Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0015", _
					"Connection is Nothing.")
			Return Nothing
		End If
		' Checked before CreateCommand, so a closed or broken connection is reported with its
		' state instead of as a query error.
		If cn.State <> ConnectionState.Open Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0017", _
					"Connection is not open.", _
					"DB=" & cn.Database, _
					"State=" & cn.State.ToString)
			Return Nothing
		End If

		Dim cmd As System.Data.IDbCommand
		Try
			cmd = cn.CreateCommand()

			cmd.CommandType = CommandType.Text
			cmd.CommandText = sql

			' SingleResult tells the provider that only the first result set is wanted. The reader
			' keeps the connection busy until it is closed.
			Return cmd.ExecuteReader(CommandBehavior.SingleResult)

		Catch ex As Exception

			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0018", _
					"Error while attempting to run query.", _
					"DB=" & cn.Database, _
					"Msg=" & ex.Message, _
					"SQL=" & sql)

		End Try

		' Reached only when the Try failed.
		Return Nothing

	End Function

    ''' <summary>
    ''' Execute a non-query SQL statement that performs an update/insert/command on a Jet db file.
    ''' </summary>
    ''' <param name="cn">Open IDbConnection to the DB to work on.</param>
    ''' <param name="sql">SQL command to execute.</param>
    ''' <returns>True if succeeded, false otherwise.</returns>
    ''' <remarks>No query should be executed by this routine. Use GetDataReader() to execute a query.</remarks>
    Public Shared Function ExecuteNonQuerySQL(ByVal cn As System.Data.IDbConnection, ByVal sql As String) As Boolean

        If cn Is Nothing Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0019", _
					"Connection is Nothing.")
            Return False
        End If
        If cn.State <> ConnectionState.Open Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0021", _
					"Connection is not open.", _
					"DB=" & cn.Database, _
					"State=" & cn.State.ToString)
            Return False
        End If

        Dim cmd As System.Data.IDbCommand
        Try
            cmd = cn.CreateCommand()

            cmd.CommandType = CommandType.Text
            cmd.CommandText = sql

            ' The affected-row count is discarded. True means only that no exception was raised,
            ' even if no row changed.
            cmd.ExecuteNonQuery()

        Catch ex As Exception

			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0022", _
					"Error while attempting to execute query.", _
					"DB=" & cn.Database, _
					"Msg=" & ex.Message, _
					"SQL=" & sql)
            Return False
        End Try

        Return True
    End Function
 
	Private Shared Function CheckForInjection(ByVal filename As String) As String

		' In a connection string a semicolon ends the Data Source pair, so the rest of the name
		' would be read as further keywords.
		If filename.IndexOf(";"c) >= 0 Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0013a", _
					"Illegal file name. Can't open database.")
			Return ""
		End If

		' A missing file gets its own message code here, ahead of any error from the provider.
		If Not System.IO.File.Exists(filename) Then
			MessageRaising.RaiseMessage(SeverityLevel.Error, "CGL-0013b", _
					"Can't find file. Can't open database.")
			Return ""
		End If

		Return filename

	End Function

End Class
End Namespace
