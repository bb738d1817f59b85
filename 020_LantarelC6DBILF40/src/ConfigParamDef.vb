Option Explicit On
Option Strict On

Imports System.Xml

''' <summary>
''' One C5PARAMETERDEF config record: the definition of a parameter, keyed by its PID. Only the PID
''' and the parameter type are read from the xValue.
''' </summary>
Public Class ConfigParamDef

    Public Property RecordGUID As Guid?
    Public ReadOnly Property SiteID As String
    Public Property PID As Integer
    Public Property ParamType As Integer

    Public Sub New(siteID As String, recordGUID As Guid?)
        If Not String.IsNullOrEmpty(siteID) Then siteID = siteID.Trim()
        Me.SiteID = siteID
        Me.RecordGUID = recordGUID
    End Sub

    ''' <summary>False when the xValue cannot be read; the other elements of the definition are skipped.</summary>
    Protected Friend Function SetupInstanceUsingXValue(xvalueXmlString As String) As Boolean
        PID = 0
        ParamType = 0
        Dim xmlReader As XmlReader = ZZXmlMethods.GetXmlReader(xvalueXmlString)
        If xmlReader Is Nothing Then Return False
        Using xmlReader
            While xmlReader.Read()
                If xmlReader.NodeType <> XmlNodeType.Element Then Continue While
                Select Case xmlReader.Name.ToUpperInvariant()
                    Case "PID" : PID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), 0).GetValueOrDefault()
                    Case "PARAMTYPE" : ParamType = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString(), 0).GetValueOrDefault()
                End Select
            End While
        End Using
        Return True
    End Function

End Class
