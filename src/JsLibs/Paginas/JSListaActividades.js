// Activity list (WFListaActividades.aspx): the functions its server code and its table call.

// Fits the iframe that holds this page (its id is in HiddenNombreIFRameContenedorDeEstaPagina) to the page's height.
function RedimensionaPaginaPadre() {
    var idMarco = $('#HiddenNombreIFRameContenedorDeEstaPagina').val();
    if (!idMarco || window.parent === window) return;
    var marco = window.parent.document.getElementById(idMarco);
    if (marco) marco.style.height = (document.body.scrollHeight + 20) + 'px';
}

// Shows the waiting layer while the page posts back.
function PantallaEnEspera(texto) {
    $('#DivCapaRecarga').show();
}

// Keeps the checked rows in HiddenLISTAACTIVTABLE_SELECCIONADOS as "[CHKSELECTEDROW_12][CHKSELECTEDROW_30]".
function ActualizarSeleccionados() {
    var seleccionados = '';
    $('input[id^=CHKSELECTEDROW_]:checked').each(function () { seleccionados += '[' + this.id + ']'; });
    $('#HiddenLISTAACTIVTABLE_SELECCIONADOS').val(seleccionados);
}

// Checks (true) or unchecks (false) every row.
function ModificaSeleccion(marcar) {
    $('input[id^=CHKSELECTEDROW_]').prop('checked', marcar);
    ActualizarSeleccionados();
}

// A row's follow-up mark icon: the item and its current mark (0/1) go to the server, which toggles it.
function CambiarMarca(id, opcion) {
    $('#HiddenFieldId').val(id);
    $('#HiddenFieldOpcion').val(opcion);
    PantallaEnEspera('');
    $('#ButtonMarca').click();
}

// A row's read icon: the item and its current read flag (0/1) go to the server, which toggles it.
function CambiarVisto(id, opcion) {
    $('#HiddenFieldId').val(id);
    $('#HiddenFieldOpcion').val(opcion);
    PantallaEnEspera('');
    $('#ButtonVisto').click();
}
