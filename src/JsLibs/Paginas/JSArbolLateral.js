// The tree column of the tree pages (repository, org chart): shown or hidden by its toggle bar
// (TDBarraExpandir; INFO_ESTADO_TREEVIEW '0' = hidden), and its scroll position kept across
// postbacks. Each page's script sets ArbolLateral_Caja (the tree's box) and ArbolLateral_Iconos
// (the server's functions that give the bar's icons: tree shown, tree hidden).
var ArbolLateral_Caja = '';
var ArbolLateral_Iconos = [];

function CambiarEstadoArbol() {
    var estado = $('#INFO_ESTADO_TREEVIEW');
    estado.val(estado.val() === '0' ? '1' : '0');
    ArbolSegunEstado();
}

// Without the toggle bar (the server hides it outside the "lateral" layout) the tree always shows.
function ArbolSegunEstado() {
    var barra = $('#TDBarraExpandir');
    var conBarra = barra.length > 0 && barra.css('display') !== 'none';
    var visible = !conBarra || $('#INFO_ESTADO_TREEVIEW').val() !== '0';
    $('#TDTreeView').toggle(visible);
    var icono = window[ArbolLateral_Iconos[visible ? 0 : 1]];
    if (typeof icono === 'function') $('#SpanSimboloExpand').css('background-image', "url('" + icono() + "')");
}

// INFO_TREEVIEW_SCROLL_MODE '1': the tree scrolls in its own box; else the page scrolls. Either
// position goes into INFO_SCROLL_POSITION as it changes and is restored after a postback.
$(function () {
    ArbolSegunEstado();
    var caja = $('#' + ArbolLateral_Caja);
    var propio = $('#INFO_TREEVIEW_SCROLL_MODE').val() === '1' && caja.length > 0;
    var desplazable = propio ? caja : $(window);
    if (propio) caja.css({ 'max-height': Math.max(200, $(window).height() - caja.offset().top - 20) + 'px', 'overflow-y': 'auto' });
    var posicion = parseInt($('#INFO_SCROLL_POSITION').val(), 10);
    if (posicion > 0) desplazable.scrollTop(posicion);
    desplazable.on('scroll', function () { $('#INFO_SCROLL_POSITION').val(desplazable.scrollTop()); });
});
