<%@ Page Language="C#" AutoEventWireup="false" Inherits="FileAttach_UploadFile" %>
<!DOCTYPE html>
<html>
<head><title>Attach a File</title></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:Panel ID="pnlMain" runat="server">
  <asp:Label ID="Label1" runat="server" Text="Attach a file" />
  <asp:Label ID="Label2" runat="server" Text="File:" /><input id="myFile" type="file" runat="server" />
  <asp:Button ID="cmdAttach" runat="server" Text="Attach" /><asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
</asp:Panel>
<asp:Panel ID="pnlWait" runat="server"><asp:Label ID="lblWait" runat="server" Text="Please wait..." /></asp:Panel>
</form>
</body>
</html>
