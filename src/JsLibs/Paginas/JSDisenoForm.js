// Diseñador de formularios (WFDisForm.aspx): lista de formularios, diseño de sus campos, propiedades,
// lista, XML y conversión de disposición. Habla con ./ws/disform.ashx (POST ?m=<metodo>, cuerpo JSON,
// respuesta {"d": resultado}). Las funciones sin prefijo Dis las llaman la barra de botones y los scripts
// que emite el servidor: no cambiar sus nombres.

var DisForm = { actual: null, sel: -1, tocado: false, lista: [], texto: '', esperas: 0 };
var DisBotonesForm = ['btnListaForm', 'btnDisenarForm', 'btnPropForm', 'btnCopyForm', 'VerXML', 'ActualizarXML', 'btnBorrarForm', 'btnRefreshform'];

// Botón de la barra: dentro de la cabecera su id lleva delante "BarraPrincipal_".
function DisBoton(id) { return $('#BarraPrincipal_' + id + ', #' + id); }
function DisRecortar(t) { return String(t === null || t === undefined ? '' : t).trim(); }

function DisEspera(si) {
    DisForm.esperas = Math.max(0, DisForm.esperas + (si ? 1 : -1));
    $('#DivCapaRecarga').toggle(DisForm.esperas > 0);
}

// Llama al método del servidor; alTerminar(resultado) solo si la llamada va bien.
function DisLlamar(metodo, datos, alTerminar) {
    DisEspera(true);
    $.ajax({
        type: 'POST', url: './ws/disform.ashx?m=' + encodeURIComponent(metodo),
        contentType: 'application/json; charset=utf-8', dataType: 'json', data: JSON.stringify(datos || {}),
        success: function (r) { DisEspera(false); if (alTerminar) alTerminar(r && r.d !== undefined ? r.d : r); },
        error: function (xhr) { DisEspera(false); alert('Error al comunicar con el servidor (' + metodo + '): ' + (xhr.status || '') + ' ' + (xhr.statusText || '')); }
    });
}

// Resultado de guardar/copiar/borrar...: cadena vacía = bien; si no, el texto del error.
function DisSinError(r) {
    if (r === '' || r === null || r === undefined) return true;
    alert(typeof r === 'string' ? r : JSON.stringify(r));
    return false;
}

function DisMarcarTocado(si) { DisForm.tocado = !!si; $('#INFO_Tocado').val(si ? '1' : ''); }
function DisPuedeDescartar() { return !DisForm.tocado || confirm('Hay cambios sin guardar que se perderán. ¿Desea continuar?'); }

function DisDialogo(id, abrir) {
    var d = $('#' + id);
    if ($.fn.modal) d.modal(abrir ? 'show' : 'hide'); else d.toggle(!!abrir);
    if (abrir) setTimeout(function () { d.find('input[type=text]').first().trigger('focus'); }, 200);
}

// Vista principal visible: DivDisenar, DivLista o DivXML.
function DisVista(id) { $('#DivDisenar, #DivLista, #DivXML').hide(); $('#' + id).show(); }

// ---- Lista de formularios (columna izquierda) ----
function CargarArbol(texto) {
    $(function () {
        DisForm.texto = texto || '';
        DisLlamar('lista', { texto: DisForm.texto }, function (lista) {
            DisForm.lista = Array.isArray(lista) ? lista : [];
            DisPintarArbol();
            if ($('#DivLista').is(':visible') && !DisForm.texto) DisPintarLista(DisForm.lista);
        });
    });
}

function DisPintarArbol() {
    var ul = $('#DisListaArbol').empty();
    if (DisForm.lista.length === 0) ul.append($('<li>').addClass('text-muted').text('No hay formularios.'));
    $.each(DisForm.lista, function (i, f) {
        var li = $('<li>').text(f.nombre).attr('title', f.titulo || '').data('nombre', f.nombre);
        if (f.titulo) li.append($('<small>').text(f.titulo));
        if (DisForm.actual && DisForm.actual.nombre === f.nombre) li.addClass('DisActivo');
        ul.append(li);
    });
}

function DisplayArbolBusqueda() {
    $(function () {
        $('#DisBuscador').toggle();
        if ($('#DisBuscador').is(':visible')) $('#DisTextoBuscar').trigger('focus');
        else if (DisForm.texto) { $('#DisTextoBuscar').val(''); CargarArbol(''); }
    });
}

// ---- Abrir un formulario ----
// El servidor pone el nombre pedido (?nbform=...) en el atributo frminicial del body.
function CargarFormularioInicial(abrir) {
    $(function () { var nombre = $('body').attr('frminicial'); if (abrir !== false && nombre) DisAbrir(nombre, true); });
}

function DisAbrir(nombre, sinPreguntar) {
    if (!sinPreguntar && !DisPuedeDescartar()) return;
    DisLlamar('cargar', { nombre: nombre }, function (f) {
        if (!f) { alert('No existe el formulario «' + nombre + '».'); return; }
        DisMostrarFormulario(f);
    });
}

function DisMostrarFormulario(f) {
    f.disposicion = f.disposicion === 'PA' ? 'PA' : 'R';
    f.campos = Array.isArray(f.campos) ? f.campos : [];
    $.each(f.campos, function (i, c) {
        c.tipo = parseInt(c.tipo, 10) || 1;
        c.x = parseInt(c.x, 10) || 0; c.y = parseInt(c.y, 10) || 0; c.ancho = parseInt(c.ancho, 10) || 0;
    });
    DisForm.actual = f; DisForm.sel = -1;
    DisMarcarTocado(false);
    $('#DisTitulo').text(f.nombre + (f.titulo ? ' — ' + f.titulo : ''));
    $.each(DisBotonesForm, function (i, id) { DisBoton(id).css('display', 'inline-block'); });
    // Formulario en posiciones absolutas: convertir o volver a responsive; responsive: volver a absolutas.
    DisBoton('btnConvertResponsive').add(DisBoton('btnPA2Responsive')).css('display', f.disposicion === 'PA' ? 'inline-block' : 'none');
    DisBoton('btnResponsive2PA').css('display', f.disposicion === 'R' ? 'inline-block' : 'none');
    DisPintarArbol();
    DisplayDisenar();
    DisplayPropForm(0);
    OpenDivProps(true);
}

function DisCerrarFormulario() {
    DisForm.actual = null; DisForm.sel = -1;
    DisMarcarTocado(false);
    $.each(DisBotonesForm.concat(['btnConvertResponsive', 'btnPA2Responsive', 'btnResponsive2PA']), function (i, id) { DisBoton(id).css('display', 'none'); });
    $('#DisTitulo').text('Seleccione un formulario o cree uno nuevo.');
    $('#DivDisenar, #DivXML').hide();
    OpenDivProps(false);
}

// ---- Diseño ----
function DisplayDisenar() { if (DisForm.actual) { DisVista('DivDisenar'); DisPintarDiseno(); } }
function DisVistaPrevia(c) {
    if (c.tipo === 3) return $('<div class="checkbox" style="margin:0">').append($('<label>').text(' ' + (c.titulo || c.nombre)).prepend('<input type="checkbox" disabled="disabled" />'));
    var ctl = c.tipo === 2 ? $('<textarea rows="3" class="form-control input-sm" disabled="disabled">') : $('<input type="text" class="form-control input-sm" disabled="disabled">');
    return $('<div>').append($('<label>').text(c.titulo || c.nombre), ctl);
}

function DisPintarDiseno() {
    var f = DisForm.actual, lienzo = $('#DisLienzo').empty(), pa = f.disposicion === 'PA', alto = 400, ancho = 800;
    lienzo.toggleClass('DisPA', pa);
    if (f.campos.length === 0) lienzo.append($('<p class="text-muted" style="padding:8px">').text('El formulario no tiene campos. Añádalos desde el panel de propiedades.'));
    $.each(f.campos, function (i, c) {
        var caja = $('<div class="DisCampo">').toggleClass('DisSel', i === DisForm.sel).append(DisVistaPrevia(c));
        caja.on('click', function () { DisplayPropForm(i + 1); });
        if (pa) {
            caja.css({ left: c.x + 'px', top: c.y + 'px', width: (c.ancho || 200) + 'px' });
            alto = Math.max(alto, c.y + 160); ancho = Math.max(ancho, c.x + (c.ancho || 200) + 200);
            if ($.fn.draggable) caja.draggable({
                containment: 'parent',
                stop: function (e, ui) {
                    c.x = Math.max(0, Math.round(ui.position.left));
                    c.y = Math.max(0, Math.round(ui.position.top));
                    DisMarcarTocado(true);
                    DisplayPropForm(i + 1);
                }
            });
        } else {
            var orden = $('<span class="DisOrden btn-group btn-group-xs" style="z-index:1">');
            if (i > 0) orden.append($('<button type="button" class="btn btn-default" title="Subir">&#9650;</button>').on('click', function (e) { e.stopPropagation(); DisMoverCampo(i, -1); }));
            if (i < f.campos.length - 1) orden.append($('<button type="button" class="btn btn-default" title="Bajar">&#9660;</button>').on('click', function (e) { e.stopPropagation(); DisMoverCampo(i, 1); }));
            caja.prepend(orden);
        }
        lienzo.append(caja);
    });
    // En posiciones absolutas el lienzo deja sitio para arrastrar más abajo y a la derecha.
    lienzo.css({ height: pa ? alto + 'px' : '', minWidth: pa ? ancho + 'px' : '' });
}

function DisMoverCampo(i, paso) {
    var campos = DisForm.actual.campos;
    campos.splice(i + paso, 0, campos.splice(i, 1)[0]);
    DisMarcarTocado(true);
    DisPintarDiseno();
    DisplayPropForm(i + paso + 1);
}

// ---- Propiedades: DisplayPropForm(0) = el formulario; DisplayPropForm(n) = el campo n-1 ----
function DisplayPropForm(n) {
    var f = DisForm.actual;
    if (!f) return;
    n = parseInt(n, 10) || 0;
    DisForm.sel = n > 0 && n <= f.campos.length ? n - 1 : -1;
    $('#DisLienzo .DisCampo').each(function (i) { $(this).toggleClass('DisSel', i === DisForm.sel); });
    $('#DisBtnBorrarCampo').prop('disabled', DisForm.sel < 0);
    $('#DisPropFormulario').toggle(DisForm.sel < 0);
    $('#DisPropCampo').toggle(DisForm.sel >= 0);
    if (DisForm.sel < 0) { $('#DisFrmNombre').val(f.nombre); $('#DisFrmTitulo').val(f.titulo || ''); $('#DisFrmDisposicion').val(f.disposicion); return; }
    var c = f.campos[DisForm.sel];
    $('#DisPropCampo [data-campo]').each(function () { var v = c[$(this).data('campo')]; $(this).val(v === undefined || v === null ? '' : String(v)); });
    $('#DisCmpPosicion').toggle(f.disposicion === 'PA');
}

function OpenDivProps(abrir) { $('#DivPropiedades').toggle(!!abrir && !!DisForm.actual); }
// Cambios en el panel: se copian al formulario o al campo seleccionado.
function DisCambioPropiedad() {
    var f = DisForm.actual, el = $(this), v = el.val();
    if (!f) return;
    if (el.data('prop')) {
        var prop = el.data('prop');
        if (prop === 'disposicion' && v === 'PA' && f.disposicion !== 'PA') {
            $.each(f.campos, function (i, c) { if (!c.x && !c.y) { c.x = 10; c.y = 10 + i * 60; } if (!c.ancho) c.ancho = 200; });
        }
        f[prop] = v;
        if (prop === 'titulo') $('#DisTitulo').text(f.nombre + (v ? ' — ' + v : ''));
    } else if (el.data('campo') && DisForm.sel >= 0) {
        var c = f.campos[DisForm.sel], campo = el.data('campo');
        if (campo === 'nombre' && c.columna === c.nombre) { c.columna = v; $('#DisCmpColumna').val(v); }
        c[campo] = (campo === 'tipo' || campo === 'x' || campo === 'y' || campo === 'ancho') ? (parseInt(v, 10) || 0) : v;
    } else return;
    DisMarcarTocado(true);
    DisPintarDiseno();
}

function DisTablaDefecto() { return 'Frm_' + DisForm.actual.nombre.replace(/[^A-Za-z0-9]/g, '_'); }
function DisNuevoCampo(tipo) {
    var f = DisForm.actual;
    if (!f) return;
    var n = f.campos.length + 1, y = 10;
    var existe = function (nb) { return $.grep(f.campos, function (c) { return String(c.nombre).toLowerCase() === nb.toLowerCase(); }).length > 0; };
    while (existe('campo' + n)) n++;
    $.each(f.campos, function (i, c) { y = Math.max(y, c.y + 60); });
    f.campos.push({ nombre: 'campo' + n, titulo: (tipo === 3 ? 'Casilla ' : 'Campo ') + n, tipo: tipo, tabla: DisTablaDefecto(), columna: 'campo' + n, x: 10, y: f.disposicion === 'PA' ? y : 0, ancho: 200 });
    DisMarcarTocado(true);
    DisplayDisenar();
    DisplayPropForm(f.campos.length);
    OpenDivProps(true);
}

function DisBorrarCampo() {
    var f = DisForm.actual;
    if (!f || DisForm.sel < 0 || !confirm('¿Borrar el campo «' + f.campos[DisForm.sel].nombre + '»?')) return;
    f.campos.splice(DisForm.sel, 1);
    DisMarcarTocado(true);
    DisPintarDiseno();
    DisplayPropForm(0);
}

// Nombre de campo, tabla y columna: identificadores sencillos (como exige el servidor); nombres sin repetir.
function DisValidar(f) {
    var ident = /^[A-Za-z_][A-Za-z0-9_]*$/, vistos = {}, error = '';
    $.each(f.campos, function (i, c) {
        var nb = String(c.nombre || '');
        if (!ident.test(nb)) error = 'El nombre de campo «' + nb + '» no es válido (letras, números y _; sin empezar por número).';
        else if (vistos[nb.toLowerCase()]) error = 'El nombre de campo «' + nb + '» está repetido.';
        else if (!ident.test(c.tabla || '') || !ident.test(c.columna || '')) error = 'La tabla o la columna del campo «' + nb + '» no es válida (letras, números y _).';
        vistos[nb.toLowerCase()] = true;
        if (error) { DisplayDisenar(); DisplayPropForm(i + 1); return false; }
    });
    return error;
}

function DisGuardar() {
    var f = DisForm.actual, error = f ? DisValidar(f) : 'No hay ningún formulario abierto.';
    if (error) { alert(error); return; }
    DisLlamar('guardar', { formulario: f }, function (r) {
        if (!DisSinError(r)) return;
        DisMarcarTocado(false);
        CargarArbol(DisForm.texto);
        alert('Formulario guardado.');
    });
}

// ---- Lista, XML ----
function DisplayLista() {
    $(function () {
        DisVista('DivLista');
        DisLlamar('lista', { texto: '' }, function (lista) { DisPintarLista(Array.isArray(lista) ? lista : []); });
    });
}

function DisPintarLista(lista) {
    var tb = $('#DisTablaLista tbody').empty();
    if (lista.length === 0) tb.append($('<tr><td colspan="2" class="text-muted">No hay formularios.</td></tr>'));
    $.each(lista, function (i, f) {
        var tr = $('<tr>').append($('<td>').text(f.nombre), $('<td>').text(f.titulo || '')).data('nombre', f.nombre);
        if (DisForm.actual && DisForm.actual.nombre === f.nombre) tr.addClass('info');
        tb.append(tr);
    });
}

function ShowXMLCode() {
    if (!DisForm.actual) return;
    if (DisForm.tocado) alert('El XML que se muestra es el guardado: no incluye los cambios sin guardar.');
    DisLlamar('xml', { nombre: DisForm.actual.nombre }, function (xml) { $('#DisTextoXML').val(xml || ''); DisVista('DivXML'); });
}

function ActualizarXML() {
    if (!DisForm.actual) return;
    if (!$('#DivXML').is(':visible')) { ShowXMLCode(); return; }
    var xml = $('#DisTextoXML').val();
    if (!DisRecortar(xml)) { alert('El XML está vacío.'); return; }
    if (!confirm('¿Actualizar el formulario con este XML? Se perderán los cambios sin guardar.')) return;
    DisLlamar('actualizarxml', { xml: xml }, function (r) {
        if (!DisSinError(r)) return;
        alert('Esquema XML actualizado.');
        CargarArbol(DisForm.texto);
        DisAbrir(DisForm.actual.nombre, true);
    });
}

// ---- Nuevo, copiar, borrar, refrescar, convertir ----
function DisNombreValido(nb) {
    var error = !nb ? 'Escriba el nombre del formulario.' : /^[^\s<>"'&\/\\?#%]+$/.test(nb) ? '' : 'El nombre no puede tener espacios ni los caracteres < > " \' & / \\ ? # %.';
    if (error) alert(error);
    return !error;
}

function ShowNewFormDialog(mostrar) {
    $(function () {
        if (mostrar && !DisPuedeDescartar()) return;
        if (mostrar) $('#DisNuevoNombre, #DisNuevoTitulo').val('');
        DisDialogo('DisDlgNuevo', mostrar !== false);
    });
}

function DisCrearFormulario() {
    var nb = DisRecortar($('#DisNuevoNombre').val()).toLowerCase(), titulo = DisRecortar($('#DisNuevoTitulo').val());
    if (!DisNombreValido(nb)) return;
    DisLlamar('cargar', { nombre: nb }, function (existe) {
        if (existe) { alert('Ya existe un formulario con el nombre «' + nb + '».'); return; }
        var f = { nombre: nb, titulo: titulo || nb, disposicion: 'R', campos: [] };
        DisLlamar('guardar', { formulario: f }, function (r) {
            if (!DisSinError(r)) return;
            DisDialogo('DisDlgNuevo', false);
            DisMostrarFormulario(f);
            CargarArbol(DisForm.texto);
        });
    });
}

function ShowCopyForm() {
    if (!DisForm.actual) return;
    $('#DisCopiaOrigen').text(DisForm.actual.nombre);
    $('#DisCopiaNuevo').val(DisForm.actual.nombre + '.copia');
    DisDialogo('DisDlgCopiar', true);
}

function DisCopiar() {
    var nuevo = DisRecortar($('#DisCopiaNuevo').val()).toLowerCase();
    if (!DisForm.actual || !DisNombreValido(nuevo)) return;
    if (DisForm.tocado && !confirm('Se copiará la versión guardada; los cambios sin guardar no se incluyen. ¿Continuar?')) return;
    DisLlamar('copiar', { nombre: DisForm.actual.nombre, nuevo: nuevo }, function (r) {
        if (!DisSinError(r)) return;
        DisDialogo('DisDlgCopiar', false);
        CargarArbol(DisForm.texto);
        DisAbrir(nuevo, true);
    });
}

function DeleteForm() {
    var f = DisForm.actual;
    if (!f || !confirm('¿Borrar el formulario «' + f.nombre + '»? Esta acción no se puede deshacer.')) return;
    DisLlamar('borrar', { nombre: f.nombre }, function (r) {
        if (!DisSinError(r)) return;
        DisCerrarFormulario();
        CargarArbol(DisForm.texto);
        if ($('#DivLista').is(':visible')) DisplayLista();
    });
}

function Refresh() {
    if (DisForm.actual && (!DisForm.tocado || confirm('Al refrescar los cambios que no ha guardado se perderán. ¿Continuar?'))) DisAbrir(DisForm.actual.nombre, true);
}

function btnConvertResponsiveF(texto, modo) {
    var f = DisForm.actual, aviso = DisForm.tocado ? '\nSe convierte la versión guardada: los cambios sin guardar se perderán.' : '';
    if (!f) return;
    if (!confirm((texto || 'Convertir el formulario') + ': «' + f.nombre + '». ¿Continuar?' + aviso)) return;
    DisLlamar('convertir', { nombre: f.nombre, modo: modo }, function (r) { if (DisSinError(r)) DisAbrir(f.nombre, true); });
}

// ---- Eventos de la página y llamadas del servidor llegadas antes que este script ----
$(function () {
    $('#DisListaArbol').on('click', 'li', function () { var nb = $(this).data('nombre'); if (nb) DisAbrir(nb); });
    $('#DisTablaLista').on('click', 'tbody tr', function () { var nb = $(this).data('nombre'); if (nb) DisAbrir(nb); });
    $('#DivPropiedades').on('input change', '[data-prop], [data-campo]', DisCambioPropiedad);
    var espera = null;
    $('#DisTextoBuscar').on('input', function () {
        clearTimeout(espera);
        var t = DisRecortar($(this).val());
        espera = setTimeout(function () { CargarArbol(t); }, 300);
    });
    // Intro en un campo de texto no envía form1 (la página tiene botones de servidor).
    $('#DisZona, #DisDlgNuevo, #DisDlgCopiar').on('keydown', 'input', function (e) {
        if (e.which === 13) { e.preventDefault(); $(this).closest('.modal').find('.DisAceptar').trigger('click'); }
    });
    $(window).on('beforeunload', function () { if (DisForm.tocado) return 'Hay cambios sin guardar.'; });
});

(function () {
    var p = window.DisFormPendientes || [];
    window.DisFormPendientes = [];
    for (var i = 0; i < p.length; i++) window[p[i][0]].apply(window, p[i][1]);
})();
