Option Strict On
Option Explicit On


Partial Public Class WFSelectorEmpleados

    '''<summary>
    '''Control MiXUACOMPATIBLE.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta

    '''<summary>
    '''Control MyFavicon.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control MyStylesheet.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control DynamicStyles.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DynamicStyles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TabButtonAceptar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonAceptar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control TabButtonMiArea.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonMiArea As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control TabButtonBuscar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonBuscar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control TabButtonMisGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonMisGrupos As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control DivCabecera.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivCabecera As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control TabButtonCancelar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonCancelar As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''Control WFSelectorEmpleados_EmpleadoSeleccionado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_EmpleadoSeleccionado As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control CheckBoxExempleados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents CheckBoxExempleados As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control WFSelectorEmpleados_ImgMostrarExEmpleados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_ImgMostrarExEmpleados As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control WFSelectorEmpleados_TxtMostrarExEmpleados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_TxtMostrarExEmpleados As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control WFSelectorEmpleados_SpanExEmpleados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_SpanExEmpleados As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivEmpleadoSeleccion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivEmpleadoSeleccion As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control TreeViewAreas.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TreeViewAreas As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''Control DivTreeViewAreas.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivTreeViewAreas As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ViewTreeViewAreas.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ViewTreeViewAreas As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''Control TxtBuscarPor.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtBuscarPor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TextBoxBuscarDialog.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TextBoxBuscarDialog As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control ImgButtonAceptarBusqueda.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ImgButtonAceptarBusqueda As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control TxtButtonAceptarBusqueda.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtButtonAceptarBusqueda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control BtnBuscar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BtnBuscar As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control HdnButtonAceptarBusqueda.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HdnButtonAceptarBusqueda As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control WFSelectorEmpleados_DivBuscarDialog.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_DivBuscarDialog As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ViewBuscar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ViewBuscar As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''Control TxtGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtGrupos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control GestionGrupos_Lista.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents GestionGrupos_Lista As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ImgButtonEliminarGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ImgButtonEliminarGrupo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control TxtButtonEliminarBusqueda.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtButtonEliminarBusqueda As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control BtnEliminarGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BtnEliminarGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control HdnButtonEliminarGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HdnButtonEliminarGrupo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control HiddenGrupoSeleccionado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenGrupoSeleccionado As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control HiddenNombreGrupoSeleccionado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenNombreGrupoSeleccionado As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control TextoAgregarAGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TextoAgregarAGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DropDownListGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DropDownListGrupos As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''Control ButtonAniadirAlGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonAniadirAlGrupo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control BtnAniadirAlGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BtnAniadirAlGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ButtonSacarDelGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonSacarDelGrupo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control BtnSacarDelGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BtnSacarDelGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control HiddenDropDownListGruposSelected.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenDropDownListGruposSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control DivAgregarSacarDeGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivAgregarSacarDeGrupos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TXTNombreGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TXTNombreGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TextBoxNombreNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TextBoxNombreNuevoGrupo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control ImgNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ImgNuevoGrupo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control TxtButtonNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtButtonNuevoGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control BtnNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BtnNuevoGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control HdnButtonNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HdnButtonNuevoGrupo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control DivNuevoGrupo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivNuevoGrupo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control WFSelectorEmpleados_DivGestionGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFSelectorEmpleados_DivGestionGrupos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ViewGestionDeGrupos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ViewGestionDeGrupos As Global.System.Web.UI.WebControls.View

    '''<summary>
    '''Control MultiViewSelectorEmpleados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MultiViewSelectorEmpleados As Global.System.Web.UI.WebControls.MultiView

    '''<summary>
    '''Control DivListaResultados.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivListaResultados As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control SwichOff.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents SwichOff As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control HiddenCampoForzarPostback.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenCampoForzarPostback As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control BotonSeleccionar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents BotonSeleccionar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control HiddenIdSeleccionado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenIdSeleccionado As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control HiddenElementoVisible.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenElementoVisible As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control MyForm.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Control Mybody.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificación: mover la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Mybody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Propiedad Profile.
    '''</summary>
    '''<remarks>
    '''Propiedad generada automáticamente.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''Propiedad ApplicationInstance.
    '''</summary>
    '''<remarks>
    '''Propiedad generada automáticamente.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
