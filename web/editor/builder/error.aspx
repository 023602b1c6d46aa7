<%@ Page Language="C#" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body>
    <p>You are not signed in, or your session has expired.</p>
    <p><a href="login.aspx">Sign in</a></p>
</body>
</html>
