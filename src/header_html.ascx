<%@ Control Language="vb" Inherits="header_html" %>
<head><title>Online voting</title></head>
