<%@ Page Language="C#" AutoEventWireup="false" Inherits="MetasysSampleApp.NavigationTree" %>
<html>
<head><title>Navigation</title></head>
<body>
<form id="treeForm" method="post" runat="server">
  <asp:Button id="rebuildButton" runat="server" Text="Rebuild tree"></asp:Button>
</form>
<script src="foldertree.js"></script>
<script src="jciMetasysNodes.js"></script>
<script>drawTree()</script>
</body>
</html>
