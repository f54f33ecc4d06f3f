// Rule list (WFReglasForm.aspx): the functions its markup and its server code call. A row's
// click opens the rule in WFReglaEdicionForm.aspx.

// Keeps a click from reaching the row, whose click would open the rule (the order input's cell).
function StopEvent(evento) {
    evento = evento || window.event;
    if (!evento) return;
    if (evento.stopPropagation) evento.stopPropagation();
    evento.cancelBubble = true;
}

// The "new rule" button: the editor without an id starts a blank rule.
function NuevaRegla() {
    location.href = './WFReglaEdicionForm.aspx';
}

// The delete / unlink buttons sit in the row as well: their clicks stay in their cell, so that
// cancelling the confirm does not open the rule.
$(function () {
    $('#TBodyReglas input[type=image]').closest('td').on('click', StopEvent);
});
