<%@ Page AutoEventWireup="false" Inherits="WFSelectorEmpleados" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
    <style type="text/css">
        .WFSelectorEmpleadosTabla { width: 100%; }
        .WFSelectorEmpleadosTabla > tbody > tr > td { vertical-align: top; padding: 4px; }
        #WFSelectorEmpleados_EmpleadoSeleccionado { padding-left: 20px; background-repeat: no-repeat; background-position: left center; }
        #GestionGrupos_Lista li.active { font-weight: bold; }
    </style>
</head>
<body id="Mybody" runat="server">
    <form id="MyForm" runat="server">
        <%-- Toolbar: accept, my area, search, my groups; title; cancel --%>
        <table class="WFSelectorEmpleadosTabla">
            <tr>
                <td style="white-space:nowrap">
                    <asp:Button ID="TabButtonAceptar" runat="server" Text="Aceptar" />
                    <%-- A container of its own: without the area tree the page takes the button out of it, which shifts no other control's saved state. --%>
                    <span id="SpanTabButtonMiArea" runat="server"><asp:Button ID="TabButtonMiArea" runat="server" Text="Mi área" /></span>
                    <asp:Button ID="TabButtonBuscar" runat="server" Text="Buscar" />
                    <asp:Button ID="TabButtonMisGrupos" runat="server" Text="Mis grupos" />
                </td>
                <td id="DivCabecera" runat="server" style="width:100%; font-weight:bold; vertical-align:middle"></td>
                <td style="white-space:nowrap; text-align:right">
                    <a id="TabButtonCancelar" runat="server" role="button">Cancelar</a>
                </td>
            </tr>
            <tr>
                <td id="DivEmpleadoSeleccion" runat="server" colspan="3">
                    <div id="WFSelectorEmpleados_EmpleadoSeleccionado" runat="server"></div>
                    <span id="WFSelectorEmpleados_SpanExEmpleados" runat="server">
                        <asp:CheckBox ID="CheckBoxExempleados" runat="server" AutoPostBack="true" />
                        <label for="CheckBoxExempleados">
                            <img id="WFSelectorEmpleados_ImgMostrarExEmpleados" runat="server" alt="" />
                            <span id="WFSelectorEmpleados_TxtMostrarExEmpleados" runat="server"></span>
                        </label>
                    </span>
                </td>
            </tr>
        </table>

        <table class="WFSelectorEmpleadosTabla">
            <tr>
                <td style="width:35%">
                    <asp:MultiView ID="MultiViewSelectorEmpleados" runat="server" ActiveViewIndex="0">
                        <%-- [0] Area tree --%>
                        <asp:View ID="ViewTreeViewAreas" runat="server">
                            <div id="DivTreeViewAreas" runat="server">
                                <asp:TreeView ID="TreeViewAreas" runat="server" />
                            </div>
                        </asp:View>

                        <%-- [1] Search --%>
                        <asp:View ID="ViewBuscar" runat="server">
                            <div id="WFSelectorEmpleados_DivBuscarDialog" runat="server">
                                <div id="TxtBuscarPor" runat="server"></div>
                                <asp:TextBox ID="TextBoxBuscarDialog" runat="server" CssClass="form-control PWTextBox"
                                    onkeydown="if (event.keyCode == 13) { document.getElementById('HdnButtonAceptarBusqueda').click(); return false; }" />
                                <span id="BtnBuscar" runat="server" role="button">
                                    <img id="ImgButtonAceptarBusqueda" runat="server" alt="" />
                                    <span id="TxtButtonAceptarBusqueda" runat="server"></span>
                                </span>
                                <asp:Button ID="HdnButtonAceptarBusqueda" runat="server" Text="B" style="display:none" />
                            </div>
                        </asp:View>

                        <%-- [2] Group management --%>
                        <asp:View ID="ViewGestionDeGrupos" runat="server">
                            <div id="WFSelectorEmpleados_DivGestionGrupos" runat="server">
                                <div id="TxtGrupos" runat="server"></div>
                                <ul id="GestionGrupos_Lista" runat="server"></ul>
                                <span id="BtnEliminarGrupo" runat="server" class="btn btn-default PWButton" role="button">
                                    <img id="ImgButtonEliminarGrupo" runat="server" alt="" />
                                    <span id="TxtButtonEliminarBusqueda" runat="server"></span>
                                </span>
                                <asp:Button ID="HdnButtonEliminarGrupo" runat="server" Text="E" style="display:none" />
                                <input type="hidden" id="HiddenGrupoSeleccionado" runat="server" />
                                <input type="hidden" id="HiddenNombreGrupoSeleccionado" runat="server" />

                                <div id="DivAgregarSacarDeGrupos" runat="server">
                                    <span id="TextoAgregarAGrupo" runat="server"></span>
                                    <select id="DropDownListGrupos" runat="server" class="form-control PWTextBox"
                                        onchange="document.getElementById('HiddenDropDownListGruposSelected').value = this.value;"></select>
                                    <span id="BtnAniadirAlGrupo" runat="server"><asp:Button ID="ButtonAniadirAlGrupo" runat="server" /></span>
                                    <span id="BtnSacarDelGrupo" runat="server"><asp:Button ID="ButtonSacarDelGrupo" runat="server" /></span>
                                    <input type="hidden" id="HiddenDropDownListGruposSelected" runat="server" />
                                </div>

                                <div id="DivNuevoGrupo" runat="server">
                                    <div id="TXTNombreGrupo" runat="server"></div>
                                    <asp:TextBox ID="TextBoxNombreNuevoGrupo" runat="server"
                                        onkeydown="if (event.keyCode == 13) { document.getElementById('HdnButtonNuevoGrupo').click(); return false; }" />
                                    <span id="BtnNuevoGrupo" runat="server" class="btn btn-default PWButton" role="button">
                                        <img id="ImgNuevoGrupo" runat="server" alt="" />
                                        <span id="TxtButtonNuevoGrupo" runat="server"></span>
                                    </span>
                                    <asp:Button ID="HdnButtonNuevoGrupo" runat="server" Text="N" style="display:none" />
                                </div>
                            </div>
                        </asp:View>
                    </asp:MultiView>
                </td>
                <td id="DivListaResultados" runat="server"></td>
            </tr>
        </table>

        <%-- State and the hidden button a row click presses --%>
        <input type="hidden" id="SwichOff" runat="server" />
        <input type="hidden" id="HiddenCampoForzarPostback" runat="server" />
        <input type="hidden" id="HiddenIdSeleccionado" runat="server" />
        <input type="hidden" id="HiddenElementoVisible" runat="server" />
        <asp:Button ID="BotonSeleccionar" runat="server" Text="S" style="display:none" />
    </form>
</body>
</html>
