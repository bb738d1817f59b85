' Loads facility/unit configuration from XML into a BreezeConfig object, looks up facilities by
' ORIS number, and writes the configuration back as indented UTF-8 XML. Both read methods clear
' the held configuration first and check the root element with CanDeserialize. They log unknown
' nodes through a handler attached only while Deserialize runs, then prune blank period entries
' with Fixup. Failures are reported through MessageRaising and a False return rather than thrown.
' WriteToFile needs a configuration from an earlier successful read.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Lantarel.Common.General

Public Class BreezeConfigWrapper

    ''' <summary>
    ''' Cleared at the start of each read, so a read that fails before deserializing leaves it
    ''' Nothing; a failure inside Fixup leaves the deserialized object in place.
    ''' </summary>
    Private mRawConfig As BreezeConfig

    Public ReadOnly Property RawConfig() As BreezeConfig
        Get
            Return mRawConfig
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no configuration is loaded, so callers must check before enumerating.
    ''' </summary>
    Public ReadOnly Property Facilities() As List(Of BreezeConfigFacility)
        Get
            If Not mRawConfig Is Nothing Then
                Return mRawConfig.Items
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Linear scan in list order, so with duplicate ORIS values the first one wins. Non-numeric
    ''' ORIS strings are skipped rather than throwing in CInt; for example "003" matches oris 3.
    ''' </summary>
    Public Function FindFacility(ByVal oris As Integer) As BreezeConfigFacility
        If Not mRawConfig Is Nothing Then
            For Each facility As BreezeConfigFacility In Facilities
                If IsNumeric(facility.ORIS) AndAlso CInt(facility.ORIS) = oris Then
                    Return facility
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only after deserialization succeeds. Passing removeBlankEntries False keeps the
    ''' raw data, with blank periods and empty UnitStackIDs untouched.
    ''' </summary>
    Public Function ReadFromFile(ByVal filename As String, Optional ByVal removeBlankEntries As Boolean = True) As Boolean
        mRawConfig = Nothing
        ' A missing file is reported before any stream is opened, so the Finally block has nothing
        ' to close.
        If Not File.Exists(filename) Then
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0001", "Can't load facility/unit configuration. File does not exist.", "File=" + filename)
            Return False
        End If

        Dim fs As FileStream = Nothing
        Dim xsettings As New XmlReaderSettings()
        Dim xreader As XmlReader = Nothing
        Dim xser As XmlSerializer = Nothing
        Try
            fs = New FileStream(filename, FileMode.Open, FileAccess.Read)
            xreader = XmlReader.Create(fs, xsettings)
            xser = New XmlSerializer(GetType(BreezeConfig))
            ' CanDeserialize checks that the reader sits on the root element the serializer
            ' expects; a wrong root returns False here without an exception, and Finally still
            ' closes the reader and stream.
            If Not xser.CanDeserialize(xreader) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0002", "Can't deserialize facility/unit configuration.", "Source=" + filename)
                Return False
            End If
            ' Without this handler, elements and attributes that do not map to BreezeConfig are
            ' silently dropped; here each one is logged at Info level, and deserialization
            ' continues.
            AddHandler xser.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BUI-0003", String.Format("Deserializing facility/unit configuration from '{0}'...", filename))
            mRawConfig = DirectCast(xser.Deserialize(xreader), BreezeConfig)
            RemoveHandler xser.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            If removeBlankEntries Then
                Fixup()
            End If
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0004", "Can't deserialize (read) facility/unit configuration. " + ex.Message, "Source=" + filename)
            Return False
        Finally
            xser = Nothing
            If Not xreader Is Nothing Then
                xreader.Close()
                xreader = Nothing
            End If
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow as ReadFromFile, but the caller supplies the text and Fixup always runs. With
    ''' default XmlReaderSettings, closing xreader leaves the caller's TextReader open.
    ''' </summary>
    Public Function ReadFromXML(ByVal tr As TextReader) As Boolean
        mRawConfig = Nothing

        Dim xsettings As New XmlReaderSettings()
        Dim xreader As XmlReader = Nothing
        Dim xser As XmlSerializer = Nothing
        Try
            xreader = XmlReader.Create(tr, xsettings)
            xser = New XmlSerializer(GetType(BreezeConfig))
            If Not xser.CanDeserialize(xreader) Then
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0031", "Can't deserialize facility/unit configuration.")
                Return False
            End If
            AddHandler xser.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BUI-0032", "Deserializing facility/unit configuration from string...")
            mRawConfig = DirectCast(xser.Deserialize(xreader), BreezeConfig)
            RemoveHandler xser.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
            Fixup()
            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, "BUI-0033", "Can't deserialize (read) facility/unit configuration. " + ex.Message)
            Return False
        Finally
            xser = Nothing
            If Not xreader Is Nothing Then
                xreader.Close()
                xreader = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Requires mRawConfig to be loaded. Entries are collected first and removed in a second loop,
    ''' because removing from a collection during its own For Each throws.
    ''' </summary>
    Protected Sub Fixup()
        For Each facility As BreezeConfigFacility In mRawConfig.Items
            For Each unit As BreezeConfigFacilityUnit In facility.Units

                ' Remove blank Like Kind Analyzer Usage items
                Dim blankUsagePeriods As List(Of BreezeConfigFacilityUnitLKAnalyzerUsagePeriod) = New List(Of BreezeConfigFacilityUnitLKAnalyzerUsagePeriod)
                For Each lk As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In unit.LikeKindAnalyzerUsage
                    If String.IsNullOrEmpty(lk.FirstDateHourString) AndAlso _
                       String.IsNullOrEmpty(lk.LastDateHourString) AndAlso _
                       String.IsNullOrEmpty(lk.LikeKindCID) AndAlso _
                       String.IsNullOrEmpty(lk.OriginalCID) Then
                        blankUsagePeriods.Add(lk) ' Collect empty slots, removing in next step (avoids "for.. enumerate collection" error)
                    ElseIf String.IsNullOrEmpty(lk.UnitStackID) Then
                        lk.UnitStackID = unit.UnitID
                    End If
                Next
                For Each blank As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In blankUsagePeriods
                    unit.LikeKindAnalyzerUsage.Remove(blank)
                Next

                ' Remove blank Data Import Override Period items
                Dim blankOverridePeriods As List(Of BreezeConfigFacilityUnitDataImportOverridePeriod) = New List(Of BreezeConfigFacilityUnitDataImportOverridePeriod)
                ' Override periods are pruned the same way, but no defaults are filled in for the
                ' ones kept.
                For Each period As BreezeConfigFacilityUnitDataImportOverridePeriod In unit.DataImportOverridePeriods
                    If String.IsNullOrEmpty(period.FirstDateHourString) AndAlso _
                       String.IsNullOrEmpty(period.LastDateHourString) AndAlso _
                       String.IsNullOrEmpty(period.BreezeHourlyConfigItemName) AndAlso _
                       String.IsNullOrEmpty(period.OverrideValue) Then
                        blankOverridePeriods.Add(period)
                    End If
                Next
                For Each blank As BreezeConfigFacilityUnitDataImportOverridePeriod In blankOverridePeriods
                    unit.DataImportOverridePeriods.Remove(blank)
                Next

            Next
        Next
    End Sub

    ''' <summary>
    ''' Only logs the node with its name, type, text and position; deserialization is not stopped.
    ''' </summary>
    Private Sub DeserializationEventHandler_UnknownNode(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        MessageRaising.RaiseMessage(SeverityLevel.Info, "BUI-0005", "Found unknown XML node in facility/unit configuration.", _
                                    "NodeName=" + e.Name, "NodeType=" + e.NodeType.ToString(), "NodeText=" + e.Text, "Line=" + CStr(e.LineNumber), "Col=" + CStr(e.LinePosition))
    End Sub

    ''' <summary>
    ''' Returns False, without a message, when no configuration has been loaded.
    ''' </summary>
    Public Function WriteToFile(ByVal filename As String) As Boolean
        If mRawConfig Is Nothing Then
            ' Nothing to write... we have no data!
            Return False
        End If

        Dim fs As FileStream = Nothing
        Try
            ' FileMode.Create truncates an existing file; FileShare.Read lets other readers open
            ' it during the write.
            fs = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.Read)
            Dim xser As New XmlSerializer(GetType(BreezeConfig))
            Dim xtw As XmlTextWriter = New XmlTextWriter(fs, System.Text.Encoding.UTF8)
            xtw.Formatting = Formatting.Indented
            ' The declaration and comment are written before Serialize emits the root element, so
            ' the comment sits at document level.
            xtw.WriteStartDocument() ' Start of XML Document!
            xtw.WriteComment("This file contains facility/unit configuration settings for Breeze75-XML.")
            xser.Serialize(xtw, mRawConfig)
            ' Closing the writer flushes the buffered XML to the stream; the Close in Finally is
            ' then repeated.
            xtw.Close()
            fs.Close()
            Return True
        Catch ex As Exception
            ' Write failures reach the user at Critical level, and a second Info message carries
            ' the stack trace.
            MessageRaising.RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.User, "BUI-0034", "Can't serialize (write) Breeze configuration data to file. " + ex.Message, "Dest=" + filename)
            MessageRaising.RaiseMessage(SeverityLevel.Info, "BUI-0035", ex.Message, ex.StackTrace)
            Return False
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Function

End Class
