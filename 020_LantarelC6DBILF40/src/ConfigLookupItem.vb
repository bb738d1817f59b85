Option Explicit On
Option Strict On

Imports System.Xml

''' <summary>
''' One C5LOOKUP config record: an item name with its value and description. Its xValue holds the
''' elements ItemName, Value and Description, with no root element.
''' </summary>
Public Class ConfigLookupItem

    Public Property RecordGUID As Guid?
    Public ReadOnly Property SiteID As String
    Public Property ItemName As String
    Public Property ItemValue As String
    Public Property ItemDescription As String

    Public Sub New(siteID As String)
        If Not String.IsNullOrEmpty(siteID) Then siteID = siteID.Trim()
        Me.SiteID = siteID
    End Sub

    Public Sub New(recordGUID As Guid?, siteID As String, itemName As String, itemValue As String, itemDescription As String)
        Me.New(siteID)
        Me.RecordGUID = recordGUID
        Me.ItemName = itemName
        Me.ItemValue = itemValue
        Me.ItemDescription = itemDescription
    End Sub

    ''' <summary>The record's xValue; a Nothing value or description leaves its element out.</summary>
    Public Function GetXml(includeXmlDeclaration As Boolean) As String
        Dim sb As New System.Text.StringBuilder()
        Dim settings As New XmlWriterSettings With {.ConformanceLevel = ConformanceLevel.Fragment, .OmitXmlDeclaration = True}
        If includeXmlDeclaration Then sb.Append("<?xml version=""1.0""?>")
        Using xw As XmlWriter = XmlWriter.Create(sb, settings)
            xw.WriteElementString("ItemName", ItemName)
            If ItemValue IsNot Nothing Then xw.WriteElementString("Value", ItemValue)
            If ItemDescription IsNot Nothing Then xw.WriteElementString("Description", ItemDescription)
        End Using
        Return sb.ToString()
    End Function

End Class
