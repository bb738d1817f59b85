' STAND-IN for the data-acquisition host's lookup-table COM server "CWrapperDN.LTSMainWrapper"
' (version 4; C5WrapperDN.LookUpWrapper inherits it). Items are rows of lookup.txt in the data
' folder (see HostComponent): Site, Table, Name, Value, Description.

Imports System.IO

Public Class LTSMainWrapper
    Inherits HostComponent

    Private mDBName As String = ""
    Private mTableName As String = ""
    Private mSiteID As String = ""

    ''' <summary>
    ''' Version 4: a table of a database; the folder holding the database is the data folder.
    ''' </summary>
    Public Sub LTOpen(ByVal dbName As String, ByVal tableName As String)
        If UseFolder(Path.GetDirectoryName(Path.GetFullPath(dbName))) Then
            mDBName = dbName
            mTableName = tableName
        End If
    End Sub

    Public Sub LTClose()
        mDBName = ""
        mTableName = ""
        Teardown()
    End Sub

    ''' <summary>
    ''' Version 5: the site's DAHS of Cedar5.INI.
    ''' </summary>
    Public Function SetupSiteID(ByVal siteID As String, ByVal configConnection As String, ByVal alarmConnection As String, ByVal dataConnection As String, ByVal shortDataConnection As String, ByVal realConnection As String) As Boolean
        If Not SelectSite(siteID) Then Return False
        mSiteID = siteID
        mDBName = configConnection
        Return True
    End Function

    Public Function GetDBName() As String
        Return mDBName
    End Function

    Public Function GetTableName() As String
        Return mTableName
    End Function

    Private Function IsOpen() As Boolean
        If Folder Is Nothing Then AddProblem("No lookup table is open.")
        Return Folder IsNot Nothing
    End Function

    Private Function Matches(ByVal row As Dictionary(Of String, String), ByVal siteID As String, ByVal itemName As String) As Boolean
        Return Field(row, "Site") = siteID AndAlso Field(row, "Table") = mTableName AndAlso (itemName Is Nothing OrElse String.Equals(Field(row, "Name"), itemName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function Find(ByVal siteID As String, ByVal itemName As String) As Dictionary(Of String, String)
        If Not IsOpen() Then Throw New InvalidOperationException("No lookup table is open.")
        Return ReadRows("lookup").FirstOrDefault(Function(r) Matches(r, siteID, itemName))
    End Function

    Public Sub DeleteItem(ByVal itemName As String)
        If Not IsOpen() Then Return
        Dim rows = ReadRows("lookup")
        rows.RemoveAll(Function(r) Matches(r, mSiteID, itemName))
        WriteRows("lookup", rows)
    End Sub

    Public Sub SaveItemValue(ByVal itemName As String, ByVal itemValue As String, ByVal itemDescription As String, ByVal overwriteExistingValue As Boolean)
        SaveItemValue(mSiteID, itemName, itemValue, itemDescription, overwriteExistingValue)
    End Sub

    ''' <summary>
    ''' Adds the item, or replaces it when overwriteExistingValue is set.
    ''' </summary>
    Public Sub SaveItemValue(ByVal siteID As String, ByVal itemName As String, ByVal itemValue As String, ByVal itemDescription As String, ByVal overwriteExistingValue As Boolean)
        If Not IsOpen() Then Return
        Dim rows = ReadRows("lookup")
        If rows.Any(Function(r) Matches(r, siteID, itemName)) Then
            If Not overwriteExistingValue Then Return
            rows.RemoveAll(Function(r) Matches(r, siteID, itemName))
        End If
        rows.Add(New Dictionary(Of String, String) From {
            {"Site", siteID}, {"Table", mTableName}, {"Name", itemName}, {"Value", itemValue}, {"Description", itemDescription}})
        WriteRows("lookup", rows)
    End Sub

    Public Sub RefreshItem(ByVal itemName As String, ByRef itemValue As String, ByRef itemDescription As String)
        Dim row = Find(mSiteID, itemName)
        If row Is Nothing Then Throw New KeyNotFoundException(String.Format("Lookup item '{0}' does not exist.", itemName))
        itemValue = Field(row, "Value")
        itemDescription = Field(row, "Description")
    End Sub

    Public Sub GetAllItems(ByRef itemNames As String(), ByRef itemValues As String(), ByRef itemDescriptions As String())
        GetAllItems(mSiteID, itemNames, itemValues, itemDescriptions)
    End Sub

    Public Sub GetAllItems(ByVal siteID As String, ByRef itemNames As String(), ByRef itemValues As String(), ByRef itemDescriptions As String())
        If Not IsOpen() Then Throw New InvalidOperationException("No lookup table is open.")
        Dim rows = ReadRows("lookup").Where(Function(r) Matches(r, siteID, Nothing)).ToList()
        itemNames = rows.Select(Function(r) Field(r, "Name")).ToArray()
        itemValues = rows.Select(Function(r) Field(r, "Value")).ToArray()
        itemDescriptions = rows.Select(Function(r) Field(r, "Description")).ToArray()
    End Sub

    ''' <summary>
    ''' Version 4: a missing item gives the default value when asked to, else an error.
    ''' </summary>
    Public Sub GetSingleItem(ByVal itemName As String, ByRef itemValue As String, ByRef itemDescription As String, ByVal returnDefaultValueIfItemDoesNotExist As Boolean, ByVal defaultValue As String)
        Dim row = Find(mSiteID, itemName)
        If row IsNot Nothing Then
            itemValue = Field(row, "Value")
            itemDescription = Field(row, "Description")
        ElseIf returnDefaultValueIfItemDoesNotExist Then
            itemValue = defaultValue
            itemDescription = ""
        Else
            Throw New KeyNotFoundException(String.Format("Lookup item '{0}' does not exist.", itemName))
        End If
    End Sub

    ''' <summary>
    ''' Version 5: a missing item is an error.
    ''' </summary>
    Public Sub GetSingleItem(ByVal siteID As String, ByVal itemName As String, ByRef itemValue As String, ByRef itemDescription As String, ByVal defaultValue As String)
        Dim row = Find(siteID, itemName)
        If row Is Nothing Then Throw New KeyNotFoundException(String.Format("Lookup item '{0}' does not exist for site '{1}'.", itemName, siteID))
        itemValue = Field(row, "Value")
        itemDescription = Field(row, "Description")
    End Sub
End Class
