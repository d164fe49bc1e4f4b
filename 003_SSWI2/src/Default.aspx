<%@ Page Language="C#" Inherits="SSWI2._Default" %>
<html>
<head><title>SSWI</title></head>
<body>
<p>The SSWI server is running. Point your SSWI client at: <%= getServerURL() %></p>
</body>
</html>
