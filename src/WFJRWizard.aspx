<%@ Page AutoEventWireup="false" Inherits="WFJRWizard" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <span id="ScriptsCabecera" runat="server"></span>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a id="modalista" runat="server" href="#" style="display:none"></a>
        <input type="hidden" id="Hidden_IndicativoModal" runat="server" />
        <div id="DivCapaOpaca" runat="server" class="PWCapaOpaca" style="display:none"></div>
        <div id="DivCapaModal" runat="server" class="PWCapaModal" style="display:none"></div>
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>
        <uc:Cabecera ID="BarraPrincipal" runat="server" />
        <div id="content" runat="server" class="container-fluid">
            <div id="DivCabecera" runat="server"></div>
            <%-- Report viewer box; the code sizes it --%>
            <div id="DivJRViwer" runat="server">
                <iframe id="iframeA" runat="server" style="display:none"></iframe>
                <button id="btn_mureports" runat="server" type="button" class="btn btn-default">Informes</button>
                <%-- Report preview; the height/min-height attributes size it --%>
                <div id="container_preview_ifr" runat="server"></div>
            </div>
        </div>
        <asp:HiddenField ID="INFO_Tocado" runat="server" />
        <asp:HiddenField ID="INFO_position_scroll_info" runat="server" />
        <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
        <div id="DivControlesOcultos" runat="server" style="display:none"></div>
    </form>
</body>
</html>
