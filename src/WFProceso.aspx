<%@ Page AutoEventWireup="false" Inherits="WFProceso" ValidateRequest="false" %>
<%@ Register Src="~/WUCCabeceraPrincipal3.ascx" TagPrefix="uc" TagName="Cabecera" %>
<%@ Register Src="~/WUCResponder.ascx" TagPrefix="uc" TagName="Responder" %>
<%@ Register Src="~/WUCFirma.ascx" TagPrefix="uc" TagName="Firma" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta id="MiXUACOMPATIBLE" runat="server" />
    <link id="MyFavicon" runat="server" />
    <link id="MyStylesheet" runat="server" />
    <title></title>
    <style id="DynamicStyles" runat="server" type="text/css"></style>
    <style type="text/css">
        .WFProcesoCapaOpaca { position: fixed; top: 0; left: 0; width: 100%; height: 100%; background: rgba(0,0,0,.3); z-index: 200; }
        .WFProcesoCapaModal { position: fixed; top: 5%; left: 5%; width: 90%; height: 90%; overflow: auto; background: #fff; border: 1px solid #999; z-index: 300; }
        .WFProcesoCapaMensaje { position: fixed; top: 60px; left: 25%; width: 50%; background: #fff; border: 1px solid #999; padding: 8px; z-index: 1100; }
        .WFProcesoCapaMensaje img { cursor: pointer; }
        .WFProcesoMenuFlotante { position: absolute; z-index: 1000; }
        .WFProcesoBarra { margin: 4px 0; }
        .WFProcesoBarra ul { display: inline-block; vertical-align: middle; }
        .PWBifurcaciones_Chincheta { display: inline-block; width: 16px; height: 16px; cursor: pointer; background-repeat: no-repeat; vertical-align: middle; }
        .WFProcesoDetalle { width: 100%; }
        .WFProcesoDetalle > tbody > tr > td { vertical-align: top; }
        .WFProcesoMenuIzquierda { float: left; width: 200px; margin-right: 12px; }
        .WFProcesoMenuIzquierda:empty { display: none; }
        .WFProcesoPaneles { overflow: hidden; }
        .WFProcesoDatosActividad { margin: 8px 0; }
        .WFProcesoDatosActividad > div { display: inline-block; vertical-align: top; margin-right: 12px; }
        #btn_bifurcaciones { cursor: pointer; min-width: 24px; min-height: 24px; background-repeat: no-repeat; background-position: center; }
        #TDBarraExpandir { cursor: pointer; width: 12px; }
    </style>
</head>
<body id="MyBody" runat="server">
    <noscript id="errnoscript" runat="server">JavaScript</noscript>
    <span id="ScriptsCabecera" runat="server"></span>
    <form id="MyForm" runat="server" enctype="multipart/form-data">
        <asp:ScriptManager ID="MyScriptManager" runat="server" />
        <a id="modalista" runat="server" href="#" style="display:none"></a>
        <input type="hidden" id="Hidden_IndicativoModal" runat="server" />

        <%-- Layers: opaque layer, server modal layer, reload layer, message --%>
        <div id="DivCapaOpaca" runat="server" class="WFProcesoCapaOpaca" style="display:none"></div>
        <div id="DivCapaModal" runat="server" class="WFProcesoCapaModal" style="display:none"></div>
        <div id="DivCapaRecarga" runat="server" class="PWCapaRecarga" style="display:none"></div>
        <div id="DivCapaMensaje" runat="server" class="WFProcesoCapaMensaje" style="display:none">
            <table style="width:100%">
                <tr>
                    <td id="DivCapaMensaje_TDMensaje" runat="server"></td>
                    <td style="width:20px; vertical-align:top"><img id="DivCapaMensaje_ImgCerrar" runat="server" src="~/Iconos/Vacio.gif" alt="" onclick="$('#DivCapaMensaje').hide();" /></td>
                </tr>
            </table>
        </div>
        <div id="DivResponder" runat="server" class="WFProcesoCapaModal" style="display:none"><uc:Responder ID="WUCResponderActividad" runat="server" /></div>
        <div id="DivFirma" runat="server" style="display:none"><uc:Firma ID="WUCFirmaDocumentos" runat="server" /></div>

        <%-- Header bar --%>
        <div id="DivCabecera1" runat="server"><uc:Cabecera ID="BarraPrincipal" runat="server" /></div>

        <div id="content" runat="server" class="container-fluid">
            <%-- Toolbar: sections bar (terceraBarra) and branch bar (cuartaBarra) --%>
            <span id="esconder" runat="server" class="glyphicon glyphicon-menu-hamburger" style="cursor:pointer" onclick="var v = $('#DivToolBar').css('display') == 'none' ? 'block' : 'none'; $('#DivToolBar').css('display', v); $('#INFO_DivToolBar_Visible').val(v);"></span>
            <div id="DivToolBar" runat="server" class="WFProcesoToolBar">
                <div id="terceraBarra" runat="server" class="WFProcesoBarra">
                    <div id="bloque_proceso_secciones" runat="server"><ul id="menu_proceso_secciones" runat="server" class="nav nav-tabs"><li id="btn_bifurcaciones" runat="server" style="display:none" onclick="$('#menu_proceso_bifurcaciones').toggle();"></li></ul></div>
                    <div id="INFOProgress" runat="server" style="display:none"></div>
                </div>
                <div id="cuartaBarra" runat="server" class="WFProcesoBarra" style="display:none">
                    <span id="PWProceso_chincheta" runat="server" class="PWBifurcaciones_Chincheta"></span>
                    <input type="checkbox" id="menu_proceso_bifurcaciones_onoffswitch" runat="server" style="display:none" />
                    <ul id="menu_proceso_bifurcaciones" runat="server" class="nav nav-pills"></ul>
                </div>
            </div>

            <table id="WFProceso_DivDetalle" runat="server" class="WFProcesoDetalle">
                <tr id="WFProceso_Tr" runat="server">
                    <td id="TDTreeView" runat="server"></td>
                    <td id="TDBarraExpandir" runat="server" onclick="$('#INFO_ESTADO_TREEVIEW').val($('#INFO_ESTADO_TREEVIEW').val() == '0' ? '1' : '0'); ArbolSegunEstado();"><span id="SpanSimboloExpand" runat="server">&nbsp;</span></td>
                    <td id="TDIframe" runat="server">
                        <%-- Left section menu (used when sections are placed on the left) --%>
                        <ul id="menu_proceso_secciones_left" runat="server" class="nav nav-pills nav-stacked WFProcesoMenuIzquierda"></ul>

                        <div id="Div_Elementos_Cambiantes" runat="server" class="WFProcesoPaneles">
                            <%-- Process panel: header data, phase form, form footer --%>
                            <div id="TDVistaProcForm" runat="server">
                                <div id="TDVistaProcForm_DatosActividad" runat="server"><div id="WFProceso_DivDatosActividad" runat="server" class="WFProcesoDatosActividad">
                                    <span id="WFProceso_DivDatosActividad_IconContainer" runat="server"></span>
                                    <div id="TInfoFase" runat="server"></div>
                                    <div>
                                        <span id="txtDatosActiv_Fecha" runat="server" style="display:block"></span>
                                        <input type="text" id="TFecha" runat="server" class="form-control PWTextBox" />
                                        <div id="THoraHMCONT" runat="server" class="form-control PWTextBox" data-target="#THoraHMDD"><input type="text" id="THoraHM" runat="server" readonly="readonly" style="border:0; width:60px" /></div>
                                        <div id="THoraHMDD" runat="server" class="dropdown"></div>
                                        <span id="THoraHMDDTtipTZ" runat="server" style="display:none">&nbsp;</span>
                                    </div>
                                    <div id="txtDatosActiv_DuracionEstimadaBQ" runat="server">
                                        <span id="txtDatosActiv_DuracionEstimada" runat="server" style="display:block"></span>
                                        <div id="TDurEstimadaHMCONT" runat="server" class="form-control PWTextBox" data-target="#TDurEstimadaHMDD"><input type="text" id="TDurEstimadaHM" runat="server" readonly="readonly" style="border:0; width:60px" /></div>
                                        <div id="TDurEstimadaHMDD" runat="server" class="dropdown"></div>
                                    </div>
                                    <div id="SelDatosActiv_EstadoCOL" runat="server">
                                        <span id="txtDatosActiv_Estado" runat="server" style="display:block"></span>
                                        <div class="dropdown">
                                            <div id="SelDatosActiv_EstadoCONT" runat="server" data-toggle="dropdown"><input type="text" id="SelDatosActiv_Estado" runat="server" class="form-control PWTextBox" /></div>
                                            <ul id="SelDatosActiv_EstadoDD" runat="server" class="dropdown-menu"></ul>
                                        </div>
                                    </div>
                                    <div id="LFactNew" runat="server"></div>
                                    <div id="LFactAct" runat="server"></div>
                                    <div id="LFactUAcc" runat="server"></div>
                                    <div>
                                        <span id="txtDatosActiv_Proyecto" runat="server" style="display:block"></span>
                                        <input type="hidden" id="DropDownListProyecto" runat="server" />
                                        <input type="hidden" id="TxtListClienteAux" runat="server" />
                                        <input type="text" id="TxtListCliente" runat="server" class="form-control PWTextBox" autocomplete="off" />
                                        <div id="Script_ListCliente" runat="server"></div>
                                    </div>
                                    <div>
                                        <span id="txtDatosActiv_Asunto" runat="server" style="display:block">Asunto</span>
                                        <input type="text" id="TAsunto" runat="server" readonly="readonly" class="form-control PWTextBox" />
                                    </div>
                                </div></div>
                                <div id="DivDetalle_DibujoFormulario" runat="server"><div id="DivDetalle_Formulario" runat="server"></div></div>
                                <table style="width:100%"><tr id="TRDetalle_PieFormulario" runat="server"></tr></table>
                                <div id="DivDetalle_PieFormularioFlotante" runat="server" style="display:none"></div>
                            </div>

                            <%-- Data panel (an activity that is not a process) --%>
                            <div id="TDVistaProcDatos" runat="server" style="display:none">
                                <div id="TDVistaProcDatos_DatosActividad" runat="server"></div>
                                <div id="DivDatosDetalle_Formulario" runat="server"></div>
                            </div>

                            <%-- Answers --%>
                            <div id="TDVistaProcResp" runat="server" style="display:none">
                                <div id="DivVistaProcResp_controles" runat="server"></div>
                                <div id="DivVistaProcResp_respuestas" runat="server"></div>
                            </div>

                            <%-- Participants --%>
                            <div id="TDVistaProcPart" runat="server" style="display:none">
                                <div id="TRVistaProcPart_controles" runat="server"></div>
                                <div id="TRVistaProcPart_Lista" runat="server"></div>
                            </div>

                            <%-- Documents (drop zone) --%>
                            <div id="TDVistaProcArch" runat="server" style="display:none">
                                <div id="TDVistaProcArch_controles" runat="server"></div>
                                <div id="TDVistaProcArch_Lista" runat="server"></div>
                                <div style="display:none">
                                    <input type="file" id="FileUploadArchivo" runat="server" />
                                    <asp:FileUpload ID="FileUploadArchivoOld" runat="server" />
                                    <asp:Button ID="ButtonAgregarFichero" runat="server" Text="+" style="display:none" />
                                </div>
                            </div>

                            <%-- Follow-up (the code adds the iframe IFrameVistaProcSeg) --%>
                            <div id="TDVistaProcSeg" runat="server" style="display:none">
                                <input type="hidden" id="INFO_CARGADO_TDVistaProcSeg" runat="server" />
                                <input type="hidden" id="INFO_URL_TDVistaProcSeg" runat="server" />
                            </div>

                            <%-- Phase history --%>
                            <div id="TDVistaProcFases" runat="server" style="display:none"></div>
                        </div>

                        <%-- Branch bar below the form --%>
                        <div id="cuartaBarra2" runat="server" class="WFProcesoBarra" style="display:none"><ul id="menu_proceso_bifurcaciones_bottom" runat="server" class="nav nav-pills"></ul></div>
                    </td>
                </tr>
            </table>
        </div>

        <%-- Menu of the "next" button when there are several --%>
        <div id="TabMenuButtonSiguiente" runat="server" class="WFProcesoMenuFlotante" style="display:none"><ul id="TabMenuButtonSiguienteDD" runat="server" class="dropdown-menu" style="display:block; position:static"></ul></div>

        <%-- Reply modal: the code writes MdlActMd into this container --%>
        <div id="MdlActMdContent" runat="server" style="display:none"></div>

        <%-- Participant / delegate modal (autocomplete) --%>
        <div id="MdlActMdContentPart" runat="server" style="display:none">
            <div id="MdlActMdPart" class="modal fade" role="dialog" tabindex="-1">
                <div class="modal-dialog">
                    <div class="modal-content">
                        <div class="modal-header">
                            <button type="button" class="close" data-dismiss="modal">&times;</button>
                            <h4 id="MdlActMdPart_Tit" class="modal-title" data-partmode=""></h4>
                        </div>
                        <%-- ui-front: the autocomplete's suggestions open inside the dialog, over it. --%>
                        <div class="modal-body ui-front">
                            <div id="Group_NuevoComoParticipante" runat="server" class="form-group">
                                <label id="TitleNuevoComoParticipante" runat="server" for="TxtNuevoComoParticipante"></label>
                                <input type="text" id="TxtNuevoComoParticipante" runat="server" class="form-control PWTextBox" autocomplete="off" />
                            </div>
                            <div id="ScrNuevoComoParticipante" runat="server"></div>
                            <%-- The same, picked in the employee selector (the modal's mode: 0 participant, 1 notified). --%>
                            <a href="#" onclick="$('#MdlActMdPart').modal('hide'); $($('#MdlActMdPart_Tit').attr('data-partmode') === '1' ? '#LinkButtonNuevoNotificado' : '#LinkButtonNuevoParticipante').click(); return false;">Elegir en el selector de empleados</a>
                            <asp:Button ID="LinkButtonNuevoParticipante" runat="server" OnClick="LinkButtonNuevoParticipante_Click" style="display:none" />
                            <asp:Button ID="LinkButtonNuevoNotificado" runat="server" OnClick="LinkButtonNuevoNotificado_Click" style="display:none" />
                        </div>
                    </div>
                </div>
            </div>
        </div>

        <%-- "Add next activity" modal --%>
        <div id="MdlActMdContentNewA" runat="server" style="display:none">
            <div id="MdlActMdNewA" class="modal fade" role="dialog" tabindex="-1">
                <div class="modal-dialog modal-lg">
                    <div class="modal-content">
                        <div class="modal-header">
                            <button type="button" class="close" data-dismiss="modal">&times;</button>
                            <h4 id="MdlActMdNewA_Tit" runat="server" class="modal-title"></h4>
                        </div>
                        <div id="MdlActMdNewA_Body" runat="server" class="modal-body clearfix"></div>
                    </div>
                </div>
            </div>
        </div>

        <%-- Hidden controls: buttons clicked by scripts, containers filled by code --%>
        <div id="DivControlesDinamicos" runat="server" style="display:none"></div>
        <div id="DivDetalle_BifurcacionControlesOcultos" runat="server" style="display:none"></div>
        <div id="DivZonaControlesOcultos" runat="server" style="display:none"></div>
        <div id="HiddenDIV_FormularioOculto" runat="server" style="display:none"></div>
        <div style="display:none">
            <asp:Button ID="TabButtonGuardar_pButton" runat="server" Text="Guardar" OnClick="ButtonGuardar_Click" style="display:none" />
            <asp:ImageButton ID="WFProceso_ImageButtonCabecera_Guardar" runat="server" ImageUrl="~/Iconos/Vacio.gif" OnClick="ImageButtonGuardar_Click" style="display:none" />
            <asp:ImageButton ID="WFProceso_ImageButtonCabecera_Cancelar" runat="server" ImageUrl="~/Iconos/Vacio.gif" OnClick="ImageButtonCancelar_Click" style="display:none" />
            <asp:Button ID="ButtonAsumirActividad" runat="server" Text="Asumir" OnClick="ImageButtonAsumir_Click" style="display:none" />
            <asp:Button ID="ButtonResultadoSelectorEmpleadosDelegar" runat="server" Text="D" OnClick="Contraer_SelectorEmpleados_Delegar" style="display:none" />
            <asp:Button ID="ButtonResultadoSelectorEmpleadosAniadirDelegado" runat="server" Text="AD" OnClick="Contraer_SelectorEmpleados_AniadirDelegado" style="display:none" />
            <asp:Button ID="ButtonResultadoRollEmpleadoSeleccionable" runat="server" Text="R" OnClick="Contraer_SelectorEmpleados_Seleccionable" style="display:none" />
            <asp:Button ID="ButtonResultadoAniadirParticipante" runat="server" Text="P" style="display:none" />
            <asp:Button ID="ButtonDFichero" runat="server" Text="F" style="display:none" />
            <input type="hidden" id="ButtonDFicheroH" runat="server" />
            <input type="file" id="FileUploadGenerico" runat="server" />
            <input type="hidden" id="FileUploadGenericoIDCampo" runat="server" />
            <asp:Button ID="FileUploadGenericoButton" runat="server" Text="U" style="display:none" />
        </div>

        <%-- State kept across postbacks --%>
        <input type="hidden" id="HiddenVistaProcMemoriaEstado" runat="server" />
        <input type="hidden" id="HiddenProFormMemoriaEstado" runat="server" />
        <input type="hidden" id="INFO_DivDatosActividad_Visible" runat="server" />
        <input type="hidden" id="INFO_DivToolBar_Visible" runat="server" />
        <input type="hidden" id="INFO_BIFURCACION_ID" runat="server" />
        <input type="hidden" id="INFO_BIFURCACION_NOMBREFORM" runat="server" />
        <input type="hidden" id="INFO_BIFURCACION_READONLY" runat="server" />
        <input type="hidden" id="INFO_FormHeight" runat="server" />
        <input type="hidden" id="INFO_FormWidth" runat="server" />
        <input type="hidden" id="INFO_ScreenWidth" runat="server" />
        <input type="hidden" id="INFO_ScreenHeight" runat="server" />
        <input type="hidden" id="INFO_WindowHight" runat="server" />
        <input type="hidden" id="INFO_WindowWidth" runat="server" />
        <input type="hidden" id="INFO_Posicion_PieFormularioFlotante" runat="server" />
        <input type="hidden" id="INFO_ESTADO_TREEVIEW" runat="server" />
        <input type="hidden" id="HiddenCurrentValueFormXPage" runat="server" />
        <input type="hidden" id="WUCResponderActividad_Respuesta" runat="server" />
        <asp:HiddenField ID="INFO_Tocado" runat="server" />
        <asp:HiddenField ID="INFO_position_scroll_info" runat="server" />
    </form>
</body>
</html>
