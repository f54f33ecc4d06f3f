<%@ Page AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Actividad cerrada</title>
</head>
<body>
    <p>Ha salido de la actividad. Puede cerrar esta ventana.</p>
    <script type="text/javascript">window.close();</script>
</body>
</html>
