<%@ Application Inherits="HtmlMail.Global" %>
