<%@ Page Language="vb" AutoEventWireup="false" Inherits="login" %>
<html>
<body>
<form method="post" action="login.aspx">
Voter id: <input type="text" name="user_id">
<input type="submit" value="Sign in">
</form>
</body>
</html>
