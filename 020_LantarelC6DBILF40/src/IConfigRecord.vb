''' <summary>
''' Config record with a nullable GUID, site ID, class and value, all settable.
''' </summary>
Public Interface IConfigRecord

    Property RecordGUID() As Guid?
    Property SiteID() As String
    Property ConfigClass() As String
    Property XValue() As String
End Interface
