<%@ Page AutoEventWireup="false" Language="C#" Inherits="frmNewdatabase" %>
<!DOCTYPE html>
<html>
<head><title>Company File</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlLogin" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:HyperLink ID="Hyperlink1" runat="server" NavigateUrl="~/Default.aspx">Web Suite</asp:HyperLink>
<asp:Label ID="lblVersion" runat="server" /> <asp:Label ID="lblCompany" runat="server" /><br />
<asp:Label ID="lblCaption" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" /> <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
</asp:Panel>
<asp:Label ID="lblDBName" runat="server" Text="Data file name:" /> <asp:TextBox ID="txtDatabaseName" runat="server" Width="400px" /><br />
<asp:Label ID="lblPassword" runat="server" Text="Data file password:" /> <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /><br />
<asp:Label ID="lblCompanyName" runat="server" Text="Company name:" /> <asp:TextBox ID="txtCompanyName" runat="server" /><br />
<asp:Panel ID="pnlSQLServer" runat="server">
<asp:Label ID="lblServerName" runat="server" Text="SQL Server name:" /> <asp:TextBox ID="txtSQLServerName" runat="server" /><br />
<asp:Label ID="lblSQLUserID" runat="server" Text="User ID:" /> <asp:TextBox ID="txtSQLUserID" runat="server" /><br />
<asp:Label ID="lblSQLPassword" runat="server" Text="Password:" /> <asp:TextBox ID="txtSQLPassword" runat="server" TextMode="Password" /><br />
<asp:CheckBox ID="chkUseWinAuth" runat="server" Text="Use Windows authentication" />
<asp:CheckBox ID="chkSQLDB" runat="server" Text="SQL Server database" AutoPostBack="true" />
</asp:Panel>
<asp:Label ID="lblTips" runat="server" /><br />
<asp:Label ID="txtMessage" runat="server" ForeColor="Red" /><br />
<asp:Image ID="cmdBrowse" runat="server" AlternateText="Browse" />
<asp:Panel ID="pnlFileAttachment" runat="server">
<asp:Label ID="lblFileAttachment" runat="server" Text="File attachment folder:" /> <asp:TextBox ID="txtFileAttachment" runat="server" Width="400px" />
<asp:Image ID="cmdBrowseFileLink" runat="server" AlternateText="Browse" />
</asp:Panel>
<asp:Panel ID="pnlLogFile" runat="server">
<asp:CheckBox ID="chkLogPath" runat="server" Text="Log events" />
<asp:Label ID="lblLogPath" runat="server" Text="Log folder:" /> <asp:TextBox ID="txtLogPath" runat="server" Width="400px" />
<asp:Image ID="cmdBrowseLogPath" runat="server" AlternateText="Browse" /><br />
<asp:CheckBox ID="chkMigratePreviousFilterSettings" runat="server" Text="Migrate previous filter settings" />
</asp:Panel>
<asp:Button ID="cmdCancel" runat="server" Text="Cancel" /> <asp:Button ID="cmdOK" runat="server" Text="OK" />
</asp:Panel>
</form>
</body>
</html>
