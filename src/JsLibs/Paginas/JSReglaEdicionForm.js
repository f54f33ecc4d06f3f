// Rule editor (WFReglaEdicionForm.aspx): the functions its markup and its server code call.
// INFO_TOCADO holds "1" while there are unsaved changes; INFO_TABVISIBLE keeps the open tab.

// Back to the rule list; with unsaved changes it asks first.
function iftocado(mensaje) {
    var tocado = document.getElementById('INFO_TOCADO');
    if (tocado && tocado.value !== '' && !confirm(mensaje)) return false;
    location.href = './WFReglasForm.aspx';
    return false;
}

// Asks, then presses the (hidden) server button with that id. The arguments are in the order the
// server writes them: question, title, accept text, cancel text, type, button id, reserved.
function confirmAndGoXId(pregunta, titulo, aceptar, cancelar, tipo, id, reservado) {
    if (!confirm(pregunta)) return false;
    var boton = document.getElementById(id);
    if (boton) boton.click();
    return false;
}

// A button's container presses its hidden server button (not again for the click that button
// itself sends up through the container).
function PulsarBoton(id, evento) {
    var boton = document.getElementById(id);
    if (!boton || (evento && evento.target === boton)) return;
    boton.click();
}

// Tabs: "Regla" shows the applications, "Condiciones" the conditions (its tab is hidden for a
// rule not yet saved).
function MostrarPestania(nombre) {
    if (nombre !== 'Condiciones' || $('#LiCondiciones').css('display') === 'none') nombre = 'Regla';
    var condiciones = nombre === 'Condiciones';
    $('#INFO_TABVISIBLE').val(nombre);
    $('#LiRegla').toggleClass('active', !condiciones);
    $('#LiCondiciones').toggleClass('active', condiciones);
    $('#TdAplicaciones').toggle(!condiciones);
    $('#DivCondiciones').toggle(condiciones);
    return false;
}

$(function () {
    MostrarPestania($('#INFO_TABVISIBLE').val());
    // Any edit of the rule or its conditions marks unsaved changes (switching version does not).
    $(document).on('change', '#DivFormularioRegla :input, #DivCondiciones :input:not(#DivControlVersiones_DDVersion)', function () {
        $('#INFO_TOCADO').val('1');
    });
    // The panel's partial postbacks redraw the tabs: the open one is shown again.
    if (window.Sys && Sys.WebForms && Sys.WebForms.PageRequestManager) {
        Sys.WebForms.PageRequestManager.getInstance().add_endRequest(function () {
            MostrarPestania($('#INFO_TABVISIBLE').val());
        });
    }
});
