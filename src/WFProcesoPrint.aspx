<%@ Page AutoEventWireup="false" Inherits="WFProcesoPrint" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
</head>
<body id="MyBody" runat="server">
    <div id="content" runat="server" style="overflow:auto">
        <form id="form1" runat="server">
            <asp:Button ID="ButtonDFichero" runat="server" style="display:none" />
            <input type="hidden" id="ButtonDFicheroH" runat="server" />
            <div id="PWProcesoPrintContenido" runat="server"></div>
        </form>
    </div>
</body>
</html>
