<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Wbfrm_Find" %>
<html>
<head><title>Find</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" /><asp:LinkButton ID="cmdSearch" runat="server" Text="Find" />
<asp:ImageButton ID="cmdClear2" runat="server" AlternateText="Clear" /><asp:LinkButton ID="cmdClear" runat="server" Text="Clear" />
<asp:LinkButton ID="cmdHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Panel ID="Panel2" runat="server">
<asp:Label ID="lbl_DataTables" runat="server" Text="Look in:" /><asp:ListBox ID="lb_DataTables" runat="server" AutoPostBack="true" Rows="10" />
<asp:TextBox ID="TextBox1" runat="server" Style="display:none" />
</asp:Panel>
<asp:Panel ID="Pnl_Right" runat="server">
<asp:Label ID="Label1" runat="server" Text="Field:" /><asp:DropDownList ID="ddl_values" runat="server" />
<asp:RadioButtonList ID="chk_optall" runat="server" RepeatDirection="Horizontal"><asp:ListItem>All fields</asp:ListItem><asp:ListItem Selected="True">Selected field</asp:ListItem></asp:RadioButtonList>
<table>
<tr><td></td><td><asp:Label ID="lbl_keyword" runat="server" Text="Keyword" /></td><td><asp:Label ID="lbl_match" runat="server" Text="Match" /></td></tr>
<tr><td><asp:CheckBox ID="ckb_1" runat="server" /></td><td><asp:TextBox ID="txt_keyword1" runat="server" /></td><td><asp:DropDownList ID="cmbMatch1" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList></td></tr>
<tr><td><asp:RadioButtonList ID="chk1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList><asp:CheckBox ID="ckb_2" runat="server" /></td><td><asp:TextBox ID="txt_keyword2" runat="server" /></td><td><asp:DropDownList ID="cmbMatch2" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList></td></tr>
<tr><td><asp:RadioButtonList ID="chk2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList><asp:CheckBox ID="ckb_3" runat="server" /></td><td><asp:TextBox ID="txt_keyword3" runat="server" /></td><td><asp:DropDownList ID="cmbMatch3" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList></td></tr>
<tr><td><asp:RadioButtonList ID="chk3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList><asp:CheckBox ID="ckb_4" runat="server" /></td><td><asp:TextBox ID="txt_keyword4" runat="server" /></td><td><asp:DropDownList ID="cmbMatch4" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList></td></tr>
<tr><td><asp:RadioButtonList ID="chk4" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList><asp:CheckBox ID="ckb_5" runat="server" /></td><td><asp:TextBox ID="txt_keyword5" runat="server" /></td><td><asp:DropDownList ID="cmbMatch5" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList></td></tr>
</table>
<asp:Label ID="Label2" runat="server" Text="Tick the rows to use; * and ? are wildcards." /><asp:Label ID="Label3" runat="server" />
<div id="lblStatus" runat="server"></div>
</asp:Panel>
</form>
</body>
</html>
