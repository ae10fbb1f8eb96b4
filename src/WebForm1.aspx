<%@ Page Language="C#" AutoEventWireup="false" Inherits="HtmlMail.WebForm1" ValidateRequest="false" %>
<form runat="server">
SMTP server <asp:TextBox id="textSmtpServer" runat="server" /><br>
Port <asp:TextBox id="textSmtpPort" runat="server" /><br>
<asp:CheckBox id="chkSmtpSSL" runat="server" Text="SSL" /><br>
<asp:CheckBox id="chkSmtpSPA" runat="server" Text="SPA" /><br>
Username <asp:TextBox id="textSmtpUsername" runat="server" /><br>
Password <asp:TextBox id="textSmtpPassword" runat="server" TextMode="Password" /><br>
Sender name <asp:TextBox id="textSenderName" runat="server" /><br>
Sender email <asp:TextBox id="textSenderEmail" runat="server" /><br>
To name <asp:TextBox id="textToName" runat="server" /><br>
To email <asp:TextBox id="textToEmail" runat="server" /><br>
Cc name <asp:TextBox id="textCcName" runat="server" /><br>
Cc email <asp:TextBox id="textCcEmail" runat="server" /><br>
Subject <asp:TextBox id="textSubject" runat="server" /><br>
HTML body <asp:TextBox id="textHtmlBody" runat="server" TextMode="MultiLine" /><br>
Plain body <asp:TextBox id="textBody" runat="server" TextMode="MultiLine" /><br>
<asp:Button id="buttonSend" runat="server" Text="Send" /><br>
<asp:CustomValidator id="validator1" runat="server" /><br>
<asp:Label id="labelStatus" runat="server" />
</form>
