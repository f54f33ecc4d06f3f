#Region "Imports"

Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls


#End Region
#Region "Partial Class WFProceso"

Partial Public Class WFProceso
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState



    'SETM--------
    'FSTM------------


#Region "Declaraciones"

    ''' <summary>
    ''' A new page object is built for every request, so this helper and every field below start
    ''' fresh on each postback. Anything that must survive between requests has to be stored
    ''' elsewhere.
    ''' </summary>
    Protected pAux As cWFProcesoAux_ = New cWFProcesoAux_
    Protected pTituloPagina_ As String = String.Empty
    Protected pApp As String = String.Empty
    ''' <summary>
    ''' Both stay Nothing until assigned during the request, so any use must check for Nothing
    ''' first.
    ''' </summary>
    Private pControlFormulario As cControlFormulario = Nothing
    Private pMacro As cMacroAgenda = Nothing

#End Region

    ''' <summary>
    ''' Defaults to True, so the page is treated as opened in its own window until code sets this to
    ''' False.
    ''' </summary>
    Private pAbiertoEnNuevaVentana As Boolean = True

    'Para recordar si hay que guardar la fase en evento cambiar fase al procesar macros
    Protected pIndicador_AvanzarFaseSinGuardarDatos_YaGuardadosAntes As Boolean = False


    ''' <summary>
    ''' These buttons are created with New when the page object is built, so they exist even before
    ''' being placed on the page. Because they are WithEvents, any Handles clause follows whatever
    ''' instance is assigned to the field.
    ''' </summary>
    Protected WithEvents BotonBifurcacionAsumir As New HtmlControls.HtmlInputButton
    Protected WithEvents BotonBifurcacionDelegar As New System.Web.UI.WebControls.Button()
    Protected WithEvents BotonBifurcacionAniadirDelegado As New System.Web.UI.WebControls.Button()
    Protected WithEvents BotonBifurcacionAsumir_Bottom As New HtmlControls.HtmlInputButton
    Protected WithEvents BotonBifurcacionDelegar_Bottom As New System.Web.UI.WebControls.Button()
    Protected WithEvents BotonBifurcacionAniadirDelegado_Bottom As New System.Web.UI.WebControls.Button()

    Protected WithEvents pComboBifurcaciones As New System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents pBotonBifurcacionUnica As New Button
    Protected WithEvents pBotonAceptarBifurcacion As New Button
    ''' <summary>
    ''' Empty means no branches are listed here.
    ''' </summary>
    Protected pBifurcacionesSinValidacion As String = String.Empty



    'Esta declaracion solo se ha puesto para evitar problemas de compilacion, ya que asi funciona cuando 
    'se carga el objeto en tiempo de ejecucion mediante el Control de Usuario. inicialmente estaba comentada por
    'problemas de compilacion en VS 2010
    Protected WithEvents WUCResponderajx As HtmlInputHidden = Nothing



#Region "Modificaciones para crear la botonera del panel lateral"
    ''' <summary>
    ''' Each list is a detached ul element. It renders only after it is added to a parent's Controls
    ''' collection, and it stays empty until items are added.
    ''' </summary>
    Protected pContenedorBifurcacionesLateral As HtmlGenericControl = New HtmlGenericControl("ul")
    Protected pContenedorAsumirDelegarLateral As HtmlGenericControl = New HtmlGenericControl("ul")
    Protected pContenedorAccionesProcesoLateral As HtmlGenericControl = New HtmlGenericControl("ul")
    Protected pContenedorAccionesRespuestaLateral As HtmlGenericControl = New HtmlGenericControl("ul")
    Protected pContenedorAccionesParticipantesLateral As HtmlGenericControl = New HtmlGenericControl("ul")

    'SETM------------
    Protected pContenedorAccionesDocumentoLateral As HtmlGenericControl = New HtmlGenericControl("ul")
    Protected NoSeusa As String = String.Empty
#End Region

    'Para los diferentes posibles modos de visualización de los Botones de bifuraciones

    Protected p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones As Boolean = False
    ''' <summary>
    ''' Like the top bar's flag, this starts False on every request and should be set only when a
    ''' visible control is added to the bottom bar.
    ''' </summary>
    Protected p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom As Boolean = False
    ''' <summary>
    ''' Same rule for the side panel bar.
    ''' </summary>
    Protected p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left As Boolean = False    'worflow


End Class

#End Region
