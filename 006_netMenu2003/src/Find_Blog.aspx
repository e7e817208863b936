<%@ Page ContentType="text/html; charset=utf-8" AutoEventWireup="false" Codebehind="Find_Blog.aspx.vb" Inherits="netMenu2003.WebForm1" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8"><title>メニュー</title></head>
<body>
<form id="Form1" method="post" runat="server">
  <h1><asp:Label id="Label1" runat="server">メニュー</asp:Label></h1>
  <asp:Panel id="Panel1" runat="server"></asp:Panel>
</form>
</body>
</html>
