<%@ Page AutoEventWireup="false" Language="C#" Inherits="Report_View" %>
<!DOCTYPE html>
<html>
<head><title>Report</title></head>
<body>
<form id="form1" runat="server">
<asp:DropDownList ID="ddEmailType" runat="server"><asp:ListItem Value="0">PDF</asp:ListItem><asp:ListItem Value="1">Excel</asp:ListItem><asp:ListItem Value="2">Word</asp:ListItem></asp:DropDownList>
<asp:HyperLink ID="lnkEmail" runat="server" NavigateUrl="#" Text="E-mail" />
</form>
<iframe src="Report_View.aspx?Export=PDF" style="width:100%;height:740px"></iframe>
</body>
</html>
