<%@ Application Language="C#" Inherits="MetasysSampleApp.Global" %>
