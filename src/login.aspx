<%@ Page Language="C#" AutoEventWireup="false" Inherits="MetasysSampleApp.Login" %>
<html>
<head><title>Sign in</title></head>
<body>
<form id="loginForm" method="post" runat="server">
  <table>
    <tr><td>User name:</td><td><asp:TextBox id="userName" runat="server"></asp:TextBox>
      <asp:RequiredFieldValidator id="RFVlogin" runat="server" ControlToValidate="userName" ErrorMessage="Enter a user name."></asp:RequiredFieldValidator>
      <asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="userName" ErrorMessage="*"></asp:RequiredFieldValidator></td></tr>
    <tr><td>Password:</td><td><asp:TextBox id="userPassword" runat="server" TextMode="Password"></asp:TextBox>
      <asp:RequiredFieldValidator id="RFVpassword" runat="server" ControlToValidate="userPassword" ErrorMessage="Enter a password."></asp:RequiredFieldValidator>
      <asp:RequiredFieldValidator id="Requiredfieldvalidator2" runat="server" ControlToValidate="userPassword" ErrorMessage="*"></asp:RequiredFieldValidator></td></tr>
    <tr><td></td><td><asp:Button id="btnLogin" runat="server" Text="Log in"></asp:Button></td></tr>
  </table>
</form>
</body>
</html>
