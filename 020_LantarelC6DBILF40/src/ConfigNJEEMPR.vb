' Holds one configuration record for a site: an optional record GUID, a unit number, and
' destination, operation, arguments and description text. The constructors trim the site ID
' through SetSiteID. SetupInstanceUsingXValue fills the five data properties from an XML string.
' It first clears all five, so any element absent from the XML ends up as 0 or Nothing rather than
' keeping an earlier value. It then reads every element and matches names without regard to case.
' Unknown names raise a warning and reading goes on. An exception raises an error and the method
' returns False.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports Lantarel.C6.Messages

Public Class ConfigNJEEMPR

      Public Property RecordGUID As Guid?
      Protected mSiteID As String

      Public Sub New(siteID As String)
         SetSiteID(siteID)
      End Sub

      ''' <summary>
      ''' Passing Nothing as recordGUID leaves the record without an identifier, the same as the
      ''' one-argument constructor.
      ''' </summary>
      Public Sub New(siteID As String, recordGUID As Guid?)
         Me.RecordGUID = recordGUID
         SetSiteID(siteID)
      End Sub

      Public ReadOnly Property SiteID As String
         Get
            Return mSiteID
         End Get
      End Property
      ''' <summary>
      ''' Only a non-empty value is trimmed, so Nothing and "" are stored as given and SiteID can
      ''' return Nothing; Protected Friend lets subclasses and this assembly change the site after
      ''' construction.
      ''' </summary>
      Protected Friend Sub SetSiteID(s As String)
         If Not String.IsNullOrEmpty(s) Then s = s.Trim
         mSiteID = s
      End Sub

      Public Property UnitID As Integer
      Public Property Destination As String
      Public Property Operation As String
      Public Property Arguments As String
      Public Property Description As String


      ''' <summary>
      ''' Returns False when no reader can be made or reading throws, and True otherwise; unknown
      ''' elements only warn, and values assigned before an exception stay assigned.
      ''' </summary>
      Protected Friend Function SetupInstanceUsingXValue(xvalueXmlString As String) As Boolean
         'Set defaults - get Property Set methods to set local Member variables directly
         'and avoid data storage or error loops...
         Me.UnitID = Nothing
         ' Assigning Nothing to UnitID just above stores 0, because it is an Integer.
         Me.Destination = Nothing
         Me.Operation = Nothing
         Me.Arguments = Nothing
         Me.Description = Nothing

         Try
            Dim xmlReader As Xml.XmlReader = ZZXmlMethods.GetXmlReader(xvalueXmlString)
            If xmlReader Is Nothing Then Return False

            ' Read visits every node in document order, including nested ones, so a matching
            ' element name is taken at any depth and a later repeat overwrites an earlier one.
            Do While xmlReader.Read
               Select Case xmlReader.NodeType
                  Case Xml.XmlNodeType.Element
                     ' Both sides are upper-cased, so "unitid", "UnitID" and "UNITID" all reach
                     ' the UnitID case.
                     Dim elementName As String = xmlReader.Name.ToUpperInvariant
                     Select Case elementName
                        Case "UnitID".ToUpperInvariant
                           ' When the conversion gives no value, GetValueOrDefault stores 0.
                           Me.UnitID = ZZStringConversion.ConvertStringToInteger(xmlReader.ReadString, 0).GetValueOrDefault
                        Case "Destination".ToUpperInvariant
                           Me.Destination = xmlReader.ReadString()
                        Case "Operation".ToUpperInvariant
                           Me.Operation = xmlReader.ReadString()
                        Case "Arguments".ToUpperInvariant
                           Me.Arguments = xmlReader.ReadString()
                        Case "Description".ToUpperInvariant
                           Me.Description = xmlReader.ReadString()

                        ' Any element name not listed, including an enclosing root element if the
                        ' XML has one, lands here.
                        Case Else
                           ' The message quotes only the first few characters of the input,
                           ' limited by clngXmlCharsToShowInMsg.
                           MessageRaising.RaiseMessage(
                              SeverityLevel.Warning,
                              "C6DBIL-0168",
                              String.Format("Unknown node '{0}' while parsing '{1}' XML; {2}",
                                            xmlReader.Name,
                                            "NJEEMPR",
                                            ZZStringMethods.
                                             ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)
                              )
                           )
                     End Select

                  Case Else
                     'Nothing to do, doesn't impact reading legit nodes
               End Select
            Loop

            Return True
         Catch ex As Exception
            ' The caught exception is passed along with the message, so its details reach whoever
            ' handles raised messages.
            MessageRaising.RaiseMessage(
             SeverityLevel.Error,
             "C6DBIL-0169",
             String.Format("Error reading {0} XML; {1}",
                           "NJEEMPR",
                           ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(xvalueXmlString, clngXmlCharsToShowInMsg)
                           ),
             ex
            )
            Return False
         End Try
      End Function


   End Class
