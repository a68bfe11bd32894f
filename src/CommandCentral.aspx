<%@ Page Language="C#" AutoEventWireup="false" Inherits="MetasysSampleApp.CommandCentral" %>
<html>
<head><title>Object</title></head>
<body>
  <p>Reference: <asp:Label id="reference" runat="server"></asp:Label></p>
  <asp:Label id="outputTable" runat="server"></asp:Label>
</body>
</html>
