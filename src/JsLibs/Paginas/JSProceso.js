// Activity / process page (WFProceso.aspx): the functions its server code calls.
// jQuery and Bootstrap 3 are loaded by the page core before this file.

// Path of the application (its pages sit at its root); the server scripts post to cUtilUrlPathName + '/ws/...'.
var cUtilUrlPathName = window.location.pathname.substring(0, window.location.pathname.lastIndexOf('/'));

// The server's answers script asks $(...).is(':Visible'); jQuery knows the selector in lower case only.
jQuery.expr.pseudos.Visible = jQuery.expr.pseudos.visible;

// Panel shown by each section tab. The tab's id is the value kept in HiddenVistaProcMemoriaEstado.
var WFProceso_Paneles = {
    TabButtonActividadProceso: 'TDVistaProcForm',
    TabButtonActividadDatos: 'TDVistaProcDatos',
    TabButtonRespuestas: 'TDVistaProcResp',
    TabButtonActividadParticipantes: 'TDVistaProcPart',
    TabButtonActividadArch: 'TDVistaProcArch',
    TabButtonSeguimiento: 'TDVistaProcSeg',
    TabButtonFases: 'TDVistaProcFases'
};

// Shows the panel of a tab and hides the others. The follow-up iframe (added by the server
// without an address) gets its address on first display.
function WFProceso_MostrarPanel(estado) {
    $.each(WFProceso_Paneles, function (tab, panel) {
        $('#' + panel).css('display', tab === estado ? 'block' : 'none');
        $('#' + tab).toggleClass('active', tab === estado);
    });
    if (estado === 'TabButtonSeguimiento') {
        var marco = $('#IFrameVistaProcSeg');
        if (marco.length > 0 && !marco.attr('src') && $('#INFO_URL_TDVistaProcSeg').val()) {
            marco.attr('src', $('#INFO_URL_TDVistaProcSeg').val());
            $('#INFO_CARGADO_TDVistaProcSeg').val('1');
        }
    }
}

// Calls the page's server method named metodo: POST ws/ajxproceso.ashx?m=<metodo>, JSON in, JSON out
// with the result in "d". Without alTerminar it waits and returns { value: result } ({ value: siFalla,
// error: xhr } when the call fails); with alTerminar it returns at once and calls
// alTerminar(result) or alTerminar(siFalla, xhr).
function WFProceso_MetodoPagina(metodo, datos, siFalla, alTerminar) {
    var res = { value: siFalla };
    $.ajax({
        type: 'POST', url: './ws/ajxproceso.ashx?m=' + encodeURIComponent(metodo),
        contentType: 'application/json; charset=utf-8', dataType: 'json',
        data: JSON.stringify(datos), async: !!alTerminar, timeout: 10000,
        success: function (r) {
            var d = (r && r.d !== undefined) ? r.d : r;
            res.value = (typeof d === 'string' || d === null) ? d : JSON.stringify(d);
            if (alTerminar) alTerminar(res.value);
        },
        error: function (xhr) {
            res.error = xhr;
            if (alTerminar) alTerminar(siFalla, xhr);
        }
    });
    return res;
}

// Sends the files given to the server through the file input that posts back
// (FileUploadArchivoOld + ButtonAgregarFichero, handled by ImageButtonAgregarFichero_Click).
function WFProceso_SubirArchivos(ficheros) {
    var destino = document.getElementById('FileUploadArchivoOld');
    if (!ficheros || ficheros.length === 0 || !destino) return;
    PantallaEnEspera('');
    // The page takes one file a postback: all but the last are posted in turn with the form's
    // state, the last one by the button, whose answer shows them all.
    var lista = Array.prototype.slice.call(ficheros);
    var ultimo = lista.pop();
    var cadena = Promise.resolve();
    lista.forEach(function (f) {
        cadena = cadena.then(function () {
            var datos = new FormData(destino.form);
            datos.set('FileUploadArchivoOld', f);
            datos.set('ButtonAgregarFichero', '+');
            return fetch(destino.form.action, { method: 'POST', body: datos, credentials: 'include' });
        });
    });
    cadena.then(function () {
        var dt = new DataTransfer();
        dt.items.add(ultimo);
        destino.files = dt.files;
        $('#ButtonAgregarFichero').click();
    });
}

// ---- Waiting layer and messages ----

function PantallaEnEspera(texto) {
    $('#DivCapaOpaca').css({ display: 'block', width: '100%', height: '100%' });
}

function HidePantallaEnEspera() {
    $('#DivCapaOpaca').css('display', 'none');
}

function ShowPantallaMensaje(mensaje) {
    if (!mensaje) return;
    $('#DivCapaMensaje_TDMensaje').text(mensaje);
    $('#DivCapaMensaje').show();
}

// ---- Unsaved changes ----

function ElControlHaSidoTocado(id) {
    $('#' + (id || 'INFO_Tocado')).val('1');
}

// The date, time or duration of the activity has changed.
function ActualizarHorario(idAgenda) {
    ElControlHaSidoTocado('INFO_Tocado');
}

// ---- Sections, panels and bars ----

// A section tab (its li) was clicked: shows its panel and remembers it for the next postback.
function Visualizacion_Actividad(tab) {
    if (window.event && window.event.preventDefault) window.event.preventDefault();
    if (!tab || !WFProceso_Paneles[tab.id]) return;
    $('#HiddenVistaProcMemoriaEstado').val(tab.id);
    WFProceso_MostrarPanel(tab.id);
}

// Vertical menu: the tab's title opens or closes the controls placed after it.
function Visualizacion_Actividad_switch(enlace) {
    $(enlace).nextAll().toggle();
}

// Shows or hides the activity's data block; the server keeps the choice.
function VisibilidadDatosActividad() {
    var bloque = $('#WFProceso_DivDatosActividad');
    var v = bloque.css('display') === 'none' ? 'block' : 'none';
    bloque.css('display', v);
    $('#INFO_DivDatosActividad_Visible').val(v);
}

// The pin of the branch bar: pinned keeps the branch list shown.
function ChinchetaOnOff(idCheck, idAgenda) {
    var check = document.getElementById(idCheck);
    if (!check) return;
    check.checked = !check.checked;
    $('#PWProceso_chincheta').toggleClass('fijo', check.checked);
    $('#menu_proceso_bifurcaciones').toggle(check.checked);
}

// Left column (tree): INFO_ESTADO_TREEVIEW '0' hides it.
function ArbolSegunEstado() {
    var visible = $('#INFO_ESTADO_TREEVIEW').val() !== '0';
    $('#TDTreeView').toggle(visible);
    var icono = visible ? window.f_proceso_get_icono_back : window.f_proceso_get_icono_go;
    if (typeof icono === 'function') $('#SpanSimboloExpand').css('background-image', "url('" + icono() + "')");
}

// Opens the menu idMenu under the element clicked; the next click elsewhere closes it.
function MostrarMenu(origen, idMenu, evento) {
    var menu = $('#' + idMenu);
    if (evento && evento.stopPropagation) evento.stopPropagation();
    if (menu.is(':visible')) { menu.hide(); return; }
    var pos = $(origen).offset();
    menu.css({ left: pos.left, top: pos.top + $(origen).outerHeight() }).show();
    $(document).one('click', function () { menu.hide(); });
}

function AbrirVentanaTruncada(url, nombre, caracteristicas) {
    if (caracteristicas === undefined) caracteristicas = 'toolbar=0,menubar=0,resizable=1,scrollbars=1,location=0,status=1,width=1000,height=800';
    window.open(url, nombre, caracteristicas);
}

// ---- Branches (phase advance) ----

// A branch was chosen. Its id goes to INFO_BIFURCACION_ID. A branch with a form of its own other
// than the one shown first shows that form (its hidden BTN_BIFURCACION_CAMBIARFORMULARIO_<id>
// button); otherwise the page saves (TabButtonGuardar_pButton -> GuardarDatos), which advances.
function AvanzarFaseDesdeBifurcacion(id, mensaje) {
    var cambiaForm = $('#BIFURCACIONESINFOCambia_' + id).val() === '1'
        && $('#BIFURCACIONESINFOCCambiaSinformulario_' + id).val() !== '1'
        && $('#BTN_BIFURCACION_CAMBIARFORMULARIO_' + id).length > 0;
    if (!cambiaForm && mensaje && !confirm(mensaje)) return;
    $('#INFO_BIFURCACION_ID').val(id);
    PantallaEnEspera('');
    if (cambiaForm) {
        $('#BTN_BIFURCACION_CAMBIARFORMULARIO_' + id).click();
    } else {
        $('#TabButtonGuardar_pButton').click();
    }
}

// The branch's change-form button posts back (RadioButtonCambiarFormulario_Click, which loads the
// branch's form); the branch is marked as the one chosen for that postback.
function ComprobarSiConfirmarAvanceEnCambioformularioXBifurcacion(nombreFormulario, id) {
    $('#INFO_BIFURCACION_ID').val(id);
}

// ---- Leaving the page ----

// Close button (the unsaved-changes question is asked by the button before calling this). A page
// in its own window closes (and shows WFAbandon.aspx when it came from a token link, where the
// browser may refuse to close it); a page in the main window posts to the cancel button, whose
// server handler goes back to the page the user came from.
function WFProceso_close(sesion, nuevaVentana, desdeToken) {
    if (nuevaVentana) {
        window.close();
        if (desdeToken) window.location.href = './WFAbandon.aspx';
        return;
    }
    PantallaEnEspera('');
    $('#WFProceso_ImageButtonCabecera_Cancelar').click();
}

// After a save that leaves (own window). refrescar 1: the user is a recipient of the new phase and
// is asked whether to leave; staying reloads the page.
function SalirDespuesDeGrabar(refrescar, pregunta) {
    if (refrescar == 1 && !confirm(pregunta)) {
        window.location.replace(window.location.href);
        return;
    }
    window.close();
}

// ---- Actions ----

// Assume control of the phase: posts to ImageButtonAsumir_Click.
function AsumirActividad(sesion) {
    PantallaEnEspera('');
    $('#ButtonAsumirActividad').click();
}

// A person was picked in the participant / delegate modal (the server keeps the choice in
// session): posts to the result button of the modal's mode.
function ReloadParticipantes(sesion) {
    var modo = $('#MdlActMdPart_Tit').attr('data-partmode');
    var boton = modo === 'D' ? 'ButtonResultadoSelectorEmpleadosDelegar'
        : (modo === 'AD' ? 'ButtonResultadoSelectorEmpleadosAniadirDelegado' : 'ButtonResultadoAniadirParticipante');
    PantallaEnEspera('');
    $('#' + boton).click();
}

// Answers tab: a reply written while replies are kept until the page is saved goes to the hidden
// WUCResponderajx, and its reply / notify choice (t, c, given with it) to the page, for the save;
// the list of answers is asked to the page.
function AsncRespuestas(sesion, texto, t, c) {
    if (texto && $('#WUCResponderajx').length > 0) {
        $('#WUCResponderajx').val(texto);
        ElControlHaSidoTocado('INFO_Tocado');
    }
    WFProceso_MetodoPagina('AsncRespuestas', { identif: sesion, r: texto || '', t: t, c: c }, '', function (html) {
        if (html) $('#DivVistaProcResp_respuestas').html(html);
    });
}

// "Add next activity" modal: the page creates it and answers with the address to open (or the
// message of what it refused).
function NuevaActividadSiguiente(sesion, nuevaVentana) {
    var r = WFProceso_MetodoPagina('NuevaActividadSiguiente', {
        identif: sesion,
        fecha: $('#TextFechaProximaNA').val(),
        hora: $('#THoraHMNA').val(),
        duracion: $('#TDurEstimadaHMNA').val(),
        tipo: $('#SelectTipoActividadNA').val(),
        tipoProceso: $('#SelectTipoProcesoNA').val() || '',
        asunto: $('#TextAsuntoNA').val(),
        copiarParticipantes: $('#CheckboxcopiarParticipantesNA').prop('checked')
    }, '');
    if (r.error) { TrataErrAjax('NuevaActividadSiguiente', r.error); return; }
    if (!r.value) return;
    if (r.value.indexOf('./') !== 0) { alert(r.value); return; }
    $('#MdlActMdNewA').modal('hide');
    if (nuevaVentana) AbrirVentanaTruncada(r.value, '');
    else window.location.href = r.value + '&navigate=1';
}

// Custom button run without a postback: the page runs it with the form's data.
function cfdbuttonOnClickAsincrono(idBoton, obtenerFormulario) {
    var formulario = (typeof obtenerFormulario === 'function') ? obtenerFormulario() : null;
    PantallaEnEspera('');
    WFProceso_MetodoPagina('cfdbuttonOnClickAsincrono', {
        identif: $('#HiddenCurrentValueFormXPage').val(),
        boton: idBoton,
        formulario: formulario === null ? '' : JSON.stringify(formulario)
    }, '', function (mensaje, xhr) {
        HidePantallaEnEspera();
        if (xhr) TrataErrAjax('cfdbuttonOnClickAsincrono', xhr);
        else ShowPantallaMensaje(mensaje);
    });
}

// ---- Autocompletes (called by the scripts the server writes; each returns { value }) ----

// Participants / delegates: the people matching the text typed, as JSON [{ value, label, active }].
function WFProceso_autocompletePartUiSearch(texto, formulario, id, sesion, campo) {
    return WFProceso_MetodoPagina('WFProceso_autocompletePartUiSearch',
        { query: texto, formulario: formulario, id: String(id), identif: sesion, campo: campo }, '[]');
}

// Participants / delegates: the person picked, with the modal's mode (data-partmode: the
// participant mode number, 'D' delegate, 'AD' add delegate). value is '' or the error.
function WFProceso_autocompletePartUiSelected(valor, etiqueta, formulario, id, sesion, campo) {
    var r = WFProceso_MetodoPagina('WFProceso_autocompletePartUiSelected',
        { value: String(valor), label: etiqueta, formulario: formulario, id: String(id), identif: sesion, campo: campo,
          modo: $('#MdlActMdPart_Tit').attr('data-partmode') || '' }, '');
    if (r.error) r.value = 'Error ' + r.error.status + ' ' + r.error.statusText;
    return r;
}

// Projects: the projects matching the text typed, as JSON [{ value, label, active }].
function autocompleteUiProyectList(texto, formulario, idCliente, sesion, campo) {
    return WFProceso_MetodoPagina('autocompleteUiProyectList',
        { query: texto, formulario: formulario, id: String(idCliente), identif: sesion, campo: campo }, '[]');
}

// Projects: the project picked is set on the item kept by the server (the page fills the project
// field from it on every request); its name goes to the box and to TxtListClienteAux (which the
// box falls back to). value is '' or the error.
function autocompleteProyecto_Select(valor, etiqueta, formulario, id, sesion, campo) {
    var r = WFProceso_MetodoPagina('autocompleteProyecto_Select', { value: String(valor), identif: sesion }, '');
    if (r.error) return { value: 'Error ' + r.error.status + ' ' + r.error.statusText };
    $('#DropDownListProyecto').val(valor);
    $('#TxtListClienteAux').val(etiqueta);
    $('#TxtListCliente').val(etiqueta);
    ElControlHaSidoTocado('INFO_Tocado');
    return { value: '' };
}

// ---- Documents ----

function overDropFile(zona, evento) {
    evento.preventDefault();
    $(zona).addClass('PWDropFileOver');
}

function leaveDropFile(zona, evento) {
    evento.preventDefault();
    $(zona).removeClass('PWDropFileOver');
}

function DropFileFormAg(zona, evento) {
    leaveDropFile(zona, evento);
    if (evento.dataTransfer) WFProceso_SubirArchivos(evento.dataTransfer.files);
}

function ListaArchivos_addFup(entrada) {
    WFProceso_SubirArchivos(entrada.files);
}

// ---- AJAX results and errors ----

// The result of a web service call: its "d", decoded when it is JSON text, as an array.
function Resd(r) {
    if (r && r.d !== undefined) r = r.d;
    if (typeof r === 'string') {
        try { r = JSON.parse(r); } catch (e) { r = [r]; }
    }
    return r || [];
}

function TrataErrAjax(codigo, xhr) {
    alert(codigo + ': ' + (xhr ? (xhr.status + ' ' + xhr.statusText) : ''));
}

function TrataError(codigo, xhr) {
    TrataErrAjax(codigo, xhr);
}

// A layer the server opens (selector, reply, signature) comes hidden (visibility) until the page
// is drawn; the panel of the remembered tab is shown (the phase history panel only here).
$(function () {
    $('#DivCapaModal, #DivResponder').css('visibility', 'visible');
    var estado = $('#HiddenVistaProcMemoriaEstado').val();
    if (estado) WFProceso_MostrarPanel(estado);
});
