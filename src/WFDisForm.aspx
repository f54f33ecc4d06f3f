<%@ Page AutoEventWireup="false" Inherits="WFDisForm" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <link id="Link1" runat="server" />
    <title></title>
    <script type="text/javascript">
        // Llamadas del servidor que lleguen antes que JSDisenoForm.js: se guardan y el script las
        // repite al cargar (sus funciones sustituyen a estas).
        var DisFormPendientes = [];
        function CargarArbol(texto) { DisFormPendientes.push(['CargarArbol', [texto]]); }
        function CargarFormularioInicial(abrir) { DisFormPendientes.push(['CargarFormularioInicial', [abrir]]); }
    </script>
    <style type="text/css">
        #DisZona { display: flex; align-items: flex-start; gap: 12px; margin-top: 8px; }
        #DivArbolFormularios { width: 240px; min-width: 200px; flex: none; }
        #DisListaArbol { list-style: none; padding: 0; margin: 0; max-height: 75vh; overflow-y: auto; }
        #DisListaArbol li { cursor: pointer; padding: 3px 6px; border-radius: 3px; }
        #DisListaArbol li:hover { background: #eee; }
        #DisListaArbol li.DisActivo { font-weight: bold; background: #dde8f5; }
        #DisListaArbol li small { color: #777; display: block; }
        #DisPrincipal { flex: 1; min-width: 0; overflow-x: auto; }
        #DivPropiedades { width: 300px; flex: none; }
        #DisLienzo.DisPA { position: relative; min-height: 400px; border: 1px dashed #bbb; background: #fafafa; }
        .DisCampo { border: 1px solid transparent; padding: 4px; cursor: pointer; background: #fff; }
        .DisCampo:hover { border-color: #ccc; }
        .DisCampo.DisSel { border-color: #337ab7; box-shadow: 0 0 3px #337ab7; }
        .DisPA .DisCampo { position: absolute; cursor: move; }
        .DisCampo .DisOrden { float: right; }
        #DisTextoXML { width: 100%; min-height: 60vh; font-family: monospace; font-size: 12px; }
        #DisTablaLista tbody tr { cursor: pointer; }
    </style>
    <%-- Rules the server adds per request (toolbar button icons) --%>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">Esta página necesita JavaScript.</noscript>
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

            <%-- Designer (JSDisenoForm.js): form list on the left, the open form's views in the middle, properties on the right --%>
            <div id="DisZona">
                <div id="DivArbolFormularios">
                    <div id="DisBuscador" style="display:none; margin-bottom:6px">
                        <input type="text" id="DisTextoBuscar" class="form-control input-sm" placeholder="Buscar formulario..." />
                    </div>
                    <ul id="DisListaArbol"></ul>
                </div>

                <div id="DisPrincipal">
                    <h4 id="DisTitulo" class="PWTituloContenido">Seleccione un formulario o cree uno nuevo.</h4>

                    <div id="DivDisenar" style="display:none">
                        <div id="DisLienzo"></div>
                    </div>

                    <div id="DivLista" style="display:none">
                        <table id="DisTablaLista" class="table table-condensed table-hover">
                            <thead><tr><th>Nombre</th><th>Título</th></tr></thead>
                            <tbody></tbody>
                        </table>
                    </div>

                    <div id="DivXML" style="display:none">
                        <p class="help-block">Esquema XML del formulario. Edítelo y pulse «Actualizar esquema XML» para enviarlo.</p>
                        <textarea id="DisTextoXML" class="form-control" spellcheck="false"></textarea>
                        <button type="button" class="btn btn-primary btn-sm" style="margin-top:6px" onclick="ActualizarXML();">Actualizar esquema XML</button>
                    </div>
                </div>

                <div id="DivPropiedades" class="panel panel-default" style="display:none">
                    <div class="panel-heading">Propiedades
                        <button type="button" class="close" onclick="OpenDivProps(false);" title="Cerrar">&times;</button>
                    </div>
                    <div class="panel-body">
                        <div id="DisPropFormulario">
                            <div class="form-group"><label>Nombre</label><input type="text" id="DisFrmNombre" class="form-control input-sm" readonly="readonly" /></div>
                            <div class="form-group"><label>Título</label><input type="text" id="DisFrmTitulo" data-prop="titulo" class="form-control input-sm" /></div>
                            <div class="form-group"><label>Disposición</label>
                                <select id="DisFrmDisposicion" data-prop="disposicion" class="form-control input-sm">
                                    <option value="R">Responsive</option>
                                    <option value="PA">Posiciones absolutas</option>
                                </select>
                            </div>
                        </div>
                        <div id="DisPropCampo" style="display:none">
                            <div class="form-group"><label>Nombre</label><input type="text" id="DisCmpNombre" data-campo="nombre" class="form-control input-sm" /></div>
                            <div class="form-group"><label>Título</label><input type="text" id="DisCmpTitulo" data-campo="titulo" class="form-control input-sm" /></div>
                            <div class="form-group"><label>Tipo</label>
                                <select id="DisCmpTipo" data-campo="tipo" class="form-control input-sm">
                                    <option value="1">Texto</option>
                                    <option value="2">Texto largo</option>
                                    <option value="3">Casilla</option>
                                </select>
                            </div>
                            <div class="form-group"><label>Tabla</label><input type="text" id="DisCmpTabla" data-campo="tabla" class="form-control input-sm" /></div>
                            <div class="form-group"><label>Columna</label><input type="text" id="DisCmpColumna" data-campo="columna" class="form-control input-sm" /></div>
                            <div id="DisCmpPosicion" class="row">
                                <div class="col-xs-4"><label>X</label><input type="number" id="DisCmpX" data-campo="x" class="form-control input-sm" /></div>
                                <div class="col-xs-4"><label>Y</label><input type="number" id="DisCmpY" data-campo="y" class="form-control input-sm" /></div>
                                <div class="col-xs-4"><label>Ancho</label><input type="number" id="DisCmpAncho" data-campo="ancho" class="form-control input-sm" /></div>
                            </div>
                            <p style="margin-top:8px"><a href="#" onclick="DisplayPropForm(0); return false;">Propiedades del formulario</a></p>
                        </div>
                        <hr />
                        <div class="btn-group-vertical" style="width:100%">
                            <button type="button" class="btn btn-default btn-sm" onclick="DisNuevoCampo(1);">Añadir campo de texto</button>
                            <button type="button" class="btn btn-default btn-sm" onclick="DisNuevoCampo(3);">Añadir casilla</button>
                            <button type="button" id="DisBtnBorrarCampo" class="btn btn-default btn-sm" onclick="DisBorrarCampo();" disabled="disabled">Borrar campo</button>
                            <button type="button" class="btn btn-primary btn-sm" onclick="DisGuardar();">Guardar</button>
                        </div>
                    </div>
                </div>
            </div>

            <%-- Dialogs: new form and copy --%>
            <div id="DisDlgNuevo" class="modal" tabindex="-1" role="dialog" style="display:none">
                <div class="modal-dialog modal-sm" role="document"><div class="modal-content">
                    <div class="modal-header"><h4 class="modal-title">Nuevo formulario</h4></div>
                    <div class="modal-body">
                        <div class="form-group"><label for="DisNuevoNombre">Nombre</label><input type="text" id="DisNuevoNombre" class="form-control input-sm" placeholder="p. ej. ficha.cliente" /></div>
                        <div class="form-group"><label for="DisNuevoTitulo">Título</label><input type="text" id="DisNuevoTitulo" class="form-control input-sm" /></div>
                    </div>
                    <div class="modal-footer">
                        <button type="button" class="btn btn-default btn-sm" onclick="ShowNewFormDialog(false);">Cancelar</button>
                        <button type="button" class="btn btn-primary btn-sm DisAceptar" onclick="DisCrearFormulario();">Crear</button>
                    </div>
                </div></div>
            </div>
            <div id="DisDlgCopiar" class="modal" tabindex="-1" role="dialog" style="display:none">
                <div class="modal-dialog modal-sm" role="document"><div class="modal-content">
                    <div class="modal-header"><h4 class="modal-title">Copiar formulario</h4></div>
                    <div class="modal-body">
                        <p>Copiar <b id="DisCopiaOrigen"></b> como:</p>
                        <div class="form-group"><label for="DisCopiaNuevo">Nuevo nombre</label><input type="text" id="DisCopiaNuevo" class="form-control input-sm" /></div>
                    </div>
                    <div class="modal-footer">
                        <button type="button" class="btn btn-default btn-sm" onclick="DisDialogo('DisDlgCopiar', false);">Cancelar</button>
                        <button type="button" class="btn btn-primary btn-sm DisAceptar" onclick="DisCopiar();">Copiar</button>
                    </div>
                </div></div>
            </div>
        </div>

        <%-- State kept across postbacks --%>
        <input type="hidden" id="INFO_ESTADO_TREEVIEW" runat="server" />
        <input type="hidden" id="INFO_TREEVIEW_SCROLL_MODE" runat="server" />
        <input type="hidden" id="INFO_SCROLL_POSITION" runat="server" />
        <asp:HiddenField ID="INFO_Tocado" runat="server" />
        <asp:HiddenField ID="INFO_position_scroll_info" runat="server" />
        <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />

        <%-- Selection: a key goes into HiddenSelected, then HiddenSelector is clicked --%>
        <input type="hidden" id="HiddenSelected" runat="server" />
        <asp:Button ID="HiddenSelector" runat="server" Text="" style="display:none" />

        <%-- Hidden form control the header's launchers work on --%>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
    </form>
</body>
</html>
