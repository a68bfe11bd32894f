<%@ Page Language="C#" AutoEventWireup="false" Inherits="MetasysSampleApp.MainPage" %>
<html>
<head><title>Site navigation</title></head>
<frameset cols="300,*">
  <frame name="tree" src="NavigationTree.aspx">
  <frame name="content" src="about:blank">
</frameset>
</html>
