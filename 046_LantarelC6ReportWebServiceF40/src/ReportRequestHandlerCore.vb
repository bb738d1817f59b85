Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Xml
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.XmlUtilities.Jalvivex1.DotNet4


Friend Class ReportRequestHandlerCore

    ''' <summary>Call the reportservice with the query string from the client query, 
    ''' parse the response to get the report filename.
    ''' </summary>
    ''' <param name="responseReportFilename">Pathname for the newly minted downloadable file, parsed from the reportservice response message.</param>
    ''' <param name="responseErrorMsg">Error message.</param>
    ''' <remarks>Called by either ReportRequestHandler or ReportBytesRequestHandler just after the contructor for either kind of handler gets control.</remarks>
    Friend Shared Function CallReportService(ByVal context As System.Web.HttpContext, _
                                             ByRef responseReportFilename As String, _
                                             ByRef responseErrorMsg As String) As Boolean

        Dim requestParamsNameValueCollection As System.Collections.Specialized.NameValueCollection = Nothing 'Request params using System.Web ('HTTPUtility' in .NET1)
        Dim requestParamsStringDictionary As Dictionary(Of String, String) = Nothing 'Request params using Dictionary
        Dim requestSiteid As String = "" 'Requested Site ID, from QueryString
        Dim requestOptions As String = "" 'Request options, from QueryString
        Dim errorMessage As String = Nothing

        Dim dahsIniInfoDahsInfo As ZZDahsIniMain = Nothing 'Config info read from Dahs.Ini

        'Initialization
        Dim success As Boolean = True 'No errors yet.
        responseReportFilename = Nothing
        responseErrorMsg = Nothing


        ' Get the params passed by the client in the query string.
        Try
            requestParamsNameValueCollection = HttpContext.Current.Request.QueryString
        Catch ex As Exception
            'On error turn of the validateRequest feature, which catches & terminates on < or > in querystring.
            success = False
            errorMessage = "Invalid query string [C6RWS-0002]"
        End Try

        If requestParamsNameValueCollection Is Nothing OrElse _
            requestParamsNameValueCollection.Count = 0 Then
            success = False
            errorMessage = "Invalid query string [C6RWS-0003]"
            'No query string provided - cannot process a report = server error with missing parameter.

        Else
            ' We have a query string.

            ' Copy the params into something less weird-to-manipulate.
            Try
                requestParamsStringDictionary = requestParamsNameValueCollection.AllKeys.Where(Function(key) key IsNot Nothing).ToDictionary(Function(key) key, Function(key) requestParamsNameValueCollection(key))
                ' Options given without '=' are kept by the collection under a null key; add them as options with no value.
                Dim flagOptions As String() = requestParamsNameValueCollection.GetValues(CType(Nothing, String))
                If flagOptions IsNot Nothing Then
                    For Each flagOption As String In flagOptions
                        If String.IsNullOrEmpty(flagOption) = False AndAlso requestParamsStringDictionary.ContainsKey(flagOption) = False Then
                            requestParamsStringDictionary.Add(flagOption, String.Empty)
                        End If
                    Next
                End If
                If requestParamsStringDictionary Is Nothing Then
                    success = False
                    errorMessage = "Invalid query string [C6RWS-0004]"
                End If
            Catch ex As Exception
                success = False
                errorMessage = "Invalid query string [C6RWS-0005]"
            End Try

            If success = True Then
                ' Look for the SITEID within the query string; accept any combination of upper & lower case.
                If requestParamsStringDictionary.TryGetValue("siteid", requestSiteid) = False Then
                    If requestParamsStringDictionary.TryGetValue("SiteID", requestSiteid) = False Then
                        requestParamsStringDictionary.TryGetValue("SITEID", requestSiteid)
                    End If
                End If
                If String.IsNullOrWhiteSpace(requestSiteid) Then
                    success = False
                    errorMessage = "Invalid query string; missing site ID [C6RWS-0006]"
                End If
            End If

            If success = True Then
                ' Check the sitelist for a Site that matches the Site list; set defaults.
                If Global_asax.DahsIniInfo.ChooseDahs4GetNewInstanceWithSingleDahsInfo(requestSiteid, True, True, dahsIniInfoDahsInfo) = False Then
                    success = False
                    errorMessage = String.Format("Site ID '{0}' is not valid [C6RWS-0007]", requestSiteid)
                End If
            End If


            If success = True Then
                ' Get the report type (format 4 export).
                Dim reportFormat4Export As String = Nothing
                If requestParamsStringDictionary.TryGetValue("fmt", reportFormat4Export) = False Then
                    If requestParamsStringDictionary.TryGetValue("Fmt", reportFormat4Export) = False Then
                        requestParamsStringDictionary.TryGetValue("FMT", reportFormat4Export)
                    End If
                End If

                If String.IsNullOrWhiteSpace(reportFormat4Export) Then
                    success = False
                    errorMessage = "Invalid query string; missing report format [C6RWS-0008]"
                Else

                    Select Case reportFormat4Export.ToUpper
                        Case "PDF", "1"
                        Case "XDP", "9"
                        Case "CSV", "2", "12", "17"
                        Case "XLS", "3"
                        Case "XLSX", "16"
                        Case "DOC", "10"
                        Case "DOCX", "18"
                        Case Else
                            success = False
                            errorMessage = "Invalid query string; unrecognized report format [C6RWS-0009]"
                    End Select

                End If

            End If

            If success = True Then
                'Build a command-line string to pass to reportservice.exe.
                'Save it as a String to be passed to reportservice.exe.
                'Add results of the screened query string.

                'Check for required savetotempfile
                If requestParamsStringDictionary.ContainsKey("savetotempfile") = False Then
                    requestOptions = requestOptions & "/savetotempfile "
                End If

                ' Expand the list of options from the querystring.
                For Each kvp As KeyValuePair(Of String, String) In requestParamsStringDictionary
                    If String.IsNullOrWhiteSpace(kvp.Value) Then
                        requestOptions = requestOptions & String.Format("/{0} ", kvp.Key)
                    ElseIf String.Compare(kvp.Key, "/start=".Replace("/", String.Empty).Replace("=", String.Empty), True) = 0 OrElse _
                            String.Compare(kvp.Key, "/unitpidlist=".Replace("/", String.Empty).Replace("=", String.Empty), True) = 0 Then
                        ' Value is a literal character string to be searched for literally. Include required quote marks for 'start' field option.
                        ' The VALUE may contain character(s) which terminate the query, so enclose value in quotes.
                        requestOptions = requestOptions & String.Format("/{0}=""{1}"" ", kvp.Key, kvp.Value.Replace("""", String.Empty))
                    Else
                        ' Some option VALUES are macro character strings expanded at a later step. Don't use quotes here.
                        requestOptions = requestOptions & String.Format("/{0}={1} ", kvp.Key, kvp.Value)
                    End If
                Next

                ' Don't allow /SAVEAS option; a web client is designed to retrieve a report, not save it somewhere.
                If requestOptions.IndexOf("/saveas", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    success = False
                    errorMessage = "Invalid query string; saveas is not a valid option for a web client [C6RWS-0010]"
                End If

                ' Don't allow /getbytes option; this report will also generate a downloadable file.
                'A getbytes-only report is already covered by the ReportBytesRequestHandler.
                If requestOptions.IndexOf("/getbytes", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    success = False
                    errorMessage = "Invalid query string; getbytes is not a valid option for a web client [C6RWS-0011]"
                End If

            End If

            If success = True Then
                ' Has 'RT' been defined? Must have a database connection for a reportservice command.
                If String.IsNullOrWhiteSpace(dahsIniInfoDahsInfo.SqlConnectionString_Realtime) Then
                    success = False
                    errorMessage = String.Format("Cannot connect to database [C6RWS-0012]")
                End If
            End If

        End If

        ' Send the commandline to reportservice by storing an XML message in the 'realtime' database.
        ' Command msgs that display, print or save report files use the handle/lock field to assign the unit for the message.
        Dim messageTypeColumnName As String = "C5RGCOMMAND"
        Dim messageForCedarRealtimeDB As String = Nothing
        Dim messageId As String = Nothing

        ' ----------------------- Parse and execute reportservice commands to create report file. --------------
        If success = True Then
            'Parse and execute reportservice commands to create report file.
            'A reportservice command 'C5RGCOMMAND' message encodes its params as attributes of a vanilla XML doc.
            Dim msgStream As MemoryStream = Nothing
            Try
                ' Large enough to hold command & response messages.
                msgStream = New MemoryStream(2000)
            Catch ex As Exception
                success = False
                errorMessage = "Error [C6RWS-0013]; " & ex.Message
            End Try

            Dim rawUrl As String = Nothing
            Dim userHostAddress As String = Nothing
            Dim userHostName As String = Nothing
            Dim forwardedFor As String = Nothing
            Try
                rawUrl = HttpContext.Current.Request.RawUrl
                userHostAddress = HttpContext.Current.Request.UserHostAddress
                userHostName = HttpContext.Current.Request.UserHostName
                forwardedFor = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR") 'this may be null - OK.
            Catch ex As Exception
                'Ignore
            End Try

            'Create the XML doc in a string builder.
            Dim xmlStringBuilder As StringBuilder = New StringBuilder(2000)

            'response params
            If success = True Then

                ' Format a reportservice command.
                'A reportservice command embeds its params as attributes of a vanilla XML doc.
                Dim xmlw As XmlWriter = XmlWriter.Create(xmlStringBuilder, _
                                                          New XmlWriterSettings() With {.ConformanceLevel = ConformanceLevel.Fragment})
                xmlw.WriteStartElement("Command")
                xmlw.WriteAttributeString("action", "RunReport")
                xmlw.WriteAttributeString("cmdline", requestOptions)
                xmlw.WriteComment(String.Format("RawURL: {0}", rawUrl))
                xmlw.WriteComment(String.Format("UserHostAddress {0}", userHostAddress))
                If String.CompareOrdinal(userHostName, userHostAddress) <> 0 Then
                    xmlw.WriteComment(String.Format("UserHostName {0}", userHostName))
                End If
                If String.IsNullOrEmpty(forwardedFor) = False Then
                    xmlw.WriteComment(String.Format("Forwarded-For {0}", forwardedFor))
                End If
                xmlw.WriteEndElement()
                xmlw.Close()

                'Create the XML message
                messageForCedarRealtimeDB = xmlStringBuilder.ToString
            End If

            If success = True Then
                ' Create the msg record in the Realtime db.
                Try
                    success = Global_asax.DBILMain.CedarDBRealtime.CreateMsgRecord(messageId, _
                                                                                   requestSiteid, _
                                                                                   messageTypeColumnName, _
                                                                                   messageForCedarRealtimeDB, _
                                                                                   Nothing, _
                                                                                   Nothing, _
                                                                                   "C6RWS-0014")
                Catch ex As Exception
                    success = False
                    errorMessage = String.Format("Error; Cannot create message [C6RWS-0015]; {0}", ex.Message)
                End Try
            End If

            If success = True Then
                ' Wait for response.
                ' Does an XML message record exist for this initiating request message?
                Dim tempCountOfMillisecondsWaiting As Integer = Nothing
                Dim realtimeDBMsgRecord As IRealtimeMsgRecord = Nothing
                Const c_tempCountOfMillisecondsToWaitBetweenDBPolls As Integer = 500

                Do

                    System.Threading.Thread.Sleep(c_tempCountOfMillisecondsToWaitBetweenDBPolls)
                    tempCountOfMillisecondsWaiting += c_tempCountOfMillisecondsToWaitBetweenDBPolls

                    Try
                        realtimeDBMsgRecord = Nothing
                        realtimeDBMsgRecord = Global_asax.DBILMain.CedarDBRealtime.GetMessageRecord(requestSiteid, messageId)
                    Catch ex As Exception
                        errorMessage = String.Format("Error; cannot load message record [C6RWS-0016]; ID={0}; {1}", messageId, ex.Message)
                    End Try

                    If realtimeDBMsgRecord IsNot Nothing AndAlso _
                            tempCountOfMillisecondsWaiting < (60000 * 20) AndAlso _
                            (String.IsNullOrEmpty(realtimeDBMsgRecord.State) OrElse _
                                realtimeDBMsgRecord.State = "STARTED" OrElse _
                                realtimeDBMsgRecord.State = "INPROGRESS") Then
                        ' Still in progress; keep waiting.
                    Else
                        Exit Do
                    End If

                Loop

                ' Got a response message.
                If realtimeDBMsgRecord Is Nothing Then
                    errorMessage = String.Format("Error; Message record does not exist [C6RWS-0017]; {0}", errorMessage)
                ElseIf String.IsNullOrEmpty(realtimeDBMsgRecord.ResponseXValue) Then
                    errorMessage = String.Format("Error; ResponseXValue is blank [C6RWS-0018]; ID={0}; State={1}", messageId, realtimeDBMsgRecord.State)
                Else
                    'The response from reportservice.exe is the filename saved on the server for the report file.
                    Dim xmldoc As XmlDocument = ZZXmlMethods.GetXmlDocumentFromFragment(realtimeDBMsgRecord.ResponseXValue, "root")
                    If xmldoc Is Nothing = False Then
                        responseReportFilename = xmldoc.GetElementAsString("/root/ActualFilename")
                    End If

                End If
            End If

        End If


        If String.IsNullOrWhiteSpace(responseReportFilename) = False Then
            Return True
        ElseIf String.IsNullOrEmpty(errorMessage) = False Then
            responseErrorMsg = String.Format("{0} [C6RWS-0019]", errorMessage)
            Return False
        Else
            responseErrorMsg = "No error message available [C6RWS-0020]"
            Return False
        End If

    End Function

    ''' <summary>Downloads file to client for presentation.
    ''' </summary>
    ''' <param name="context">HTTPContext</param>
    ''' <param name="filenameForUser">Filename (without pathname) to be displayed to user.</param>
    ''' <param name="actualPathAndFile">Full pathname of report file to downloaded.</param>
    Friend Shared Sub DownloadFile(ByVal context As System.Web.HttpContext, _
                                   ByVal filenameForUser As String, _
                                   ByVal actualPathAndFile As String)

        Dim fileinfo As New System.IO.FileInfo(actualPathAndFile)

        'Determine headers to send.
        With context.Response
            .AppendHeader("Content-Disposition", "inline; filename=" & filenameForUser)
            .AppendHeader("Content-Length", fileinfo.Length.ToString) 'Needed to allow automatic user display.
            .ContentType = ReportRequestHandlerCore.GetMimeType(fileinfo.Extension) 'MIME type known to browser.
            .WriteFile(fileinfo.FullName)
        End With

    End Sub

    ''' <summary>Generate a MIME type used to display a file in a browser from the filename's extension.
    ''' </summary>
    ''' <remarks>An MVC program would generate this automatically.</remarks>
    ''' <param name="filename">Name of file to choose according to file's extension.</param>
    ''' <returns>MIME string.</returns>
    Friend Shared Function GetMimeType(ByVal filename As String) As String
        Select Case System.IO.Path.GetExtension(filename)
            Case ".htm", ".html"
                Return "text/HTML"
            Case ".txt", ".log"
                Return "text/plain"
            Case ".doc"
                Return "application/ms-word"
            Case ".docx"
                Return "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
            Case ".tiff", ".tif"
                Return "image/tiff"
            Case ".asf"
                Return "video/x-ms-asf"
            Case ".avi"
                Return "video/avi"
            Case ".zip"
                Return "application/zip"
            Case ".xls"
                Return "application/vnd.ms-excel"
            Case ".xlsx"
                Return "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
            Case ".csv"
                Return "text/csv"
            Case ".gif"
                Return "image/gif"
            Case ".jpg", ".jpeg"
                Return "image/jpeg"
            Case ".bmp"
                Return "image/bmp"
            Case ".wav"
                Return "audio/wav"
            Case ".mp3"
                Return "audio/mpeg3"
            Case ".mpg", ".mpeg"
                Return "video/mpeg"
            Case ".rtf"
                Return "application/rtf"
            Case ".asp"
                Return "text/asp"
            Case ".pdf"
                Return "application/pdf"
            Case ".fdf"
                Return "application/vnd.fdf"
            Case ".ppt"
                Return "application/mspowerpoint"
            Case ".dwg"
                Return "image/vnd.dwg"
            Case ".msg"
                Return "application/msoutlook"
            Case ".xml", ".sdxl"
                Return "application/xml"
            Case ".xdp"
                Return "application/vnd.adobe.xdp+xml"
            Case Else
                Return "application/octet-stream"
        End Select
    End Function

End Class
