<%@ Page Language="VB" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<body><p><%= HttpUtility.HtmlEncode(Request.QueryString("Message")) %></p></body>
</html>
