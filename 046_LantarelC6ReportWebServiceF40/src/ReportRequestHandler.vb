Imports System
Imports System.IO
Imports System.Web
Imports System.Xml
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.XmlUtilities.DotNet4


Public Class ReportRequestHandler
    Implements IHttpHandler 'Interface allows a class to be used as an ASP.NET Handler.


    ''' <summary>This implements a .NET request handler for ASP.NET; this is called
    ''' when a request is made which requires execution of a report.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        Dim configXmlDoc As XmlDocument = New XmlDocument()

        ' Parse & execute the reportservice command.
        Dim ReportRequestSuccessfullyCompleted As Boolean
        Dim responseMsgOutputReportFilename As String
        Dim responseError As String = Nothing

        responseMsgOutputReportFilename = Nothing

        ReportRequestSuccessfullyCompleted = ReportRequestHandlerCore.CallReportService(context, _
                                                                 responseMsgOutputReportFilename, _
                                                                 responseError)

        If ReportRequestSuccessfullyCompleted = False Then

            ' Present the error message on the error display page.
            context.Items("C6RWSResponseErrorMsg") = responseError
            context.Items("C6RWSResponseErrorRawUrl") = context.Request.RawUrl
            context.Server.Transfer("~/ErrorDisplay.aspx")

        Else

            If File.Exists(responseMsgOutputReportFilename) = False Then

                context.Items("C6RWSResponseErrorMsg") = String.Format("Report file '{0}' does not exist [C6RWS-0001]", responseMsgOutputReportFilename)
                context.Items("C6RWSResponseErrorRawUrl") = context.Request.RawUrl
                context.Server.Transfer("~/ErrorDisplay.aspx")

            Else
                'Send the report file back to the client.
                ReportRequestHandlerCore.DownloadFile(context, Path.GetFileName(responseMsgOutputReportFilename), responseMsgOutputReportFilename)

                ' Cache the report for different times depending on its type.  Prevent caching for now
                context.Response.Expires = -1
                context.Response.Cache.SetAllowResponseInBrowserHistory(True)

            End If

        End If

    End Sub

    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable

        Get
            Return False 'only destruct (dispose?) of this instance of this requestHandler directly upon completion of web request
        End Get

    End Property

End Class 'ReportRequestHandler
