Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Produces the T-SQL script that imports tables of a C4 configuration (.cec) or user settings
''' (.ceu) file into ConfigData or UserConfigData: one record per source row, its fields as the
''' elements of XValue.
''' </summary>
Public Class ImportCedarConfigSqlScriptCreator

    ''' <summary>
    ''' The ItemName looked up in the ~ConfigOptionsLookup~ table; its ItemValue is the C5 site ID.
    ''' </summary>
    Private Const cC5SiteIDItemName As String = "C5SiteID"

    ''' <summary>
    ''' Every member is Shared, so no instance is ever needed.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Appends the script to sb and writes it to sqlFilename. Returns False when the source file
    ''' or one of the tables cannot be read; the script then lacks those records.
    ''' </summary>
    Public Shared Function GetScript(ByVal sb As StringBuilder,
                                     ByVal sqlFilename As String,
                                     ByVal siteID As String,
                                     ByVal sourceDbFilename As String,
                                     ByVal sqlDbName As String,
                                     ByVal sqlTableName As String,
                                     ByVal tables As IList(Of TableImportInfo),
                                     ByVal includeDeleteAll As Boolean) As Boolean
        ' Starts True, and becomes False if the source cannot be opened or any table cannot be
        ' read.
        Dim success As Boolean = True

        sb.AppendLine($"-- Import of '{sourceDbFilename}' into [{sqlDbName}].[dbo].[{sqlTableName}] for site '{siteID}'")
        sb.AppendLine($"USE [{sqlDbName}]")
        sb.AppendLine("GO")
        sb.AppendLine()

        ' A Nothing connection means the source could not be opened, and Using skips disposal for
        ' Nothing.
        Using cn As IDbConnection = MSJetDB.OpenDB(sourceDbFilename)
            If cn Is Nothing Then
                sb.AppendLine($"-- Could not open '{sourceDbFilename}'")
                success = False
            Else
                For Each table As TableImportInfo In tables
                    ' AppendTable is called before AndAlso, so every table is still scripted after
                    ' an earlier failure.
                    success = AppendTable(sb, cn, siteID, sqlTableName, table, includeDeleteAll) AndAlso success
                Next
            End If
        End Using

        ' The file gets all of sb, including anything the caller put there before. It is written
        ' even when success is False.
        File.WriteAllText(sqlFilename, sb.ToString())
        Return success
    End Function

    ''' <summary>
    ''' Reads the C5 site ID kept as item C5SiteID in the file's ~ConfigOptionsLookup~ table.
    ''' Returns Nothing, with the reason in errorMessage, when there is none.
    ''' </summary>
    Public Shared Function LoadC5SiteIDFromC4ConfigDB(ByVal configDbFilename As String, ByRef errorMessage As String) As String
        Try
            Using cn As IDbConnection = MSJetDB.OpenDB(configDbFilename)
                If cn Is Nothing Then
                    errorMessage = $"Cannot open '{configDbFilename}'."
                    Return Nothing
                End If
                Using cmd As IDbCommand = cn.CreateCommand()
                    ' The ? placeholder is bound by position, to the one parameter added below.
                    cmd.CommandText = "SELECT [ItemValue] FROM [~ConfigOptionsLookup~] WHERE [ItemName] = ?"
                    Dim p As IDbDataParameter = cmd.CreateParameter()
                    p.Value = cC5SiteIDItemName
                    cmd.Parameters.Add(p)
                    Dim value As Object = cmd.ExecuteScalar()
                    ' A missing row, a null value and a blank value are all treated as no site ID.
                    If value Is Nothing OrElse IsDBNull(value) OrElse String.IsNullOrWhiteSpace(CStr(value)) Then
                        errorMessage = $"'{configDbFilename}' holds no C5 site ID ({cC5SiteIDItemName} in ~ConfigOptionsLookup~)."
                        Return Nothing
                    End If
                    Return CStr(value).Trim()
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including an open or query error, is reported only through its message.
            errorMessage = ex.Message
            Return Nothing
        End Try
    End Function

    Private Shared Function AppendTable(ByVal sb As StringBuilder, ByVal cn As IDbConnection, ByVal siteID As String, ByVal sqlTableName As String,
                                        ByVal table As TableImportInfo, ByVal includeDeleteAll As Boolean) As Boolean
        sb.AppendLine($"---------- {table.SourceTablename} ({table.ConfigClass}) ----------")
        ' RAISERROR at severity 0 WITH NOWAIT prints a progress line right away and does not stop
        ' the script.
        sb.AppendLine($"RAISERROR('Importing {table.ConfigClass}',0,1) WITH NOWAIT")
        ' The DELETE comes before this table's INSERTs in the same batch, so a rerun replaces the
        ' records of this site and config class.
        If includeDeleteAll OrElse table.DeleteOnly Then
            sb.AppendLine($"DELETE FROM [dbo].[{sqlTableName}] WHERE [SiteID] = {CedarLegacyDataImporter.SqlText(siteID)} AND [ConfigClass] = {CedarLegacyDataImporter.SqlText(table.ConfigClass)};")
        End If
        ' DeleteOnly returns before any source read, so it cannot fail.
        If table.DeleteOnly Then
            sb.AppendLine("GO").AppendLine()
            Return True
        End If

        Dim sql As String = $"SELECT * FROM [{table.SourceTablename}]"
        ' The clause is appended as it stands, in the source database's SQL dialect.
        If Not String.IsNullOrEmpty(table.SqlWhereClause) Then sql &= " WHERE " & table.SqlWhereClause
        Dim rows As DataTable = LoadRows(cn, sql)
        Dim children As DataTable = Nothing
        If Not String.IsNullOrEmpty(table.ChildTablename) Then children = LoadRows(cn, $"SELECT * FROM [{table.ChildTablename}]")
        ' A child table that cannot be read fails the whole table, so no record is written without
        ' its children.
        If rows Is Nothing OrElse (children Is Nothing AndAlso Not String.IsNullOrEmpty(table.ChildTablename)) Then
            sb.AppendLine($"-- Could not read {table.SourceTablename}").AppendLine("GO").AppendLine()
            Return False
        End If

        ' Each parent row scans every child row, so the work grows with rows × children.
        For Each row As DataRow In rows.Rows
            Dim xvalue As New StringBuilder(GetFieldsXml(row, table))
            If children IsNot Nothing Then
                Dim key As Object = row(table.ParentKeyField)
                For Each child As DataRow In children.Rows
                    ' Object.Equals compares boxed values, so the keys must have the same .NET
                    ' type: an Integer 3 does not equal a Short 3. A null key matches a null
                    ' foreign key.
                    If Object.Equals(child(table.ChildForeignKeyField), key) Then
                        ' The children follow the parent's fields with no root element, e.g.
                        ' "<ID>3</ID><Item><A>1</A></Item>". They use the parent table's ignore
                        ' and treatment lists.
                        xvalue.Append($"<{table.ChildBaseNodeName}>{GetFieldsXml(child, table)}</{table.ChildBaseNodeName}>")
                    End If
                Next
            End If
            ' NEWID() gives each inserted record a new RecordID.
            sb.AppendLine($"INSERT INTO [dbo].[{sqlTableName}] ([RecordID], [SiteID], [ConfigClass], [XValue]) VALUES (NEWID(), {CedarLegacyDataImporter.SqlText(siteID)}, {CedarLegacyDataImporter.SqlText(table.ConfigClass)}, {CedarLegacyDataImporter.SqlText(xvalue.ToString())});")
        Next
        ' GO ends each table's batch, so tables are run as separate batches.
        sb.AppendLine("GO").AppendLine()
        Return True
    End Function

    Private Shared Function LoadRows(ByVal cn As IDbConnection, ByVal sql As String) As DataTable
        Using dr As IDataReader = MSJetDB.GetDataReader(cn, sql)
            ' A Nothing reader is passed up as Nothing, which AppendTable treats as unreadable.
            If dr Is Nothing Then Return Nothing
            Dim rows As New DataTable()
            rows.Load(dr)
            Return rows
        End Using
    End Function

    ''' <summary>
    ''' One element per field, e.g. "&lt;DeviceID&gt;3&lt;/DeviceID&gt;"; null and ignored fields are left out.
    ''' </summary>
    Private Shared Function GetFieldsXml(ByVal row As DataRow, ByVal table As TableImportInfo) As String
        Dim sw As New StringWriter()
        ' The Fragment level allows several top-level elements. The writer escapes characters such
        ' as < and & in the text.
        Using xw As XmlWriter = XmlWriter.Create(sw, New XmlWriterSettings With {.ConformanceLevel = ConformanceLevel.Fragment, .OmitXmlDeclaration = True})
            For Each column As DataColumn In row.Table.Columns
                Dim value As Object = row(column)
                ' Null fields leave no element at all, so a missing element stands for null.
                If IsDBNull(value) OrElse IsListed(column.ColumnName, table.SourceFieldsToIgnore) Then Continue For
                Dim text As String
                If TypeOf value Is Date Then
                    ' The invariant format has no fractional seconds and no time zone.
                    text = CDate(value).ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                ElseIf (TypeOf value Is Single OrElse TypeOf value Is Double) AndAlso IsListed(column.ColumnName, table.SourceFieldsWithCustomTreatment) Then
                    ' Both the formatting and the parsing here follow the current culture, unlike
                    ' the date branch.
                    text = CDec(value.ToString()).ToString()
                Else
                    text = value.ToString()
                End If
                ' Characters not allowed in an XML name are escaped, e.g. "Unit Price" becomes
                ' "Unit_x0020_Price".
                xw.WriteElementString(XmlConvert.EncodeLocalName(column.ColumnName), text)
            Next
        End Using
        Return sw.ToString()
    End Function

    Private Shared Function IsListed(ByVal fieldName As String, ByVal patterns As List(Of String)) As Boolean
        ' A Nothing list matches no field.
        If patterns Is Nothing Then Return False
        ' VB Like supports *, ? and # wildcards. Both sides are uppercased so the match ignores
        ' case whatever Option Compare is set to, e.g. "Tmp*" matches "TMPVALUE".
        Return patterns.Any(Function(p) fieldName.ToUpperInvariant() Like p.ToUpperInvariant())
    End Function

End Class
