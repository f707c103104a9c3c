<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.frmCompanyLogo" %>
<html><body><form id="form1" runat="server"><asp:Image ID="Image1" runat="server" /></form></body></html>
