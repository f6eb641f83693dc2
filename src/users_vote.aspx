<%@ Page Language="vb" AutoEventWireup="false" Inherits="users_vote" %>
<%@ Register TagPrefix="uc" TagName="header_html" Src="header_html.ascx" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<html>
<uc:header_html id="Header_html1" runat="server" />
<body>
<uc:header id="Header1" runat="server" />
<p><%= mesg_out %></p>
<% If flag Then %>
<form method="post" action="users_vote.aspx?action=vote">
<% For Each dr1 In dt_list.Rows %>
<label><input type="radio" name="c_id" value="<%= dr1("c_id") %>"> <%= dr1("c_name") %></label><br>
<% Next %>
<input type="submit" value="Vote">
</form>
<% End If %>
</body>
</html>
