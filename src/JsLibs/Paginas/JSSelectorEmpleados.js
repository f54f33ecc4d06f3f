// Employee picker (WFSelectorEmpleados.aspx). The page runs inside an iframe that the calling
// page shows in its modal layer (DivCapaModal over DivCapaOpaca).

// A result row was clicked: its id is "TR" followed by the contract id. The server selects that
// employee and accepts it.
function SeleccionarEmpleado(tr) {
    if (!tr || !tr.id || tr.id.indexOf('TR') !== 0) return;
    document.getElementById('HiddenIdSeleccionado').value = tr.id.substring(2);
    PantallaEnEspera('');
    document.getElementById('BotonSeleccionar').click();
}

// Asks before the selected group is deleted; false stops the postback.
function ConfirmarEliminacionDeGrupo(titulo, texto) {
    if (!document.getElementById('HiddenGrupoSeleccionado').value) return true;
    var nombre = document.getElementById('HiddenNombreGrupoSeleccionado').value;
    return confirm(titulo + (nombre ? ' "' + nombre + '"' : '') + '\n' + texto);
}

// Closes the layer of the calling page that holds this page, without a postback.
function CerrarVentanaModal() {
    var marco = window.frameElement;
    if (!marco) {
        window.close();
        return;
    }
    var superior = window.parent.document;
    if (marco.parentNode && marco.parentNode !== superior.body) marco.parentNode.style.display = 'none';
    var opaca = superior.getElementById('DivCapaOpaca');
    if (opaca) opaca.style.display = 'none';
}

// Shown while a postback is on its way.
function PantallaEnEspera(texto) {
    document.body.style.cursor = 'wait';
}

// After accepting (SwichOff = "1") the calling page is told through its hidden button, and the
// layer is closed.
$(function () {
    if (document.getElementById('SwichOff').value !== '1') return;
    var id = document.getElementById('HiddenCampoForzarPostback').value;
    if (id && window.parent !== window) {
        var boton = window.parent.document.getElementById(id);
        if (boton) boton.click();
    }
    CerrarVentanaModal();
});
