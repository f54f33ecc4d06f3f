<%@ Page AutoEventWireup="false" Inherits="WFgesus" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style type="text/css">
        #DivBuscador { padding: 4px 0; }
        #DivBotonesBusqueda { margin: 6px 0; }
        #DivResultados { overflow-x: auto; }
    </style>
    <%-- Rules the server adds per request --%>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <span id="ScriptsCabecera" runat="server"></span>
    <div id="content" runat="server" class="container-fluid">
        <form id="form1" runat="server">
            <asp:ScriptManager ID="MyScriptManager" runat="server" />
            <a id="modalista" runat="server" href="#" style="display:none"></a>
            <input type="hidden" id="Hidden_IndicativoModal" runat="server" />

            <%-- Layers: opaque layer, modal layer, reload layer --%>
            <div id="DivCapaOpaca" runat="server" class="PWCapaOpaca" style="display:none"></div>
            <div id="DivCapaModal" runat="server" class="PWCapaModal" style="display:none"></div>
            <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>

            <uc:Cabecera ID="BarraPrincipal" runat="server" />

            <%-- Search form (built by the server), its buttons and the results table --%>
            <div id="DivBuscador" runat="server">
                <div id="DivFormularioBusqueda" runat="server"></div>
                <div id="DivBotonesBusqueda">
                    <asp:Button ID="ButtonBuscar" runat="server" Text="Buscar" CssClass="btn btn-primary btn-sm" />
                    <asp:Button ID="ButtonLimpiar" runat="server" Text="Limpiar" CssClass="btn btn-default btn-sm" />
                </div>
                <div id="DivResultados" runat="server"></div>
            </div>

            <%-- State kept across postbacks --%>
            <input type="hidden" id="vista" runat="server" />
            <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />

            <%-- Selection: a result's key goes into ElementoSeleccionado, then ButtonSeleccionar is clicked --%>
            <input type="hidden" id="ElementoSeleccionado" runat="server" />
            <asp:Button ID="ButtonSeleccionar" runat="server" Text="" style="display:none" />

            <%-- Hidden form control the header's launchers work on --%>
            <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
        </form>
    </div>
</body>
</html>
