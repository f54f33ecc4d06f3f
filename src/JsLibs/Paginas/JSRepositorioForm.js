// Repository page (WFEstructuraForm.aspx): selects a tree node (the server's tree HTML calls
// RepositorioForm_SeleccionarNodo); its tree column (JSArbolLateral.js) with the server's icon
// functions f_repositorioform_get_icono_back / _go. The server may call OcultarArbolSiempre().
ArbolLateral_Caja = 'DivArbol';
ArbolLateral_Iconos = ['f_repositorioform_get_icono_back', 'f_repositorioform_get_icono_go'];

// A tree node was clicked: its key goes into HiddenSelected and the hidden HiddenSelector
// button posts back (Button_Seleccionar_Click loads the node's form).
function RepositorioForm_SeleccionarNodo(clave) {
    var selected = document.getElementById('HiddenSelected');
    var selector = document.getElementById('HiddenSelector');
    if (!selected || !selector) return false;
    selected.value = clave;
    selector.click();
    return false;
}

// Emitted by the server after a selection with CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR: hides the
// tree column whatever its state was (the toggle bar shows it again). Waits for the DOM.
function OcultarArbolSiempre() {
    $(function () {
        $('#INFO_ESTADO_TREEVIEW').val('0');
        ArbolSegunEstado();
    });
}
