<%@ Page AutoEventWireup="false" Inherits="WFListaActividades" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <style id="DynamicStyles" runat="server" type="text/css"></style>
    <title></title>
</head>
<body id="MyBody" runat="server">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"><img id="ImgCapaRecarga" runat="server" alt="" /></div>
        <div id="DivBotonera" runat="server" class="PWBotoneraLista">
            <table id="DivCabecera" runat="server" class="PWCabeceraLista">
                <tr>
                    <td id="TDTabButtonFiltro" runat="server" class="dropdown">
                        <button id="TabButtonFiltro" runat="server" type="button" class="btn btn-plan navbar-btn dropdown-toggle" data-toggle="dropdown"><img id="TabButtonFiltroImg" runat="server" src="~/Iconos/Vacio.gif" alt="" /></button>
                        <ul id="UlBotonera" runat="server" class="dropdown-menu"></ul>
                    </td>
                    <td id="TDTabButtonSelAll" runat="server"><asp:ImageButton ID="TabButtonSelAll" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonUSelAll" runat="server"><asp:ImageButton ID="TabButtonUSelAll" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonPrintSelDocs" runat="server"><asp:ImageButton ID="TabButtonPrintSelDocs" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonPrintSel" runat="server"><asp:ImageButton ID="TabButtonPrintSel" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonPrintExcel" runat="server"><asp:ImageButton ID="TabButtonPrintExcel" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonMarcarComoLeidos" runat="server"><asp:ImageButton ID="TabButtonMarcarComoLeidos" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonMarcarComoNoLeidos" runat="server"><asp:ImageButton ID="TabButtonMarcarComoNoLeidos" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonMarcarSeguimiento" runat="server"><asp:ImageButton ID="TabButtonMarcarSeguimiento" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td id="TDTabButtonDesmarcarSeguimiento" runat="server"><asp:ImageButton ID="TabButtonDesMarcarSeguimiento" runat="server" ImageUrl="~/Iconos/Vacio.gif" /></td>
                    <td><asp:ImageButton ID="ImageButtonRefrescar" runat="server" ImageUrl="~/Iconos/Vacio.gif" OnClientClick="javascript:PantallaEnEspera('');" /></td>
                    <td id="Td1" runat="server"><asp:Label ID="LabelTitulo" runat="server" CssClass="PWTituloLista" /></td>
                    <td class="PWPaginacionLista">
                        <asp:Label ID="WFListaActividades_LabelContador" runat="server" />
                        <span id="WFListaActividades_SpanPaginacion" runat="server"></span>
                    </td>
                    <td class="PWDesplazamientoLista">
                        <img id="WFListaActividades_arrowmap" runat="server" src="~/Iconos/Vacio.gif" alt="" />
                        <span id="WFListaActividades_arrowmap_up" runat="server" onclick="javascript:window.scrollBy(0,-200);"></span>
                        <span id="WFListaActividades_arrowmap_left" runat="server" onclick="javascript:window.scrollBy(-200,0);"></span>
                        <span id="WFListaActividades_arrowmap_right" runat="server" onclick="javascript:window.scrollBy(200,0);"></span>
                        <span id="WFListaActividades_arrowmap_down" runat="server" onclick="javascript:window.scrollBy(0,200);"></span>
                    </td>
                </tr>
            </table>
        </div>
        <div id="DivListaActividades" runat="server" class="PWListaActividades"></div>
        <div id="DivBotonesOcultos" runat="server" style="display:none">
            <asp:Button ID="ButtonMarca" runat="server" />
            <asp:Button ID="ButtonVisto" runat="server" />
            <asp:Button ID="ButtonAbrir" runat="server" />
            <asp:HiddenField ID="HiddenFieldId" runat="server" />
            <asp:HiddenField ID="HiddenFieldOpcion" runat="server" />
        </div>
        <input type="hidden" id="WFListaActividadesModo" runat="server" />
        <input type="hidden" id="WFListaActividadesBusqueda" runat="server" />
        <input type="hidden" id="HiddenNombreIFRameContenedorDeEstaPagina" runat="server" />
        <input type="hidden" id="HiddenModofuncionamiento" runat="server" />
        <input type="hidden" id="HiddenExportarAExcel" runat="server" />
        <input type="hidden" id="HiddenLISTAACTIVTABLE_SELECCIONADOS" runat="server" />
        <span id="iframeExportarAExcel" runat="server" style="display:none"></span>
    </form>
</body>
</html>
