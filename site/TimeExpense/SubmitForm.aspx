<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.SubmitForm" %>
<!DOCTYPE html>
<html>
<head><title>Submit</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="Label55" runat="server" Text="Submit the entries to:" />
  <asp:RadioButton ID="rbSubmitTo" runat="server" GroupName="Submit" Text="Specified employee" />
  <asp:DropDownList ID="cmbEmp" runat="server" /><asp:CheckBox ID="chk_ShowVendors" runat="server" Text="Show vendors" AutoPostBack="True" Checked="True" />
  <asp:RadioButton ID="rbEmpManager" runat="server" GroupName="Submit" Text="Employee manager" />
  <asp:RadioButton ID="rbProjManager" runat="server" GroupName="Submit" Text="Project manager" />
  <asp:RadioButton ID="rbClientmanager" runat="server" GroupName="Submit" Text="Client manager" />
  <asp:Label ID="Label35" runat="server" Text="Or:" />
  <asp:RadioButton ID="rbApprove" runat="server" GroupName="Submit" Text="Approve" />
  <asp:RadioButton ID="rbReject" runat="server" GroupName="Submit" Text="Reject" />
  <asp:RadioButton ID="rbUnSubmit" runat="server" GroupName="Submit" Text="Unsubmit" />
  <input type="hidden" id="HiddenShowReminder" name="HiddenShowReminder" value="0" />
</asp:Panel>
<asp:ImageButton ID="imgbtnOK" runat="server" AlternateText="OK" /><asp:LinkButton ID="lnkOK" runat="server" Text="OK" />
<asp:ImageButton ID="imgbtnCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</form>
</body>
</html>
