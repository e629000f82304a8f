<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body><p>No agent is signed in.</p></body>
</html>
