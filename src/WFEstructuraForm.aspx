<%@ Page AutoEventWireup="false" Inherits="WFEstructuraForm" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <script src="JsLibs/Paginas/JSArbolLateral.js"></script>
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style type="text/css">
        .WFEstructuraTabla { width: 100%; }
        .WFEstructuraTabla > tbody > tr > td { vertical-align: top; }
        #TDTreeView { width: 25%; min-width: 200px; padding: 4px 8px 4px 0; }
        #TDBarraExpandir { cursor: pointer; width: 12px; }
        #TDIframe { padding: 4px 0 4px 8px; }
        #DivArbol { overflow-x: auto; }
        #DivArbol ul { list-style: none; padding-left: 14px; margin: 0; }
        #DivArbol .PWArbolAbrir { cursor: pointer; }
        #DivArbol .PWArbolSeleccionado { font-weight: bold; }
        #SpanSimboloExpand { display: inline-block; width: 10px; height: 60px; background-repeat: no-repeat; background-position: center; }
    </style>
    <%-- Rules the server adds per request (toolbar button icons) --%>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <span id="ScriptsCabecera" runat="server"></span>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a id="modalista" runat="server" href="#" style="display:none"></a>
        <input type="hidden" id="Hidden_IndicativoModal" runat="server" />

        <%-- Layers: opaque layer, modal layer, reload layer --%>
        <div id="DivCapaOpaca" runat="server" class="PWCapaOpaca" style="display:none"></div>
        <div id="DivCapaModal" runat="server" class="PWCapaModal" style="display:none"></div>
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>

        <uc:Cabecera ID="BarraPrincipal" runat="server" />

        <div id="content" runat="server" class="container-fluid">
            <div id="DivCabecera" runat="server"></div>

            <%-- Left: the repository tree (HTML built by the server); toggle bar; right: the selected node's form --%>
            <table class="WFEstructuraTabla">
                <tr>
                    <td id="TDTreeView" runat="server">
                        <div id="DivArbol" runat="server"></div>
                    </td>
                    <td id="TDBarraExpandir" runat="server" onclick="CambiarEstadoArbol();"><span id="SpanSimboloExpand" runat="server">&nbsp;</span></td>
                    <td id="TDIframe" runat="server">
                        <div id="DivFormulario" runat="server"></div>
                    </td>
                </tr>
            </table>
        </div>

        <%-- State kept across postbacks --%>
        <input type="hidden" id="INFO_ESTADO_TREEVIEW" runat="server" />
        <input type="hidden" id="INFO_TREEVIEW_SCROLL_MODE" runat="server" />
        <input type="hidden" id="INFO_SCROLL_POSITION" runat="server" />
        <asp:HiddenField ID="INFO_Tocado" runat="server" />
        <asp:HiddenField ID="INFO_position_scroll_info" runat="server" />
        <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />

        <%-- Tree selection: the node's key goes into HiddenSelected, then HiddenSelector is clicked --%>
        <input type="hidden" id="HiddenSelected" runat="server" />
        <asp:Button ID="HiddenSelector" runat="server" Text="" style="display:none" />

        <%-- Hidden form control the header's launchers work on --%>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
    </form>
</body>
</html>
