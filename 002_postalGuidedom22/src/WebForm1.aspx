<%@ Page ContentType="text/html; charset=utf-8" AutoEventWireup="false" Codebehind="WebForm1.aspx.vb" Inherits="postalGuide_dom2_2.WebForm1" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8"><title>郵便番号検索</title></head>
<body>
<form id="Form1" method="post" runat="server">
  <h1><asp:Label id="Label5" runat="server">郵便番号検索</asp:Label></h1>
  <p><asp:Label id="Label1" runat="server">都道府県</asp:Label>
    <asp:DropDownList id="DropDownList1" runat="server" AutoPostBack="True"></asp:DropDownList></p>
  <p><asp:Label id="Label2" runat="server">市郡町村名</asp:Label>
    <asp:TextBox id="TextBox1" runat="server"></asp:TextBox>
    <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox1" ErrorMessage="市郡町村名を入力してください"></asp:RequiredFieldValidator></p>
  <p><asp:Label id="Label3" runat="server">町域名（一部でも可）</asp:Label>
    <asp:TextBox id="Textbox2" runat="server"></asp:TextBox></p>
  <p><asp:Button id="Button1" runat="server" Text="検索" Enabled="False"></asp:Button></p>
  <p><asp:Label id="Label7" runat="server"></asp:Label></p>
  <asp:DataGrid id="DataGrid1" runat="server" AllowPaging="True" ShowFooter="True"></asp:DataGrid>
</form>
</body>
</html>
