// Org chart page (WFOrganigramaForm.aspx): shows / hides the area tree column and keeps the
// tree's scroll position across postbacks. The server defines f_organigramaform_get_icono_back
// and f_organigramaform_get_icono_go (the toggle bar's icons).

// The toggle bar (TDBarraExpandir) was clicked: INFO_ESTADO_TREEVIEW '0' = tree hidden.
function CambiarEstadoArbol() {
    var estado = $('#INFO_ESTADO_TREEVIEW');
    estado.val(estado.val() === '0' ? '1' : '0');
    ArbolSegunEstado();
}

// Shows or hides the tree column as INFO_ESTADO_TREEVIEW says. Without the toggle bar (the
// server hides it outside the "lateral" layout) the tree always shows.
function ArbolSegunEstado() {
    var conBarra = $('#TDBarraExpandir').length > 0 && $('#TDBarraExpandir').css('display') !== 'none';
    var visible = !conBarra || $('#INFO_ESTADO_TREEVIEW').val() !== '0';
    $('#TDTreeView').toggle(visible);
    var icono = visible ? window.f_organigramaform_get_icono_back : window.f_organigramaform_get_icono_go;
    if (typeof icono === 'function') $('#SpanSimboloExpand').css('background-image', "url('" + icono() + "')");
}

// INFO_TREEVIEW_SCROLL_MODE '1': the tree scrolls in its own box; else the page scrolls. Either
// position goes into INFO_SCROLL_POSITION as it changes and is restored after a postback.
$(function () {
    ArbolSegunEstado();
    var caja = $('#DivArbolOrganigrama');
    var propio = $('#INFO_TREEVIEW_SCROLL_MODE').val() === '1' && caja.length > 0;
    var desplazable = propio ? caja : $(window);
    if (propio) caja.css({ 'max-height': Math.max(200, $(window).height() - caja.offset().top - 20) + 'px', 'overflow-y': 'auto' });
    var posicion = parseInt($('#INFO_SCROLL_POSITION').val(), 10);
    if (posicion > 0) desplazable.scrollTop(posicion);
    desplazable.on('scroll', function () { $('#INFO_SCROLL_POSITION').val(desplazable.scrollTop()); });
});
