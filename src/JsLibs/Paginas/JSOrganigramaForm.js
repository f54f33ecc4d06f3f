// Org chart page (WFOrganigramaForm.aspx): its tree column (JSArbolLateral.js) with the server's
// icon functions f_organigramaform_get_icono_back / _go.
ArbolLateral_Caja = 'DivArbolOrganigrama';
ArbolLateral_Iconos = ['f_organigramaform_get_icono_back', 'f_organigramaform_get_icono_go'];
