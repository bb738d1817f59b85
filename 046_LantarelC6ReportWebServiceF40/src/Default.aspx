<%@ Page Title="CeDAR Web Report Service" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="Lantarel.C6.ReportWebService.F40._Default" %>

<asp:Content ID="HeaderContent" runat="server" ContentPlaceHolderID="HeadContent">
</asp:Content>
<asp:Content ID="BodyContent" runat="server" ContentPlaceHolderID="MainContent">

    <p>
        This site serves CeDAR report content. This site is not intended for direct user interaction.
    </p>
</asp:Content>
