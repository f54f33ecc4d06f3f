// The print / preview view of one or more items (WFProcesoPrint.aspx): its sections open and
// close on a click of their heading, and the reply box shows under the answers' heading.

// Set while the print button prints, so that the click does not also fold its section.
var WFProcesoPrintOmitir1 = false;

function StopEvent(evento) {
    evento = evento || window.event;
    if (!evento) return;
    if (evento.stopPropagation) evento.stopPropagation();
    evento.cancelBubble = true;
}

// On load: a section heading with nothing under it (PWEmpty) does not open.
function ProcesoPrint_AjustarDeInicio(id) {
    $('.PWEmpty').css('cursor', 'default');
}

// Opens or closes the content row of a section (the row id + "Content").
function ProcesoPrint_OcultarSeccion(id, seccion) {
    if (WFProcesoPrintOmitir1) return;
    var contenido = $('#' + seccion + 'Content');
    var cabecera = $('#' + seccion + 'Head');
    var abrir = contenido.css('display') === 'none';
    contenido.css('display', abrir ? '' : 'none');
    cabecera.toggleClass('PWOpen', abrir).toggleClass('PWClose', !abrir);
}

function ProcesoPrint_DesplegarRespuesta(id) {
    $('#WFProcesoPrintDivRespuesta').show();
    $('#WFProcesoPrintRespuesta').focus();
}

function ProcesoPrint_CancelarRespuesta(id) {
    $('#WFProcesoPrintRespuesta').val('');
    $('#WFProcesoPrintDivRespuesta').hide();
}

// Closes every section (after another window was opened from this one).
function ProcesoPrint_collapse(id) {
    $('[id$=Content]').css('display', 'none');
    $('.PWOpen').removeClass('PWOpen').addClass('PWClose');
}
