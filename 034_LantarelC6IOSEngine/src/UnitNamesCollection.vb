Imports System.Text.RegularExpressions
Imports Lantarel.C6.Messages

''' <summary>
''' The unit names of a site, read from the C5LOOKUP config items "Unit1Name", "Unit2Name", ...
''' (the same naming as the site's "Unit0Name" item). Names of another site are read on first use.
''' </summary>
Public Class UnitNamesCollection

  Private mConfigDB As CedarDBConfig
  Private mNamesBySite As New Dictionary(Of String, Dictionary(Of Integer, String))(StringComparer.OrdinalIgnoreCase)
  Private mSiteID As String

  Public Sub New(siteID As String, configDB As CedarDBConfig)
    mConfigDB = configDB
    mSiteID = siteID
    GetNames(siteID)
  End Sub

  ''' <summary>True when the site has more than one unit (unit 0, the common one, not counted).</summary>
  Public ReadOnly Property AreMultipleUnitsDefined As Boolean
    Get
      Return GetNames(mSiteID).Keys.Where(Function(unitId) unitId > 0).Count() > 1
    End Get
  End Property

  ''' <summary>Returns Nothing for a unit without a name.</summary>
  Public Function GetUnitName(siteID As String, unitId As Integer) As String
    Dim unitName As String = Nothing
    GetNames(siteID).TryGetValue(unitId, unitName)
    Return unitName
  End Function

  Private Function GetNames(siteID As String) As Dictionary(Of Integer, String)
    Dim names As Dictionary(Of Integer, String) = Nothing
    SyncLock mNamesBySite
      If mNamesBySite.TryGetValue(If(siteID, String.Empty), names) Then Return names
      names = New Dictionary(Of Integer, String)
      Dim items As IDictionary(Of String, ConfigLookupItem) = mConfigDB.GetLookupRecords(siteID, ConfigTableEnum.ConfigTable, ConfigCategories.C5LOOKUP.ToString())
      If items Is Nothing Then
        MessageRaising.RaiseMessage(SeverityLevel.Warning, "C6IOS-0043", "Could not load unit names.")
      Else
        For Each item As ConfigLookupItem In items.Values
          Dim m As Match = Regex.Match(If(item.ItemName, String.Empty), "^Unit(\d+)Name$", RegexOptions.IgnoreCase)
          If m.Success AndAlso Not String.IsNullOrEmpty(item.ItemValue) Then names(CInt(m.Groups(1).Value)) = item.ItemValue
        Next
      End If
      mNamesBySite(If(siteID, String.Empty)) = names
    End SyncLock
    Return names
  End Function

End Class
