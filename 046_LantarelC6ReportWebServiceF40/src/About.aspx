<%@ Page Title="CeDAR Web Report Service" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" CodeBehind="About.aspx.vb" Inherits="Lantarel.C6.ReportWebService.F40.About" %>

<asp:Content ID="HeaderContent" runat="server" ContentPlaceHolderID="HeadContent">
</asp:Content>
<asp:Content ID="BodyContent" runat="server" ContentPlaceHolderID="MainContent">
    <p>
        <asp:Label ID="ServerClockLabel" runat="server" Text="0000/00/00 00:00:00"></asp:Label>
    </p>
    <p>
        <asp:Label ID="VersionLabel" runat="server" Text="(version x.x.x.x)"></asp:Label>
    </p>
</asp:Content>
