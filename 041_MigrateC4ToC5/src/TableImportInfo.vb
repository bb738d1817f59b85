''' <summary>
''' One source table of a C4 configuration or user settings file and the C5 config class its rows
''' become; ImportCedarConfigSqlScriptCreator writes one record per row.
''' </summary>
Public Class TableImportInfo
    Public Property SourceTablename As String
    Public Property ConfigClass As String
    ''' <summary>
    ''' Only the config class's existing records are deleted; nothing is read from the source.
    ''' </summary>
    Public Property DeleteOnly As Boolean
    ''' <summary>
    ''' Condition on the source rows, e.g. "ISNUMERIC(LEFT([ItemName],1))=0".
    ''' </summary>
    Public Property SqlWhereClause As String
    ''' <summary>
    ''' Field names, with * and ? as wildcards, that are not written.
    ''' </summary>
    Public Property SourceFieldsToIgnore As List(Of String)
    ''' <summary>
    ''' Field names whose numbers are written through their displayed form as decimals, e.g. a
    ''' Single 1E-05 as 0.00001.
    ''' </summary>
    Public Property SourceFieldsWithCustomTreatment As List(Of String)
    ''' <summary>
    ''' Rows of ChildTablename whose ChildForeignKeyField equals the row's ParentKeyField are
    ''' written inside the record, each as a ChildBaseNodeName element.
    ''' </summary>
    Public Property ChildTablename As String
    Public Property ChildForeignKeyField As String
    Public Property ParentKeyField As String
    Public Property ChildBaseNodeName As String
    ''' <summary>
    ''' Set for the full ParameterDef import. The helper program is not among these files; the
    ''' table is written with all its fields like any other.
    ''' </summary>
    Public Property ImportParameterDefUsingHelperExe As Boolean
End Class
