<%@ Page AutoEventWireup="false" Inherits="WFFormulario" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
</head>
<body id="MyBody" runat="server">
    <form id="form1" runat="server">
        <uc:Cabecera ID="BarraPrincipal" runat="server" />
        <div id="content" runat="server" class="container-fluid">
            <h4 id="Titulo" runat="server"></h4>
            <div id="DivFormulario" runat="server"></div>
        </div>
    </form>
</body>
</html>
