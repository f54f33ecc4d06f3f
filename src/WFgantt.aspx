<%@ Page AutoEventWireup="false" Inherits="WFgantt" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a id="modalista" runat="server" href="#" style="display:none"></a>
        <uc:Cabecera ID="BarraPrincipal" runat="server" />
        <div id="content" runat="server" class="container-fluid">
            <div id="DivCabecera" runat="server"></div>
            <div id="DivContenido" runat="server"></div>
        </div>
    </form>
</body>
</html>
