Imports System.Web
Imports System.Web.Services
Imports System.Collections.Generic
Imports System.Text
Imports Lantarel.C6.DBIL.F40

''' <summary>
''' Handles one request per instance. It parses the query string and fetches the data. On any
''' failure it transfers to ErrorDisplay.aspx with every collected message.
''' </summary>
Public Class DataRequestHandler
    Implements System.Web.IHttpHandler

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        ' Log:
        Global_asax.WriteToLog("ProcessRequest " & HttpContext.Current.Request.RawUrl)

        ' Process request:
        Dim responseContentType As String = Nothing
        Dim responseContent As String = Nothing

        If GetDataToShow(context, responseContentType, responseContent) Then
            ' Request handling OK:
            context.Response.ContentType = responseContentType
            context.Response.Write(responseContent)

        Else
            ' Errors exist. Need to show the errors back to user:
            Dim errors As String

            ' Build the errors string:
            Dim sb As New StringBuilder
            ' AllErrors is never Nothing here, because every path that returns False from
            ' GetDataToShow adds at least one error first.
            For Each Err As Exception In context.AllErrors()
                ZZStringMethods.AddExceptionToStringBuilder(sb, Err, "")
            Next
            errors = sb.ToString
            sb = Nothing

            ' Log the errors:
            Global_asax.WriteToLog("Errors ----- ")
            Global_asax.WriteToLog(errors)
            Global_asax.WriteToLog("------------ ", True)

            ' Move to error display page:
            context.ClearError()
            ' ClearError stops ASP.NET from treating the request as failed. Items survive
            ' Server.Transfer because the target page runs on the same HttpContext. Transfer ends
            ' the response, so the closing log line below runs only on success.
            context.Items("C6RWSResponseErrorMsg") = errors
            context.Server.Transfer("~/ErrorDisplay.aspx")
        End If
        ' Log:
        Global_asax.WriteToLog("ProcessRequest done " & HttpContext.Current.Request.RawUrl, True)
    End Sub

    ' This method examines the query string and decides:
    '   (1) which dahsIni entry to use to make the request to instance; 
    '   (2) what type of request we should make to Cedar DB.
    ' Then, responseContent is loaded with the appropriate reply. responseContentType is set accordingly.
    ' Returns True if everything is OK.
    '   If any part of the steps above raises an exception, that exception is recorded, 
    '   any subsequent exceptions are ignored by calling AddError().
    Private Function GetDataToShow(ByVal context As HttpContext, ByRef responseContentType As String, ByRef responseContent As String) As Boolean
        ' The function-name variable is the result. Each later step runs only while it is still
        ' True, so usually only the first failure is reported.
        GetDataToShow = True    ' So far so good.

        Dim rawUrl As String = HttpContext.Current.Request.RawUrl   ' We will need the url for logging, in every call returning False.
        Dim querys As System.Collections.Specialized.NameValueCollection = Nothing
        Dim queryKeyValues As System.Collections.Generic.Dictionary(Of String, String) = Nothing

        Dim siteID As String = ""
        Dim requested_operation As String = ""
        Dim requested_dateText As String = ""
        Dim requested_dahsInfo As ZZDahsIniMain = Nothing   ' dahsInfo of instance that should be responding.

        responseContentType = Nothing
        responseContent = Nothing

        ' Break down the query string:
        Try
            querys = HttpContext.Current.Request.QueryString
        Catch ex As Exception
            GetDataToShow = False
            context.AddError(New Exception("Invalid query string [C6RWS-0000]", ex))
        End Try

        ' An empty query string is rejected here, before any key is looked up.
        If querys Is Nothing OrElse querys.Count = 0 Then
            GetDataToShow = False
            context.AddError(New Exception("Invalid query string [C6RWS-0000]"))

        Else
            ' query build as a dictionary, so keys can be easily retrieved by testing their existence:
            Try
                ' Keys are lowered so lookups ignore case. A parameter repeated in the URL arrives
                ' comma-joined: op=a&op=b gives "a,b". A bare token with no '=' has key Nothing
                ' and throws here, ending as an invalid query string.
                queryKeyValues = querys.AllKeys.ToDictionary(Function(key) key.ToLowerInvariant, Function(key) querys(key))

                If queryKeyValues Is Nothing Then
                    GetDataToShow = False
                    context.AddError(New Exception("Invalid query string [C6RWS-0000]"))
                End If
            Catch ex As Exception
                GetDataToShow = False
                context.AddError(New Exception("Invalid query string [C6RWS-0000]", ex))
            End Try

            If GetDataToShow Then
                ' Get the siteID from the query string. If it's not there, cannot go on:
                If Not queryKeyValues.TryGetValue("siteid", siteID) OrElse String.IsNullOrWhiteSpace(siteID) Then
                    GetDataToShow = False
                    context.AddError(New Exception("Invalid query string; missing site ID in query string [C6RWS-0000]"))
                End If
            End If

            If GetDataToShow Then
                ' We need to figure out which instance to direct the query to.
                ' We were given the siteID, need to find out the highly available information 
                ' such as Alarms DB, DataDB and RealtimeDB connection strings. Get them from dahs.ini:
                If Not Global_asax.DahsIniInfo.ChooseDahs4GetNewInstanceWithSingleDahsInfo(siteID, True, True, requested_dahsInfo) Then
                    GetDataToShow = False
                    context.AddError(New Exception(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Invalid query string; cannot find site ID '{0}' [C6RWS-0000]", siteID)))
                End If
            End If

            If GetDataToShow Then
                ' requested_dahsInfo gives dahsInfo of instance that should be responding to the query. Only need Config DB:
                If String.IsNullOrWhiteSpace(requested_dahsInfo.SqlConnectionString_Config) Then
                    GetDataToShow = False
                    context.AddError(New Exception(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Cannot connect to database [C6RWS-0000]")))
                End If
            End If
        End If


        If GetDataToShow Then
            ' Have valid site ID, 

            ' Get the operation from query string:
            If Not queryKeyValues.TryGetValue("op", requested_operation) OrElse String.IsNullOrWhiteSpace(requested_operation) Then
                GetDataToShow = False
                context.AddError(New Exception("Invalid query string; missing operation in query string [C6RWS-0000]"))
            End If
        End If

        If GetDataToShow Then
            ' Have valid operation, time to proceed.
            Select Case requested_operation.ToLowerInvariant

                ' The operation name matches in any letter case, so op=getqatests works.
                Case "GetQATests".ToLowerInvariant()
                    ' Find out which data set to query:
                    Dim qaTestTypes As String = Nothing
                    ' testtypes must be present but may be empty. When it is missing, the date
                    ' parsing below still runs, but no query is made.
                    If Not queryKeyValues.TryGetValue("testtypes", qaTestTypes) Then
                        GetDataToShow = False
                        context.AddError(New ArgumentException("Invalid query string; missing testtypes in query string [C6RWS-0000]"))
                    End If

                    ' Without firstdate or lastdate, the range runs from this fixed early default
                    ' up to tomorrow on the server's local clock.
                    Dim firstDate As New DateTime(1900, 1, 1)
                    If queryKeyValues.TryGetValue("firstdate", requested_dateText) Then
                        ' TryParse uses the server's culture. An unparsable value is rejected
                        ' and no query is made.
                        If Not Date.TryParse(requested_dateText, firstDate) Then
                            GetDataToShow = False
                            context.AddError(New ArgumentException("Invalid query string; invalid firstdate in query string [C6RWS-0000]"))
                        End If
                    End If
                    Dim lastDate As Date = Date.Today.AddDays(1)
                    If queryKeyValues.TryGetValue("lastdate", requested_dateText) Then
                        If Not Date.TryParse(requested_dateText, lastDate) Then
                            GetDataToShow = False
                            context.AddError(New ArgumentException("Invalid query string; invalid lastdate in query string [C6RWS-0000]"))
                        End If
                    End If
                    If GetDataToShow Then
                        GetDataToShow = GetDataToShow_GetQATestsAsXml(context, siteID, CedarDBData.QATableEnum.Tests, firstDate, lastDate, qaTestTypes, responseContentType, responseContent)
                    End If

                Case Else
                    GetDataToShow = False
                    context.AddError(New ArgumentException("Invalid operation specified in query string [C6RWS-0000]"))

            End Select
        End If
    End Function

    Private Function GetDataToShow_GetQATestsAsXml(ByVal context As HttpContext,
                                                   ByVal siteID As String,
                                                   ByVal dataTable As CedarDBData.QATableEnum,
                                                   ByVal firstDate As Date,
                                                   ByVal lastDate As Date,
                                                   ByVal testTypes As String,
                                                   ByRef responseContentType As String,
                                                   ByRef responseContent As String) As Boolean
        GetDataToShow_GetQATestsAsXml = True

        Try
            Dim responseXml As String = Nothing

            responseXml = Global_asax.DBILMain.CedarDBData.GetQARecordsAsXml(siteID, dataTable, firstDate, lastDate, testTypes, 0, 0, "", "", "", "", False, False, False)

            ' Nothing and a blank string fail with different messages, which tells a failed fetch
            ' apart from an empty result.
            If responseXml Is Nothing Then
                GetDataToShow_GetQATestsAsXml = False
                context.AddError(New Exception("Cannot get data [C6RWS-0000]"))

            Else
                responseContent = responseXml
                If String.IsNullOrWhiteSpace(responseContent) Then
                    GetDataToShow_GetQATestsAsXml = False
                    context.AddError(New Exception("No data [C6RWS-0000]"))

                Else
                    responseContentType = "application/xml"
                End If
            End If


        Catch ex As Exception
            GetDataToShow_GetQATestsAsXml = False
            context.AddError(New Exception("Cannot get data [C6RWS-0000]", ex))
        End Try

    End Function

    ''' <summary>
    ''' False makes ASP.NET create a fresh handler for each request instead of reusing this one.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
