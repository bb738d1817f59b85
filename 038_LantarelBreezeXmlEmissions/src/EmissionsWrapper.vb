Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

''' <summary>
''' EmissionsWrapper: The system already has a dataset object (defined in XSD) to represent the
'''                   underlying "Emissions" data. This class holds a Emissions object and just
'''                   wraps a little utility code around that. For instance, serization/deserialization
'''                   to/from XML in memory or on the disk.
''' </summary>
Public Class EmissionsWrapper
    ''' <summary>
    ''' Files already on disk carry these exact strings. String.Replace is ordinal and
    ''' case-sensitive, so any change of spelling or spacing stops older files from being
    ''' repaired on read.
    ''' </summary>
    Private Const cTagLantarelNSPS4TMonthlyData As String = "LantarelNSPS4TMonthlyData"
    Private Const cTagEmissions As String = "Emissions"
    Private Const cCommentEOFECMPS As String = "<!--EOFECMPS-->"
    Private Const cCommentEOFLantarel As String = "<!--EOFLantarel-->"

    ''' <summary>
    ''' This is Nothing until a read succeeds or the constructor is given an object. Every
    ''' ReadFromFile call resets it first.
    ''' </summary>
    Private mRawEmissions As Emissions

#Region "Constructors/Destructors"

    Sub New()
    End Sub

    ''' <summary>
    ''' The wrapper keeps the reference it is given, so later changes to that object show up in
    ''' what WriteToFile writes.
    ''' </summary>
    Sub New(ByVal emissions As Emissions)
        mRawEmissions = emissions
    End Sub

#End Region

    Public ReadOnly Property RawEmissions() As Emissions
        Get
            Return mRawEmissions
        End Get
    End Property

#Region "Read/Deserialize"

    ''' <summary>
    ''' Returns True only when the file was parsed as Emissions; after any failure RawEmissions
    ''' is Nothing. With raiseErrorMsgs False every failure is silent and unknown nodes are not
    ''' logged.
    ''' </summary>
    Public Function ReadFromFile(ByVal filename As String, _
                                 Optional ByVal raiseErrorMsgs As Boolean = True) As Boolean
        Dim theFileContents As String = Nothing
        Dim theStringReader As System.IO.StringReader = Nothing
        Dim settings As XmlReaderSettings = New XmlReaderSettings()
        Dim theXmlReader As XmlReader = Nothing
        Dim theSerializer As XmlSerializer = Nothing

        ' Clear the object.

        mRawEmissions = Nothing

        ' If it doesn't exist...

        If File.Exists(filename) = False Then
            If raiseErrorMsgs = True Then
                MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BXEM-0004", _
                    "Cannot deserialize emissions data. File does not exist.", _
                    New String() {"File=" & filename})
            End If
            Return False
        End If

        Try

            ' Read in the XML.

            theFileContents = File.ReadAllText(filename, System.Text.Encoding.UTF8)

            ' Preserve older files too.

            theFileContents = ReadFromFile_FixupCustomLantarelXml(theFileContents)

            ' Setup to parse it from the memory.

            theStringReader = New StringReader(theFileContents)
            theXmlReader = XmlReader.Create(theStringReader, settings)
            theSerializer = New XmlSerializer(GetType(Emissions))

            ' Can I parse it?

            If theSerializer.CanDeserialize(theXmlReader) = False Then
                ' This branch is reached when the root element does not match Emissions. A
                ' file with a matching root can still fail later in Deserialize and end in the
                ' Catch.
                If raiseErrorMsgs = True Then
                    MessageRaising.RaiseMessage(SeverityLevel.Fatal, "BXEM-0005", _
                        "Cannot deserialize emissions data.", _
                        New String() {"Source=" & filename})
                End If
                Return False
            End If

            If raiseErrorMsgs = True Then
                ' Unknown nodes are only logged at Debug level. Without the handler the
                ' serializer skips them silently, so extra elements never fail the read either
                ' way.
                AddHandler theSerializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            End If

            ' Parse it... and put it in the object.

            If raiseErrorMsgs = True Then
                MessageRaising.RaiseMessage(SeverityLevel.Debug, "BXEM-0006", _
                    String.Format("Deserializing emissions data from '{0}'...", filename))
            End If

            mRawEmissions = CType(theSerializer.Deserialize(theXmlReader), Emissions)

            If raiseErrorMsgs = True Then
                RemoveHandler theSerializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            End If

            ' Done. 

            Return True

        Catch ex As Exception
            ' The level depends on the file name alone. Names ending in "xml" report an Error
            ' to the user; any other name only raises a Notice.
            If raiseErrorMsgs = True Then
                ' 20130917, Material safety data sheet files are... xml?!. We have to be able to deal 
                ' with those gracefully.
                If filename.EndsWith("xml", StringComparison.InvariantCultureIgnoreCase) = True Then
                    MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.User, "BXEM-0007", _
                        String.Format("Cannot deserialize (read) emissions data. {0} {1}", ex.Message, filename))
                Else
                    MessageRaising.RaiseMessage(SeverityLevel.Notice, "BXEM-0047", _
                        String.Format("Cannot deserialize (read) emissions data. {0} {1}", ex.Message, filename))
                End If
            End If
            Return False
        Finally
            theSerializer = Nothing
            If theXmlReader IsNot Nothing Then
                theXmlReader.Close()
                theXmlReader = Nothing
            End If
            If theStringReader IsNot Nothing Then
                theStringReader.Close()
                theStringReader = Nothing
            End If
        End Try
    End Function

    '*****************************************************************************************************
    ' Our data may contain portions that are commented out. Some of those commented out portions should
    ' be uncommented so they can be parsed ([DateFrom]<!--</Emissions>--><!--EOFLantarel--> ...). Un-comment 
    ' those portions of the Xml.
    '*****************************************************************************************************

    Private Function ReadFromFile_FixupCustomLantarelXml(ByVal theFileContents As String) As String

        ' 20120405, Some XML files do not play nicely with de-serialization. For instance: 
        ' [DateFrom]</Emissions><!--EOFECMPS-->
        ' Modify the XML file to play nice...

        theFileContents = theFileContents.Replace _
            (String.Format("</{0}>{1}", cTagEmissions, cCommentEOFECMPS), _
             String.Format("<!--</{0}>-->{1}", cTagEmissions, cCommentEOFECMPS))

        ' The comment can eat the extra Lantarel postfix. For instance: [DateFrom]<!--</Emissions>--><!--EOFLantarel-->
        ' Modify the XML file to play nice...

        theFileContents = theFileContents.Replace _
            (String.Format("<!--</{0}>-->{1}", cTagEmissions, cCommentEOFLantarel), _
             String.Format("</{0}>{1}", cTagEmissions, cCommentEOFLantarel))

        ' Some XML files have inadvertent comments (some of the data was commented out
        ' erroneously). For instance: <!--<LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData>-->
        ' Modify the XML file to play nice...

        theFileContents = theFileContents.Replace _
           (String.Format("<!--<{0}>", cTagLantarelNSPS4TMonthlyData), _
            String.Format("<{0}>", cTagLantarelNSPS4TMonthlyData))
        ' These two Replace calls undo exactly the two wrapping Replace calls in
        ' WriteToFile_FixupCustomLantarelXml. If the wrapping text changes in one place, the
        ' other must change with it.
        theFileContents = theFileContents.Replace _
            (String.Format("</{0}>-->", cTagLantarelNSPS4TMonthlyData), _
             String.Format("</{0}>", cTagLantarelNSPS4TMonthlyData))

        ' Worked example: a saved tail
        ' "</Emissions><!--EOFECMPS--><!--<LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData>--><!--</Emissions>--><!--EOFLantarel-->"
        ' becomes
        ' "<!--</Emissions>--><!--EOFECMPS--><LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData></Emissions><!--EOFLantarel-->".
        ' The monthly data then parses as the last children of Emissions. Text without these
        ' markers passes through unchanged.
        Return theFileContents
    End Function

    '*****************************************************************************************************
    ' We deal with some XML files that contain unknown nodes (or require serious massaging). This is called
    ' when a 'Foo' is encountered. We can just log it. (Trace level). We used to throw errors... but now
    ' we just trace them... enough to diagnose user issues.
    '*****************************************************************************************************

    Private Sub DeserializationEventHandler_UnknownNode(sender As Object, e As XmlNodeEventArgs)
        MessageRaising.RaiseMessage(SeverityLevel.Debug, "BXEM-0008", _
            "Found unknown XML node.", _
            New String() {"NodeName=" & e.Name, "NodeType=" & e.NodeType.ToString(), _
                          "NodeText=" & e.Text, "Line=" & e.LineNumber, "Col=" & e.LinePosition})
    End Sub

#End Region

#Region "Write/Serialize"

    Public Function WriteToFile(ByVal filename As String, _
                                Optional ByVal xmlComment As String = Nothing) As Boolean

        ' Nothing to write.

        If mRawEmissions Is Nothing Then
            ' Returns False without raising any message.
            Return False
        End If

        Dim aStream As FileStream = Nothing
        Dim aBuild As String

        ' Get our build from the installer - to tag the XML file we emit.

        Dim theWindowsInstallerInfo As WindowsInstallerInfo = New WindowsInstallerInfo( _
            WindowsInstallerInfo.ProductEnum.ApplicationBreeze)
        ' The build text only goes into the header comment, so a missing install does not stop
        ' the write.
        If theWindowsInstallerInfo.IsInstalled = False Then
            aBuild = "(not installed)"
        Else
            aBuild = theWindowsInstallerInfo.InstalledProductName
        End If
        theWindowsInstallerInfo = Nothing

        Try
            Dim memoryStream As New MemoryStream()
            Dim theSerializer As XmlSerializer = New XmlSerializer(GetType(Emissions))
            ' This is UTF-8 without a byte order mark, and the file below is written with the
            ' same encoding.
            Dim theXmlTextWriter As XmlTextWriter = New XmlTextWriter(memoryStream, New System.Text.UTF8Encoding(False))
            Dim theFileContents As String

            theXmlTextWriter.Formatting = Formatting.Indented ' ... look nice.
            theXmlTextWriter.WriteStartDocument()
            ' Comments before the root element are skipped on read, so these header lines do
            ' not affect deserialization.
            theXmlTextWriter.WriteComment(String.Format(" Generated by {0} version {1} (assembly {2}). ", _
                 My.Application.Info.ProductName, aBuild, My.Application.Info.Version))
            ' hh with tt is a 12-hour clock with the current culture's AM/PM designator, so
            ' 14:05 is written as 02:05:00 followed by the PM designator.
            theXmlTextWriter.WriteComment(String.Format(" Generated {0}. ", _
                 Date.Now.ToString("yyyy/MM/dd hh:mm:ss tt")))
            ' XmlTextWriter.WriteComment throws on text that contains "--" or ends with "-".
            ' That lands in the Catch, and the write returns False.
            If String.IsNullOrEmpty(xmlComment) = False Then
                theXmlTextWriter.WriteComment(xmlComment)
            End If
            theSerializer.Serialize(theXmlTextWriter, mRawEmissions)
            memoryStream.Seek(0, SeekOrigin.Begin)
            theFileContents = New StreamReader(memoryStream).ReadToEnd()
            ' Closing the writer also closes memoryStream, so the text has to be read back
            ' before this.
            theXmlTextWriter.Close()

            ' Clean up the text if we can.

            theFileContents = WriteToFile_FixupCustomLantarelXml(theFileContents)

            ' The file is opened only after serialization and the fixup have succeeded, so a
            ' failure there leaves an existing file untouched. From here on FileMode.Create
            ' truncates it, and FileShare.Read still lets readers open it.
            aStream = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.Read)

            Dim aWriter As New StreamWriter(aStream, New System.Text.UTF8Encoding(False))

            aWriter.Write(theFileContents)
            aWriter.Flush()
            aWriter.Close()
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, UserDisplayLevel.User, _
                                        "BXEM-0009", "Cannot write emissions data to file.", _
                                        New String() {"Dest=" & filename, "Msg=" & ex.Message})
            MessageRaising.RaiseMessage(SeverityLevel.Debug, "BXEM-0009", _
                                        ex.Message, New String() {ex.StackTrace})
            If Not aStream Is Nothing Then
                If aStream.CanWrite Then
                    aStream.Flush()
                End If
            End If
            Return False
        Finally
            If Not aStream Is Nothing Then
                aStream.Close()
                aStream = Nothing
            End If
        End Try
    End Function

    '*****************************************************************************************************
    ' Serialize our custom Lantarel XML files such that they can be read either in the original or the
    ' new monthly data format.
    '*****************************************************************************************************

    Private Function WriteToFile_FixupCustomLantarelXml(ByVal xmlContent As String) As String

        ' If they have nothing.

        If xmlContent.IndexOf(cTagLantarelNSPS4TMonthlyData) = -1 Then
            ' Without monthly data the serializer output is saved as is, with one ordinary
            ' closing tag. The test uses the bare tag name, so empty self-closing elements
            ' also pass it.
            Return xmlContent
        End If

        ' 20120405, We have to serialize the file in a certain way to be compatible with
        ' the legacy CEM XML files and ECMPS. Modify the XML such that the closing tag shows up as this: 
        ' <!--</Emissions>--><!--EOFLantarel-->

        xmlContent = xmlContent.Replace _
            (String.Format("</{0}>", cTagEmissions), _
             String.Format("<!--</{0}>-->{1}{2}", cTagEmissions, cCommentEOFLantarel, Environment.NewLine))

        ' Relocate the </Emissions><!--EOFECMPS--> lines.
        ' The '</Emissions><!--EOFECMPS-->' should be right before the '<LantarelNSPS4TMonthlyData>' data. For
        ' example, '[DateFrom]</Emissions><!--EOFECMPS--><LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData>'

        Dim theLantarelProprietaryDataIndex As Integer = xmlContent.IndexOf(String.Format("<{0}>", cTagLantarelNSPS4TMonthlyData))
        If theLantarelProprietaryDataIndex = -1 Then
            theLantarelProprietaryDataIndex = xmlContent.IndexOf(String.Format("<!--</{0}>-->", cTagEmissions))
        End If

        ' Example: "...<DateFrom/>
        ' <LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData><!--</Emissions>--><!--EOFLantarel-->"
        ' becomes "...<DateFrom/> </Emissions><!--EOFECMPS--><LantarelNSPS4TMonthlyData>...".
        ' Everything from the first monthly opening tag to the old end now sits after the
        ' root's closing tag. The monthly data must therefore be the last children of
        ' Emissions, or other elements end up as live markup after the root.
        xmlContent = (String.Format("{0}</{1}>{2}{3}", _
                                          xmlContent.Substring(0, theLantarelProprietaryDataIndex), _
                                          cTagEmissions, _
                                          cCommentEOFECMPS, _
                                          xmlContent.Substring(theLantarelProprietaryDataIndex)))

        ' Our monthly data is embedded like a foreign XML blob. Comment that out 
        ' so it does not show up in the CDX-accepted document: 
        ' <!--<LantarelNSPS4TMonthlyData>...</LantarelNSPS4TMonthlyData>-->

        xmlContent = xmlContent.Replace _
            (String.Format("<{0}>", cTagLantarelNSPS4TMonthlyData), _
             String.Format("<!--<{0}>", cTagLantarelNSPS4TMonthlyData))
        ' After this, the only live closing tag is the inserted one. Everything after it is
        ' comments, which XML allows after the root element, so the file stays well-formed.
        xmlContent = xmlContent.Replace _
            (String.Format("</{0}>", cTagLantarelNSPS4TMonthlyData), _
             String.Format("</{0}>-->", cTagLantarelNSPS4TMonthlyData))
        ' Empty elements have no separate closing tag, so the two wrapping Replace calls miss
        ' them. They are dropped instead, and so are not read back either. Both spacings are
        ' removed, with and without the space before "/>".
        xmlContent = xmlContent.Replace(String.Format("<{0}/>", cTagLantarelNSPS4TMonthlyData), "")
        xmlContent = xmlContent.Replace(String.Format("<{0} />", cTagLantarelNSPS4TMonthlyData), "")

        ' Done.

        Return xmlContent
    End Function

#End Region

End Class
