' Loads and saves quality-assurance/certification data as XML, holding one QualityAssuranceAndCert
' object in mRawQACert. ReadFromFile replaces that object by deserializing a file. WriteToFile
' serializes the held object to a file, preceded by two header comments, and RawQACert exposes the
' object read-only. Both methods report failures through RaiseMessage and return a Boolean that
' callers must check. An instance built with the parameterless constructor has nothing to write
' until a ReadFromFile call succeeds.
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports Lantarel.Common.General


Namespace Lantarel.Breeze.XmlQACert


#Region "Wrapper for QA/Cert XML root element"

    Public Class QACertWrapper


#Region " RawQACert "

        ''' <summary>
        ''' The object both ReadFromFile and WriteToFile work on. It is Nothing until the second
        ''' constructor sets it or a read succeeds.
        ''' </summary>
        Private mRawQACert As QualityAssuranceAndCert

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Lets a caller wrap data built in memory and save it with WriteToFile without reading a
        ''' file first.
        ''' </summary>
        Public Sub New(ByVal QACert As QualityAssuranceAndCert)
            Me.New()
            mRawQACert = QACert
        End Sub

        Public ReadOnly Property RawQACert() As QualityAssuranceAndCert
            Get
                Return mRawQACert
            End Get
        End Property

#End Region


#Region " Read from file "

        ''' <summary>
        ''' Returns True only when the file exists, its root element suits the serializer and
        ''' deserialization completes. Passing raiseErrorMsgs as False suppresses every message,
        ''' including unknown-node reports, so a caller can probe a file quietly.
        ''' </summary>
        Public Function ReadFromFile(ByVal filename As String, Optional ByVal raiseErrorMsgs As Boolean = True) As Boolean
            Const PROC_NAME As String = "ReadFromFile"
            Dim fs As FileStream = Nothing
            Dim settings As New Xml.XmlReaderSettings
            Dim rdr As Xml.XmlReader = Nothing
            Dim QASerializer As XmlSerializer = Nothing

            Try

                ' Cleared first so that any False return leaves RawQACert as Nothing rather than
                ' holding data from an earlier read.
                Me.mRawQACert = Nothing

                If Not System.IO.File.Exists(filename) Then
                    If raiseErrorMsgs Then
                        RaiseMessage(SeverityLevel.Warn, "BXQA-0003", "Can't deserialize QA/cert data. File does not exist.", New String() {"File=" & filename})
                    End If
                    Return False
                End If

                fs = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read)
                rdr = Xml.XmlReader.Create(fs, settings)

                QASerializer = New XmlSerializer(GetType(QualityAssuranceAndCert))
                ' CanDeserialize only checks whether the reader's root element is the one the type
                ' expects, so a file with another XML structure is rejected here before any data
                ' is read.
                If Not QASerializer.CanDeserialize(rdr) Then
                    ' We get here when the XML reader is reading a different type of XML structure
                    If raiseErrorMsgs Then
                        RaiseMessage(SeverityLevel.Warn, "BXQA-0004", "Can't deserialize QA/cert data.", New String() {"Source=" & filename})
                    End If
                    Return False
                End If

                If raiseErrorMsgs Then
                    ' Attached only while deserializing and only when messages are wanted. Each
                    ' element or attribute that has no matching member produces one info message
                    ' with its line and column.
                    AddHandler QASerializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
                End If

                If raiseErrorMsgs Then
                    RaiseMessage(SeverityLevel.Info, "BXQA-0005", String.Format("Deserializing QA/cert data from '{0}'...", filename))
                End If

                ' Malformed XML or an unexpected structure throws here and is handled by the
                ' Catch, which leaves mRawQACert as Nothing.
                Me.mRawQACert = DirectCast(QASerializer.Deserialize(rdr), Global.Lantarel.Breeze.XmlQACert.QualityAssuranceAndCert)

                If raiseErrorMsgs Then
                    RemoveHandler QASerializer.UnknownNode, AddressOf DeserializationEventHandler_UnknownNode
                End If

                Return True

            Catch ex As Exception

                If raiseErrorMsgs Then
                    RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.All, "BXQA-0006", "Can't deserialize (read) QA/cert data. " & ex.Message, New String() {"Source=" & filename})
                End If

                Return False

            Finally
                ' The Finally also runs for the early Return False paths, so the reader and then
                ' its underlying stream are closed on every exit from the Try.
                QASerializer = Nothing
                If rdr IsNot Nothing Then
                    rdr.Close()
                    rdr = Nothing
                End If
                If fs IsNot Nothing Then
                    fs.Close()
                    fs = Nothing
                End If
            End Try

        End Function


        Private Sub DeserializationEventHandler_UnknownNode(ByVal sender As Object, ByVal e As System.Xml.Serialization.XmlNodeEventArgs)
            RaiseMessage(SeverityLevel.Info, "BXQA-0007", _
              "Found unknown XML node.", _
              New String() {"NodeName=" & e.Name, "NodeType=" & e.NodeType.ToString, "NodeText=" & e.Text, _
                            "Line=" & e.LineNumber, "Col=" & e.LinePosition})
        End Sub

#End Region


#Region " Write to file "

        Public Function WriteToFile(ByVal filename As String) As Boolean
            Const PROC_NAME As String = "WriteToFile"
            Dim fs As FileStream = Nothing

            ' With nothing to write, it returns False without creating or truncating the file and
            ' without raising a message.
            If Me.mRawQACert Is Nothing Then
                Return False
            End If

            ' Chooses the version text for the header comment: the installed product name, or
            ' "(not installed)" when the installer reports the product absent.
            Dim installer As New WindowsInstallerInfo(WindowsInstallerInfo.ProductEnum.QACert)
            Dim installerVerText As String
            If Not installer.IsInstalled Then
                installerVerText = "(not installed)"
            Else
                installerVerText = installer.InstalledProductName
            End If
            installer = Nothing

            Try
                ' FileMode.Create truncates an existing file, so output from an earlier run is
                ' replaced. FileShare.Read lets other readers open the file while it is being
                ' written.
                fs = New System.IO.FileStream(filename, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Read)

                Dim qaserializer As XmlSerializer = New XmlSerializer(GetType(QualityAssuranceAndCert))

                Dim xwriter As New XmlTextWriter(fs, System.Text.Encoding.UTF8)
                xwriter.Formatting = Formatting.Indented
                xwriter.WriteStartDocument()

                ' These comments come before the root element. On reading, CanDeserialize moves
                ' past comments to reach the root, so they do not affect ReadFromFile.
                xwriter.WriteComment(String.Format(" Generated by {0} version {1} (assembly {2}). ", _
                        My.Application.Info.ProductName, _
                        installerVerText, _
                        My.Application.Info.Version.ToString))

                ' Date.Now.ToString uses the current culture, so the timestamp's format depends on
                ' the machine's settings.
                xwriter.WriteComment(String.Format(" Generated at {0}. ", Date.Now.ToString))

                ' The serializer writes the root element through the indented UTF-8 writer.
                ' Closing the writer flushes its buffered output into the stream.
                qaserializer.Serialize(xwriter, Me.mRawQACert)
                xwriter.Close()

                fs.Close()

                Return True

            Catch ex As Exception
                ' Two messages are raised: a critical one shown to the user with the destination
                ' file, and an info one that carries the stack trace.
                RaiseMessage(SeverityLevel.Critical, UserDisplayLevel.All, "BXQA-0002", "Can't serialize (write) QA/cert data to file. " & ex.Message, New String() {"Dest=" & filename})
                RaiseMessage(SeverityLevel.Info, "BXMP-0002", ex.Message, New String() {ex.StackTrace})
                Return False
            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                    fs = Nothing
                End If
            End Try
        End Function

#End Region

    End Class

#End Region


End Namespace
