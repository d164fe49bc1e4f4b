<%@ Page Language="C#" Inherits="SSWI2.NoAPI" %>
<html>
<head><title>SSWI</title></head>
<body>
<p>This is the SSWI API. It answers requests from SSWI clients, which send them in the SSWIRequest field.</p>
</body>
</html>
