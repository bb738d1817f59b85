<%@ Page Title="Error Page - CeDAR Web Report Service" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" CodeBehind="ErrorDisplay.aspx.vb" Inherits="Lantarel.C6.ReportWebService.F40.ErrorDisplay" %>

<asp:Content ID="HeaderContent" runat="server" ContentPlaceHolderID="HeadContent">
</asp:Content>
<asp:Content ID="BodyContent" runat="server" ContentPlaceHolderID="MainContent">
    <p>
   There was an error processing the request.
</p>
<p>
    <asp:Label ID="ErrorMessageLabel" runat="server" Text="ErrorMessage"></asp:Label>
</p>
<p>
    <asp:Label ID="RequestDescriptionLabel" runat="server" Text="RequestDescription"></asp:Label>
</p>
</asp:Content>
