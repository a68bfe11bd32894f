<%@ Page Language="C#" AutoEventWireup="false" Inherits="MetasysSampleApp.MultiRead" %>
<html>
<head><title>Read properties</title></head>
<body>
<form id="multiReadForm" method="post" runat="server">
  <p>Folder: <asp:Label id="reference" runat="server"></asp:Label></p>
  <table>
    <tr><td>Property name 1:</td><td><asp:TextBox id="parameter1" runat="server"></asp:TextBox>
      <asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="parameter1" ErrorMessage="Enter a property name."></asp:RequiredFieldValidator></td></tr>
    <tr><td>Property name 2:</td><td><asp:TextBox id="parameter2" runat="server"></asp:TextBox></td></tr>
    <tr><td></td><td><asp:Button id="Button1" runat="server" Text="Read" OnClick="btnClick_Submit"></asp:Button></td></tr>
  </table>
  <asp:Label id="outputTable" runat="server"></asp:Label>
</form>
</body>
</html>
