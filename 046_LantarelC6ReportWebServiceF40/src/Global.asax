<%@ Application Language="C#" Inherits="Lantarel.C6.ReportWebService.F40.Global_asax" %>
