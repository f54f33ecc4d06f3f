Option Strict On
Option Explicit On


'''<summary>
'''Clase WFReglaEdicionForm.
'''</summary>
'''<remarks>
'''Clase generada automáticamente.
'''</remarks>
Partial Public Class WFReglaEdicionForm

    '''<summary>
    '''Control MiXUACOMPATIBLE.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta

    '''<summary>
    '''Control MyFavicon.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control MyStylesheet.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control errnoscript.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents errnoscript As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ScriptsCabecera.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ScriptsCabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MyScriptManager.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyScriptManager As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''Control DivCapaOpaca.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivCapaOpaca As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivCapaModal.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivCapaModal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ImgCapaRecarga.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ImgCapaRecarga As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control DivCapaRecarga.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivCapaRecarga As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control WFReglaEdicionForm_Cabecera.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFReglaEdicionForm_Cabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control WFReglasForm_Id.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents WFReglasForm_Id As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_VolverTxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_VolverTxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_VolverCont.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_VolverCont As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_GuardarTxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_GuardarTxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_Guardar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_Guardar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control Button_NuevaReglaTxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_NuevaReglaTxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_NuevaRegla.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_NuevaRegla As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control Button_NuevaReglaCont.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_NuevaReglaCont As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control LbReglaNombre.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents LbReglaNombre As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaNombre.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaNombre As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Control lbReglaTipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaTipo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lbReglaTipoEjec.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaTipoEjec As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaTipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaTipo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control ReglaTipoEjec.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaTipoEjec As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lbReglaProceso.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaProceso As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaProceso.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaProceso As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lbReglaOrigenDeDatos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaOrigenDeDatos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaOrigenDeDatos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaOrigenDeDatos As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control TipoOrigenDatos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TipoOrigenDatos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lbReglaResultado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaResultado As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaResultado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaResultado As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lbReglaDictamen.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaDictamen As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaDictamen.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaDictamen As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control lbReglaOrden.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaOrden As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaOrden.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaOrden As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Control lbReglaEstado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaEstado As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaEstado.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaEstado As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''Control LiReglatxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents LiReglatxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control LiRegla.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents LiRegla As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control LiCondicionesTxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents LiCondicionesTxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control LiCondiciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents LiCondiciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TdTab.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TdTab As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control DivTablaAplicaciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivTablaAplicaciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TdAplicaciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TdAplicaciones As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control lbReglaDescripcion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbReglaDescripcion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ReglaDescripcion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ReglaDescripcion As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control TdDescripcion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TdDescripcion As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control DivFormularioRegla_Datos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivFormularioRegla_Datos As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control UpdatePanelRegla.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents UpdatePanelRegla As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''Control DivFormularioRegla.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivFormularioRegla As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_Label.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_Label As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_DDVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_DDVersion As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''Control DivControlVersiones_CrearNuevaVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_CrearNuevaVersion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control DivControlVersiones_CopiarYCrearNuevaVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_CopiarYCrearNuevaVersion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control DivControlVersiones_BorrarVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_BorrarVersion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_seleccion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_seleccion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_LabelNombre.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_LabelNombre As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_NombreVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_NombreVersion As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control DivControlVersiones_LabelFdesde.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_LabelFdesde As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_Fdesde.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_Fdesde As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Control DivControlVersiones_Hdesde.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_Hdesde As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''Control DivControlVersiones_HdesdeCont.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_HdesdeCont As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_HdesdeDD.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_HdesdeDD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_LabelFHasta.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_LabelFHasta As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_ActivarVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_ActivarVersion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control DivControlVersiones_DatosVersion2.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_DatosVersion2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones_DatosVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones_DatosVersion As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivControlVersiones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivControlVersiones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control TablaCondiciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents TablaCondiciones As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Control DivTablaCondiciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivTablaCondiciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_AniadirCondicionImg.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_AniadirCondicionImg As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''Control Button_AniadirCondicionTxt.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_AniadirCondicionTxt As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Button_AniadirCondicion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_AniadirCondicion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control Button_AniadirCondicionCont.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Button_AniadirCondicionCont As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Div1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control DivCondiciones.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents DivCondiciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ButtonBorrarVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonBorrarVersion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control ButtonChangeVersion.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents ButtonChangeVersion As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control INFO_VERSIONVISIBLE.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_VERSIONVISIBLE As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_TABVISIBLE.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_TABVISIBLE As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Control INFO_TOCADO.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents INFO_TOCADO As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Control form1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Control content.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents content As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control MyBody.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
