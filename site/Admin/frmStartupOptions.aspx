<%@ Page AutoEventWireup="false" Language="C#" Inherits="frmStartupOptions" %>
<!DOCTYPE html>
<html>
<head><title>Start-up Options</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlLogin" runat="server">
<asp:Panel ID="Panel3" runat="server">
<asp:HyperLink ID="Hyperlink1" runat="server" NavigateUrl="~/Default.aspx">Web Suite</asp:HyperLink>
<asp:Label ID="lblVersion" runat="server" /> <asp:Label ID="lblCompany" runat="server" /><br />
<asp:Label ID="txtMessage" runat="server" /> <asp:Label ID="lblStatus" runat="server" /><br />
<asp:Label ID="lblCaption" runat="server" Text="Company File Options" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" /> <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
<asp:RadioButtonList ID="radCompanyFileOptions" runat="server" AutoPostBack="true">
<asp:ListItem Value="0">Open an existing company file</asp:ListItem>
<asp:ListItem Value="1" Selected="True">Create a new company file</asp:ListItem>
<asp:ListItem Value="2">Open the sample company file</asp:ListItem>
</asp:RadioButtonList>
<asp:RadioButton ID="radStandard" runat="server" GroupName="DataProvider" Text="Standard (Access database)" Checked="true" /><br />
<asp:RadioButton ID="radSQL" runat="server" GroupName="DataProvider" Text="SQL Server" /><br />
<asp:RadioButton ID="radMSDE" runat="server" GroupName="DataProvider" Text="MSDE" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:Button ID="cmdOK" runat="server" Text="OK" /> <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
