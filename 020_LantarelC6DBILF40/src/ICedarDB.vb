''' <summary>
''' Gives a description plus, per site ID, connection strings and new read-only or read-write
''' connections; overloads taking an integer connect timeout exist for the connection string and
''' read-write connection.
''' </summary>
Public Interface ICedarDB
    Function GetConnectionString(ByVal strSiteID As String) As String
    Function GetConnectionString(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As String
    ReadOnly Property DBDescription() As String
    Function GetNewReadOnlyConnection(ByVal strSiteID As String) As IDbConnection
    Function GetNewReadWriteConnection(ByVal strSiteID As String) As IDbConnection
    Function GetNewReadWriteConnection(ByVal siteID As String, ByVal overrideConnectTimeout As Integer) As IDbConnection
End Interface
