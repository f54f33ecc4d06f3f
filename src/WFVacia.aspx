<%@ Page AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body></body>
</html>
