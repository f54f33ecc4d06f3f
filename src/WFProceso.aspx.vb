' Declares the server-side members of an ASP.NET page that holds session state and carries
' per-request data about an agenda item, a process type, a current phase and a selected response,
' plus typed references to the page's HTML and server controls. ASP.NET builds a new page object
' for each request, so the fields here hold values only for that request. Controls declared
' WithEvents can have their events bound through Handles clauses. Implementing
' IRequiresSessionState gives the page read and write access to Session during the request.
Imports _Comunes.Datos
Imports _Comunes
Imports _Apunte
Imports _Comunes.utilidades_visualizacion
Imports System.Web.UI.HtmlControls
Imports _Comunes.Cadena

Partial Public Class WFProceso
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "DECLARACION DE ELEMENTOS PAGINA WEB"

    'Datos Proceso
    ''' <summary>
    ''' These fields live for one request only: ASP.NET creates a new page object for every request,
    ''' so nothing set here survives a postback unless it is stored elsewhere. Strings start as
    ''' Nothing, Booleans as False and an enum field as its zero value.
    ''' </summary>
    Protected pParamIdAgenda As String
    ''' <summary>
    ''' Typed as an enum, so it holds one of the eCatalogAgenda members and is not a raw string like
    ''' the two fields around it.
    ''' </summary>
    Protected pParamTipoAgenda As eCatalogAgenda
    Protected pParamTipoProceso As String

    'cambiar esta propiedad progamativamente en funcion de la seleccion o no del profile de usuario
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario

    Protected pFaseAct As cCatalogProcesoFase

#Region "BARRA DE ESTADO"


#End Region

#Region "ATRIBUTOS DE INTERFAZ DE USUARIO SELECCION DE EMPLEADOS"

#End Region

#Region "ATRIBUTOS DE INTERFAZ GRAFICA SOBRE EL FORMULARIO"

    'Elementos adicionales del formulario 

    Protected pDynamicTabButtons As New Microsoft.VisualBasic.Collection


#End Region

    Protected pAuxBifSel As cCatalogProcesoRespuesta

#End Region

#Region "INICIO"

#Region "Schedule Req (Codigo necesario para MultiTab)"

#End Region

#End Region

#Region "CONTROL INTERFAZ DE USUARIO"

#Region "CONTROL DE BUTTON TABS"


#End Region


#End Region

    Private _tabButtonDelegar As cDynTabbuttonAccion
    ''' <summary>
    ''' Counts from 0 on each request, because the field belongs to the page instance.
    ''' </summary>
    Private _contadorDeParticipantes As Integer
    ''' <summary>
    ''' Unlike every other field here, this one is Shared. It lives once per application domain, so
    ''' a value written during one request stays for later requests and is seen by requests running
    ''' at the same time.
    ''' </summary>
    Private Shared _soloContar As Object

#Region "CONTROLES"

    Protected WithEvents MiXUACOMPATIBLE As Global.System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyStylesheet As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyFavicon As Global.System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents errnoscript As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DynamicStyles As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ScriptsCabecera As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents modalista As Global.System.Web.UI.HtmlControls.HtmlAnchor
    ''' <summary>
    ''' ASP.NET allows only one ScriptManager on a page. It must exist before any AJAX control on
    ''' the page can render.
    ''' </summary>
    Protected WithEvents MyScriptManager As Global.System.Web.UI.ScriptManager
    ''' <summary>
    ''' A hidden input's Value is posted back with the form, so it keeps state across postbacks that
    ''' the page fields lose.
    ''' </summary>
    Protected WithEvents Hidden_IndicativoModal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivCapaOpaca As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaModal As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaRecarga As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaMensaje_ImgCerrar As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents DivCapaMensaje_TDMensaje As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents DivCapaMensaje As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WUCResponderActividad As Global.WUCResponder
    Protected WithEvents DivResponder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WUCFirmaDocumentos As Global.WUCFirma
    Protected WithEvents DivFirma As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BarraPrincipal As Global.WUCCabeceraPrincipal3
    Protected WithEvents DivCabecera1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btn_bifurcaciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents menu_proceso_secciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents bloque_proceso_secciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents terceraBarra As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents menu_proceso_bifurcaciones As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Checked is read from the posted form. A browser does not send an unchecked box, so Checked
    ''' comes back False in that case.
    ''' </summary>
    Protected WithEvents menu_proceso_bifurcaciones_onoffswitch As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents PWProceso_chincheta As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents esconder As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cuartaBarra As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivToolBar As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents menu_proceso_secciones_left As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents INFOProgress As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TDTreeView As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents SpanSimboloExpand As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TDBarraExpandir As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtDatosActiv_Fecha As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Value holds exactly the text typed into the box and posted back, as a string with no
    ''' parsing.
    ''' </summary>
    Protected WithEvents TFecha As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents THoraHM As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents THoraHMCONT As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents THoraHMDD As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents THoraHMDDTtipTZ As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDatosActiv_DuracionEstimada As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TDurEstimadaHM As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents TDurEstimadaHMCONT As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TDurEstimadaHMDD As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDatosActiv_DuracionEstimadaBQ As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDatosActiv_Estado As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SelDatosActiv_Estado As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents SelDatosActiv_EstadoCONT As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SelDatosActiv_EstadoDD As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SelDatosActiv_EstadoCOL As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TInfoFase As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LFactNew As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LFactAct As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LFactUAcc As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDatosActiv_Proyecto As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Although its name suggests a list, this is a hidden input, so its selection travels as a
    ''' plain string in Value.
    ''' </summary>
    Protected WithEvents DropDownListProyecto As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' A hidden input paired with the visible TxtListCliente box below it. Its Value posts back
    ''' separately from the text typed into that box.
    ''' </summary>
    Protected WithEvents TxtListClienteAux As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TxtListCliente As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents Script_ListCliente As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtDatosActiv_Asunto As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TAsunto As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents WFProceso_DivDatosActividad As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents WFProceso_DivDatosActividad_IconContainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TDVistaProcFases As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' PostedFile is Nothing when the request carries no file for this input.
    ''' </summary>
    Protected WithEvents FileUploadArchivo As Global.System.Web.UI.HtmlControls.HtmlInputFile
    ''' <summary>
    ''' HasFile is False when no file was chosen or the chosen file is empty, so check it before
    ''' reading the file's bytes.
    ''' </summary>
    Protected WithEvents FileUploadArchivoOld As Global.System.Web.UI.WebControls.FileUpload
    ''' <summary>
    ''' A WebControls.Button submits the form and raises Click on the server during the postback,
    ''' after the controls have loaded their posted values.
    ''' </summary>
    Protected WithEvents ButtonAgregarFichero As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ButtonDFichero As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' ASP.NET allows only one server-side form on a page. Every postback control above has to sit
    ''' inside it to send its values.
    ''' </summary>
    Protected WithEvents MyForm As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents content As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyBody As Global.System.Web.UI.HtmlControls.HtmlGenericControl

#End Region

End Class
