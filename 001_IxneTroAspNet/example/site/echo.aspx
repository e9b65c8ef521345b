<%@ Page Language="C#" %><%= Server.HtmlEncode(Request.QueryString["q"]) %>
