<%@ Page Title="CeDAR Web Report Service" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" CodeBehind="UrlFormat.aspx.vb" Inherits="Lantarel.C6.ReportWebService.F40.UrlFormat" %>

<asp:Content ID="HeaderContent" runat="server" ContentPlaceHolderID="HeadContent">
</asp:Content>
<asp:Content ID="BodyContent" runat="server" ContentPlaceHolderID="MainContent">
    <h2>
        Site List
    </h2>
    <asp:BulletedList ID="SiteList" runat="server"></asp:BulletedList>
    <h2>
        URL Format
    </h2>
    <p>
        Report.axd?siteid=SITE&amp;fmt=FORMAT&amp;name=value... runs a report and returns its file.
        FORMAT is PDF, XDP, CSV, XLS, XLSX, DOC or DOCX (or 1, 9, 2, 12, 17, 3, 16, 10, 18).
        Every parameter is passed to the report service as an option /name=value; saveas and getbytes are refused.
        Errors show on an error page.
    </p>
    <p>
        ReportBytes.axd takes the same parameters; an error comes back as a status 400 text.
    </p>
    <p>
        DataRequestHandler.ashx?siteid=SITE&amp;op=GetQATests&amp;testtypes=TYPES&amp;firstdate=DATE&amp;lastdate=DATE
        returns QA test records as XML.
    </p>
</asp:Content>
