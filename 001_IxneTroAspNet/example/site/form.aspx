<%@ Page Language="C#" %><%= Server.HtmlEncode(Request.Form["name"]) %>
