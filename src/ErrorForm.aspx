<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body>
    <p><%= HttpUtility.HtmlEncode(Request("Message")) %></p>
</body>
</html>
