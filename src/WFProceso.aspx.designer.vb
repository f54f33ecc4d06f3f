Partial Public Class WFProceso
    Inherits System.Web.UI.Page

    '''<summary>
    '''Control ButtonDFicheroH.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonDFicheroH As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control TDVistaProcArch_controles.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcArch_controles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcArch_Lista.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcArch_Lista As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcArch.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcArch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TRVistaProcPart_controles.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TRVistaProcPart_controles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TRVistaProcPart_Lista.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TRVistaProcPart_Lista As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcPart.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcPart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcForm_DatosActividad.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcForm_DatosActividad As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivDetalle_Formulario.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivDetalle_Formulario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivDetalle_DibujoFormulario.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivDetalle_DibujoFormulario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control menu_proceso_bifurcaciones_bottom.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents menu_proceso_bifurcaciones_bottom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control cuartaBarra2.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents cuartaBarra2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcForm.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcForm As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcDatos_DatosActividad.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcDatos_DatosActividad As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivDatosDetalle_Formulario.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivDatosDetalle_Formulario As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcDatos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcDatos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivVistaProcResp_controles.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivVistaProcResp_controles As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivVistaProcResp_respuestas.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivVistaProcResp_respuestas As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDVistaProcResp.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcResp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control INFO_CARGADO_TDVistaProcSeg.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_CARGADO_TDVistaProcSeg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_URL_TDVistaProcSeg.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_URL_TDVistaProcSeg As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control TDVistaProcSeg.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDVistaProcSeg As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TDIframe.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TDIframe As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control WFProceso_Tr.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFProceso_Tr As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control WFProceso_DivDetalle.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFProceso_DivDetalle As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Control HiddenProFormMemoriaEstado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenProFormMemoriaEstado As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control HiddenVistaProcMemoriaEstado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenVistaProcMemoriaEstado As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control DivDetalle_BifurcacionControlesOcultos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivDetalle_BifurcacionControlesOcultos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control FileUploadGenerico.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents FileUploadGenerico As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''Control FileUploadGenericoIDCampo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents FileUploadGenericoIDCampo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control FileUploadGenericoButton.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents FileUploadGenericoButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control INFO_ScreenWidth.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_ScreenWidth As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_ScreenHeight.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_ScreenHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_WindowHight.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_WindowHight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_WindowWidth.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_WindowWidth As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_DivDatosActividad_Visible.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_DivDatosActividad_Visible As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_DivToolBar_Visible.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_DivToolBar_Visible As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_Posicion_PieFormularioFlotante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_Posicion_PieFormularioFlotante As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control ButtonResultadoSelectorEmpleadosDelegar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonResultadoSelectorEmpleadosDelegar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control ButtonResultadoSelectorEmpleadosAniadirDelegado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonResultadoSelectorEmpleadosAniadirDelegado As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control ButtonResultadoRollEmpleadoSeleccionable.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonResultadoRollEmpleadoSeleccionable As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control ButtonResultadoAniadirParticipante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonResultadoAniadirParticipante As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control TabButtonGuardar_pButton.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabButtonGuardar_pButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control INFO_BIFURCACION_ID.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_BIFURCACION_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_BIFURCACION_NOMBREFORM.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_BIFURCACION_NOMBREFORM As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_BIFURCACION_READONLY.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_BIFURCACION_READONLY As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_FormHeight.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_FormHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_FormWidth.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_FormWidth As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_Tocado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_Tocado As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Control INFO_position_scroll_info.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_position_scroll_info As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Control HiddenCurrentValueFormXPage.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenCurrentValueFormXPage As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_ESTADO_TREEVIEW.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_ESTADO_TREEVIEW As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control WUCResponderActividad_Respuesta.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WUCResponderActividad_Respuesta As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control HiddenDIV_FormularioOculto.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents HiddenDIV_FormularioOculto As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivZonaControlesOcultos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivZonaControlesOcultos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control WFProceso_ImageButtonCabecera_Guardar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFProceso_ImageButtonCabecera_Guardar As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control WFProceso_ImageButtonCabecera_Cancelar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFProceso_ImageButtonCabecera_Cancelar As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Control Div_Elementos_Cambiantes.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Div_Elementos_Cambiantes As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TRDetalle_PieFormulario.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TRDetalle_PieFormulario As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control DivDetalle_PieFormularioFlotante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivDetalle_PieFormularioFlotante As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlesDinamicos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlesDinamicos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MdlActMdContent.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MdlActMdContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TitleNuevoComoParticipante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TitleNuevoComoParticipante As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TxtNuevoComoParticipante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TxtNuevoComoParticipante As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Control Group_NuevoComoParticipante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Group_NuevoComoParticipante As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ScrNuevoComoParticipante.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ScrNuevoComoParticipante As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MdlActMdContentPart.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MdlActMdContentPart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MdlActMdNewA_Tit.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MdlActMdNewA_Tit As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MdlActMdNewA_Body.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MdlActMdNewA_Body As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MdlActMdContentNewA.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MdlActMdContentNewA As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TabMenuButtonSiguienteDD.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabMenuButtonSiguienteDD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TabMenuButtonSiguiente.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TabMenuButtonSiguiente As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
