<%@ Page Language="C#" %>
<html>
<body>
    <h3>Your session has ended. Please sign in again.</h3>
</body>
</html>
