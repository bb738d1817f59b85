Imports System.Data
Imports System.Data.SqlClient

Module DataPointSTFunctions

    ' Collect the number of DataPointST records for each tagID * IntervalType (0, 2, 4) combination
    Function GetRecordCount_DataPointST_ByTagID(log As LogFile, connectionString As String,
                                                siteID As String, startDate As Date, endDate As Date) As Collection
        Try
            Dim recordCounts As New Collection

            ' The connection is never opened here because SqlDataAdapter.Fill opens a closed
            ' connection for the query and closes it again afterwards.
            Dim cn As New SqlConnection(connectionString)
            Dim cmd As New SqlCommand
            Dim ds As New DataSet
            Dim dp As DataPointRecordCount
            Dim da As New SqlDataAdapter
            Dim dt As DataTable
            Dim row As DataRow
            Dim param As SqlParameter

            'open connection and command the command
            'Set up our command object
            cmd = cn.CreateCommand
            'Identify the particular stored procedure
            cmd.CommandText = "csp_GetDataPointsSTCountByTag"
            cmd.CommandType = CommandType.StoredProcedure
            'add the stored procedure parameter.
            param = cmd.Parameters.Add("@siteID", SqlDbType.NVarChar, 10)
            param.Value = siteID
            param = cmd.Parameters.Add("@firstDate", SqlDbType.DateTime)
            param.Value = startDate
            param = cmd.Parameters.Add("@lastDate", SqlDbType.DateTime)
            param.Value = endDate
            ' Allows the count query up to 300 seconds instead of the 30-second default.
            cmd.CommandTimeout = 300

            da.SelectCommand = cmd
            da.Fill(ds, "Tags")

            If ds Is Nothing Then
                Return Nothing
            End If

            dt = ds.Tables(0)
            ' Columns are read by position: tag ID, numeric interval type, its text form, then the
            ' record count; a null in any of them throws and falls into the Catch below.
            For Each row In dt.Rows
                Dim tagID As String = CStr((row.Item(0)))
                Dim tagIntervalType As Long = CLng((row.Item(1)))
                Dim tagIntervalType_String As String = CStr((row.Item(2)))
                Dim recordCount As Integer = CInt((row.Item(3)))

                ' Trimming drops padding, so "T1   " is stored as "T1".
                dp = New DataPointRecordCount(tagID.Trim, tagIntervalType, tagIntervalType_String.Trim, recordCount)
                ' Added without a key, so repeated tag and interval pairs are kept as separate
                ' entries.
                recordCounts.Add(dp)
            Next

            Return recordCounts
        Catch ex As Exception
            ' Any failure, including a timeout, logs and returns Nothing, whereas a query with no
            ' rows returns an empty collection.
            If log IsNot Nothing Then
                log.WriteToLog(String.Format("Cannot get list of DataPointST tags. [DBUTILS-092] {0}", ex.Message))
            End If
            Return Nothing
        End Try
    End Function

End Module
