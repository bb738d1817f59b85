<%@ WebHandler Language="C#" CodeBehind="DataRequestHandler.ashx.vb" Class="Lantarel.C6.ReportWebService.F40.DataRequestHandler" %>
