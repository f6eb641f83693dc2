<%@ Control Language="vb" Inherits="header" %>
<h1>Online voting</h1>
