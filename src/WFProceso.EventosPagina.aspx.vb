Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports _Apunte
Imports _Comunes

Imports System
Imports System.Configuration
Imports System.Web.Configuration

Partial Public Class WFProceso
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "HTML Protected Controls"

#End Region

#Region "Propiedades"

    ' usaremos una estructura

#Region "propiedades de ayuda"

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected ReadOnly Property EsNuevo() As Boolean
        Get
            ' An Id of "0" requests a new agenda or process instead of opening an existing one.
            Return pParamIdAgenda = "0"
        End Get
    End Property


    Protected ReadOnly Property EsProceso As Boolean
        Get
            If pAux.pAgenda Is Nothing Then Return False

            Return pAux.pAgenda.Tipo = eCatalogAgenda.Proceso
        End Get
    End Property
    Protected ReadOnly Property Proceso As cProceso
        Get
            ' Nothing for any agenda whose type is not Proceso, including when no agenda is
            ' loaded.
            Return If(Me.EsProceso, pAux.pAgenda.Proceso, Nothing)
        End Get
    End Property
    Public ReadOnly Property Agenda As cAgenda
        Get
            Return pAux.pAgenda
        End Get
    End Property

    Private ReadOnly Property TengoControlDelProceso As Boolean
        Get
            If Proceso Is Nothing Then Return False

            Return Proceso.ControlDelProceso
        End Get
    End Property
    Protected ReadOnly Property SoyElCreador As Boolean
        Get
            ' An agenda with no IdAgenda yet is unsaved and new, so the current user counts as its
            ' creator.
            If cUtilCadena.IsNull(pAux.pAgenda.IdAgenda) Then Return True

            Return (cCom.MiPersonalId = pAux.pAgenda.DNICreador)
        End Get
    End Property
    Protected ReadOnly Property AbiertoDesdeToken As Boolean
        Get
            ' True only when the stored token is non-empty and equals the session token.
            Return Not cUtilCadena.IsNull(pAux.AuxClaveToken) And pAux.AuxClaveToken = cCom.MiToken

        End Get
    End Property

    Public ReadOnly Property CabeceraAgenda_Requiere_Indicar_Horas As Boolean
        Get
            ' A type value of -1 also requires hours.
            Return Agenda.Tipo = eCatalogAgenda.Reunion Or Agenda.Tipo = eCatalogAgenda.Persona Or Agenda.Tipo = eCatalogAgenda.ListadeActividades Or Agenda.Tipo = eCatalogAgenda.Cuestionario Or Agenda.Tipo = eCatalogAgenda.Multiuso Or Agenda.Tipo = eCatalogAgenda.Tarea Or CInt(Agenda.Tipo) = -1
        End Get
    End Property

    Public ReadOnly Property CabeceraAgenda_Requiere_Indicar_Horas_VerTimezones As Boolean
        Get
            '   -Tiene que requerir horas
            If Not CabeceraAgenda_Requiere_Indicar_Horas Then Return False
            '   -Tienen que ser visibles las AGENDA_FECHA_TIMEZONES
            If Not cCom.EsVisible("AGENDA_FECHA_TIMEZONES") Then Return False
            '   -Tiene que ser usada la CONFIG_TIMEZONE
            If Not cCom.Habilitado("CONFIG_TIMEZONE") Then Return False
            '   -Deben de haber varias timezones en la agenda (de otro modo no tendría sentido)
            If cCom.Get_TimeZonesUtilizadas().Count <= 1 Then Return False

            Return True
        End Get
    End Property
    Public ReadOnly Property CabeceraAgenda_Requiere_ControlFinalizado As Boolean
        Get
            ' Only participants in DESDE_EMISOR_Agenda mode get the finished control.
            Return Agenda.ParticipanteActual.Modo = eModoAgenda.DESDE_EMISOR_Agenda

        End Get
    End Property


    Private Property TabButtonDelegar As cDynTabbuttonAccion
        Get
            Return _tabButtonDelegar
        End Get
        Set(value As cDynTabbuttonAccion)
            _tabButtonDelegar = value
        End Set
    End Property

    Private Property ContadorDeParticipantes As Integer
        Get
            Return _contadorDeParticipantes
        End Get
        Set(value As Integer)
            _contadorDeParticipantes = value
        End Set
    End Property

    Private Shared Property SoloContar As Object
        Get
            Return _soloContar
        End Get
        Set(value As Object)
            _soloContar = value
        End Set
    End Property

#End Region

#End Region

#Region "Page Events"

#Region "Load"
    '  '   Las agendas a tratar por proceso, son :
    '  '   1)Reunión (Es una Agenda)
    '  '   2)ListadeActividades (Es una agenda)
    '  '   3)Persona (Es una agenda)
    '  '   4)WFProceso por Actividad : Es un proceso y una agenda. Toma las actividades del Pendentes de las misma. 
    '  '         A su vez, una pendente puede ser un proceso lanzado
    '  '   5)ProcesoInicio : Es un proceso, pero que no es una agenda. 
    '  '        ó  una Agenda


    Protected Sub Page_Init(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
            Handles Me.Init
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            '   Iniciar la pag.:    La Agenda

            ' Cleared on every request so that only the message and resize script added in this
            ' response run on load.
            Me.MyBody.Attributes("onload") = String.Empty

            Me.MaintainScrollPositionOnPostBack = True
            pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSProceso.js", IIf(Request.QueryString.Get("navigate") = "1", True, False), False, True, 0, True)

            '/* marcho si nos llegamos algun parametro general */
            Dim miconfig As System.Configuration.Configuration = WebConfigurationManager.OpenWebConfiguration("/")


            Dim miSection As PagesSection = CType(miconfig.GetSection("system.web/pages"), PagesSection)


            miSection.ValidateRequest = False

            '/*cargamos si nos llegan algun parametro */
            pParamIdAgenda = IIf(Request.QueryString.Get("Id") Is Nothing, String.Empty, Request.QueryString.Get("Id")).ToString.Trim
            pParamIdAgenda = cUtilCadena.Str2StrNum(pParamIdAgenda, String.Empty)
            ' The session name includes the agenda id, so several agendas open in one session keep
            ' separate state.
            pAux.vSesionName = "WFProceso" & pParamIdAgenda

            '/* se solicita nueva agenda/proceso */
            Dim sParamTipoAgenda As String = IIf(Request.QueryString.Get("TA") Is Nothing, String.Empty, Request.QueryString.Get("TA"))
            pParamTipoProceso = IIf(Request.QueryString.Get("TP") Is Nothing, String.Empty, Request.QueryString.Get("TP"))

            ' PREPLAN absent or "0" gives False. Any other value gives True.
            pAux.pParamModoPreviewPlan = IIf(Request.QueryString.Get("PREPLAN") Is Nothing, False, IIf(Request.QueryString.Get("PREPLAN") = "0", False, True))

            Dim sMacro As String = IIf(Request.QueryString.Get("macro") Is Nothing, String.Empty, Request.QueryString.Get("macro"))
            sMacro = cUtilCadena.Str2StrNum(sMacro, String.Empty)
            If sMacro <> "" Then
                CargarMacro(sMacro)
            End If

            ' navigate=1 means the page opened in the same window. Any other value, or none,
            ' counts as a new window.
            pAbiertoEnNuevaVentana = IIf(Request.QueryString.Get("navigate") = "1", False, True)

            '/* puede llegar la base como parámetro */
            Dim sClaveToken As String = Request.QueryString.Get("tk")

            ' The token is kept only when it equals the session's own token.
            If Not cUtilCadena.IsNull(sClaveToken) And cCom.MiToken = sClaveToken Then pAux.AuxClaveToken = sClaveToken

            ' Stops when Id is missing, or when Id is "0" (new) and no TA type is given.
            If cUtilCadena.IsNull(pParamIdAgenda) Or (EsNuevo And sParamTipoAgenda = String.Empty) Then
                TrataErrorRedirect("WFProceso.Page_load:No se ha especificado el identificador de la agenda")
                Return
            End If

            If EsNuevo Then
                ' TA must be numeric because it is converted directly to the agenda type.
                If sParamTipoAgenda = String.Empty Or Not IsNumeric(sParamTipoAgenda) Then
                    TrataErrorRedirect("WFProceso.Page_load: No se ha indicado el Tipo de Agenda")
                    Return
                End If
                pParamTipoAgenda = CInt(sParamTipoAgenda)
            End If

            '/*si no hay mensaje que meter (Me.Session("UltimoMensaje"], mejor que no lo meta) */
            '// En este mensaje se mete también los problemas al sobrepasar las respuestas por ejemplo.Ya que se supone que se hace un redirect 
            '//con lo cual la captura del form no sirve y no llegan las respuestas hasta la escucha posteriormente
            '//El redirect es porque por ahora los campos poseen un value vacio pero en variables de javascript hay valores.
            Dim sUltimoMensaje As String = CStr(Session("UltimoMensaje" & pParamIdAgenda))
            ' The message is shown once through body onload and then removed from the session,
            ' keyed per agenda id.
            If Not cUtilCadena.IsNull(sUltimoMensaje) Then
                Session("UltimoMensaje" & pParamIdAgenda) = String.Empty

                Me.MyBody.Attributes("onload") += " " + sUltimoMensaje
                Me.Session.Remove("UltimoMensaje" & pParamIdAgenda)
            End If

            '-----------------------------------------------
            '   Inicialización de controles Web COMUNES
            '-----------------------------------------------
            '   Responder:
            Me.WUCResponderActividad.Pag_ = Me
            Me.WUCResponderActividad.CCom = pAux.pb_Com
            If cCom.Habilitado("CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR") Then
                Me.WUCResponderActividad.GuardarAlAceptar = True
                Me.WUCResponderActividad.Metodo_Guardar = AddressOf ImageButtonGuardarRespuesta_Click
            End If
            Me.WUCResponderActividad.Metodo_ActualizarRespuestas = AddressOf ImageButtonActualizarRespuesta_Click

            '   Firma:
            Me.WUCFirmaDocumentos.Pag = Me
            Me.WUCFirmaDocumentos.Metodo_Guardar = AddressOf Me.ImageButtonActualizardocumentosFirma_Click
            Me.WUCFirmaDocumentos.URLImagenCancelar = cAppIco.UrlIcoXNombre("form_salir.gif", cCom)
            Me.WUCFirmaDocumentos.TxtCancelar = cCom.GetWord("¬Cerrar", Nothing)

            '-----------------------------------------------
            '   Carga la agenda en la primera llamada. Responder a 
            '   postbacks no debería meterse aquí
            '----------------------------------------------
            Dim b_CargarPrimeraVez As Boolean = RecuperarDatosTrasPostback()

            ' A full load runs on the first request, or on a postback whose saved state could not
            ' be restored. RecuperarDatosTrasPostback returns False when the session entry is
            ' missing or the restore throws, so the agenda is then rebuilt from the query string.
            If Not IsPostBack OrElse Not b_CargarPrimeraVez Then

                If EsNuevo Then
                    '/* es una alta, con plan */
                    CargarAgendaNuevo(pParamIdAgenda, Me.pParamTipoAgenda, pParamTipoProceso)

                Else
                    '/*Cargamos la agenda donde están los procesos */
                    CargarAgenda(pParamIdAgenda)
                End If

            End If

            '   Carga operaciones comunes a ambos tipos de agenda
            pCargarAgendaComun()

            CargaComboProyectos()

            ' This check needs the agenda loaded above, so it must stay after pCargarAgendaComun.
            ' It requires the user's contract id in the participant list, unless the user is super
            ' administrator.
            If Not pAux.pAgenda.Participantes(False).Contains(CStr(cCom.MiContratoId)) AndAlso cCom.SUPERADMINISTRADOR = False Then

                Const cMsgErr As String = "WFProceso.Page_load:" & "<br/>" &
                                                "No Tiene permisos para acceder a la actividad"


                cUtilMisc.MensajeRedirect(cMsgErr, Response, Session, "", True, 0, False)
                Exit Sub
            End If

            '   -------------------------------
            '   Sistema de botones de la Barra de Trabajo (Muchos puestos no usados)
            '   -------------------------------
            '   CargarBotonesDinamicos2017 (Problemas generando código HTML genérico para el Repeater... intentamos nuevo método)
            CargarBotonesdinamicos2014()


            AutoCompleteParticipantesyDelegarScript()

            CargarListaParticipantes()

            CargarListaArchivos()

            CargarSeguimiento()
            CargarRespuestas()

            CargarBarraProgreso()

            '   Visibilidad:
            Visualizacion()
            '-----------------------------------------------
            '   Operaciones que se deben ejecutar SIEMPRE
            '-----------------------------------------------
            '   Carga operaciones que se deben ejecutar siempre
            '   Después de todos los controles
            EnCadaRecarga()

            ''   Nombre de la aplicación

            pApp = cCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")
            pApp = IIf(cUtilCadena.IsNull(pApp), String.Empty, cCom.GetWord(pApp, Nothing))

            ''   Cabeceras de la Información de la actividad
            CargarCabeceraInfo()

            ' The window is resized only on the first load, not on postbacks.
            If Not Page.IsPostBack Then
                RedimensionarPagina()
            End If

            '   Muestra los avisos que hubiera sobre la sesión de usuario (errores de log-in)
            cUtilMisc.MostrarAvisoErroresPagina(cCom, Page)


        Catch ex As Exception
            cUtilMisc.LogExcepcionYRedirect(Me, ex, cCom, "Page_Load", Me)

        End Try

    End Sub
    Protected Sub RedimensionarPagina()

        Dim sAnchura As String
        Dim sAltura As String

        sAnchura = IIf(Request.QueryString.Get("w") Is Nothing, "", Request.QueryString.Get("w")).ToString.Trim
        sAltura = IIf(Request.QueryString.Get("H") Is Nothing, "", Request.QueryString.Get("H")).ToString.Trim

        sAnchura = cUtilCadena.Str2StrNum(sAnchura, "")
        sAltura = cUtilCadena.Str2StrNum(sAltura, "")

        Dim resize As String = ""
        ' A value of "100%" for either dimension fills the screen. Otherwise both must be numeric:
        ' w=800, H=600 gives "window.resizeTo(800,600);". With anything else no script is added.
        If sAnchura = "100%" Or sAltura = "100%" Then
            resize = "window.moveTo(0,0); window.resizeTo(screen.width,screen.height);"
        ElseIf IsNumeric(sAnchura) And IsNumeric(sAltura) Then
            resize = "window.resizeTo(" & sAnchura & "," & sAltura & ");"
        End If


        If Not cUtilCadena.IsNull(resize) Then
            ' The "javascript:" prefix is added only when onload is empty. Otherwise the script is
            ' appended after the existing code.
            If cUtilCadena.IsNull(MyBody.Attributes("onload")) Then
                MyBody.Attributes("onload") = "javascript:" & resize
            Else
                MyBody.Attributes("onload") += " " & resize
            End If
        End If

    End Sub
#End Region

    Protected ReadOnly Property PosicionMenu() As cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones
        Get
            Return cSysConfiguracionWeb.PosicionSecciones.PosicionConfig(cCom)
        End Get
    End Property

    Protected ReadOnly Property cCom() As _Apunte.cComunArea
        Get
            Return pAux.pb_Com


        End Get
    End Property

    Protected ReadOnly Property cBD() As _Comunes.cbasedatos
        Get
            Return cCom.BaseDatos
        End Get
    End Property

    Protected ReadOnly Property ModoPresentacion As cSysConfiguracionWeb.MododoDePresentacionAgenda.eMododoDePresentacionAgenda
        Get
            Return cSysConfiguracionWeb.MododoDePresentacionAgenda.Str2eMododoDePresentacionAgenda(cCom.Get_ConfigValue2("CONFIG_AGENDA_MODO_PRESENTACION"))


        End Get
    End Property
    ''' <summary>
    ''' Runs before rendering, so the restored visibility and the startup script reach the output.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete
        '   22/04/2019: "Flickering" del DivDatosActividad:
        If INFO_DivDatosActividad_Visible.Value <> String.Empty Then
            WFProceso_DivDatosActividad.Style("display") = INFO_DivDatosActividad_Visible.Value
        End If

        If INFO_DivToolBar_Visible.Value <> String.Empty Then
            DivToolBar.Style("display") = INFO_DivToolBar_Visible.Value
        End If

        Dim script As String
        ' On an asynchronous postback the page is not reloaded, so the wait overlay must be hidden
        ' by a startup script.
        If cUtilMisc.IsAsyncronusPostback(Page) Then
            script = "<script languaje='javascript' type='text/javascript'> HidePantallaEnEspera();</script>"
            System.Web.UI.ScriptManager.RegisterStartupScript(Me, Me.GetType, "CapaOpaca", script, False)
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' With no agenda loaded nothing is stored, so the next postback finds no session state.
        If pAux.pAgenda Is Nothing Then Exit Sub    '//debe de ser una excepción

        '   Guarda el formulario que se estaba editando en el campo HIDDEN para que al recargar va aparecer ese formulario por defecto
        pAux.pTabFormularioMostrado = HiddenProFormMemoriaEstado.Value


        Dim sNewIdAgenda As String = "WFProceso" + IIf(pAux.pAgenda.IdAgenda = "", pParamIdAgenda, pAux.pAgenda.IdAgenda)


        Dim seguirEjecucion = Session(sNewIdAgenda)

        '   Hay veces que no quiero añadir la CARGAR si Session("pAgenda" & pIdAgenda) != Nothing.
        'Pero si hemos hecho un Cargo agenda nuevo en la rutina RecargoDatosJson no puedo recuperar la
        'session con el nuevo LOADID.
        If Not (IsPostBack) Or Not (seguirEjecucion Is Nothing) Then
            Session(sNewIdAgenda) = GuardarDatosParaPostback()
        End If

        Session("VariablesGlobales") = pAux.pb_Com

        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Me.Session)

        '//Eliminar objetos y liberar memoria
        ' This is the same object just stored in the session. RecuperarDatosTrasPostback reopens
        ' its database on the next postback.
        pAux.dispose()
    End Sub

    Protected Function GuardarDatosParaPostback() As cWFProcesoAux_
        pAux.Hidden_IndicativoModal_Value = Hidden_IndicativoModal.Value
        pAux.HiddenVistaProcMemoriaEstado_Value = HiddenVistaProcMemoriaEstado.Value
        pAux.INFO_BIFURCACION_NOMBREFORM_Value = INFO_BIFURCACION_NOMBREFORM.Value
        pAux.INFO_BIFURCACION_READONLY_Value = INFO_BIFURCACION_READONLY.Value
        pAux.INFO_DivDatosActividad_Visible_Value = INFO_DivDatosActividad_Visible.Value
        pAux.INFO_DivToolbar_Visible_Value = INFO_DivToolBar_Visible.Value
        Return pAux
    End Function
    Protected Function RecuperarDatosTrasPostback() As Boolean
        Try

            If Not IsPostBack Then
                ' A fresh GET drops any state left under this agenda's key, so Page_Unload stores
                ' a new copy instead of reusing one from an earlier visit.
                Session.Remove("WFProceso" & pParamIdAgenda)
                Return True
            End If

            ' This key is built from the query-string Id, while Page_Unload builds it from the
            ' loaded agenda's IdAgenda when that is not empty. Both must give the same string for
            ' the state to come back.
            Dim vCWFProcesoAux_ As cWFProcesoAux_ = CType(Session("WFProceso" & pParamIdAgenda), cWFProcesoAux_)

            If vCWFProcesoAux_ Is Nothing Then
                ' Clearing the agenda makes the caller treat this as a first load. It also makes
                ' Page_Unload exit early if nothing reloads it.
                pAux.pAgenda = Nothing
                Return False
            End If

            pAux = vCWFProcesoAux_
            ' Page_Unload disposes pAux after putting the same instance in the session, so a
            ' restored instance needs its database reopened before use.
            pAux.ReabrirBD_()
            pAux.vSesionName = "WFProceso" & pParamIdAgenda

            pAux.pb_Com.Traducir = Request.QueryString.Get("traducir")

            If IsPostBack Then
                Hidden_IndicativoModal.Value = vCWFProcesoAux_.Hidden_IndicativoModal_Value
            Else
                Hidden_IndicativoModal.Value = String.Empty
            End If


            '   TAB (Proceso/Documentación/Datos de la actividad):
            If HiddenVistaProcMemoriaEstado.Value = "" Then
                HiddenVistaProcMemoriaEstado.Value = vCWFProcesoAux_.HiddenVistaProcMemoriaEstado_Value
            End If
            '   Saco la info de las bifurcaciones
            If INFO_BIFURCACION_NOMBREFORM.Value = "" Then
                INFO_BIFURCACION_NOMBREFORM.Value = vCWFProcesoAux_.INFO_BIFURCACION_NOMBREFORM_Value
            End If
            If INFO_BIFURCACION_READONLY.Value = "" Then
                INFO_BIFURCACION_READONLY.Value = vCWFProcesoAux_.INFO_BIFURCACION_READONLY_Value
            End If


            '   Muestra / oculta el DIV DE Datos de la actividad  (Izq. derecha... antes)
            If INFO_DivDatosActividad_Visible.Value = "" Then
                INFO_DivDatosActividad_Visible.Value = vCWFProcesoAux_.INFO_DivDatosActividad_Visible_Value
            End If

            '   Muestra /oculta el Div del ToolBar
            If INFO_DivToolBar_Visible.Value = "" Then
                INFO_DivToolBar_Visible.Value = vCWFProcesoAux_.INFO_DivToolbar_Visible_Value
            End If

            If EsProceso Then
                If EsNuevo Then
                    CargarProcesoNuevo()
                Else
                    CargarProceso()  '/*Carga las variables ya con los datos */
                End If
            Else
                '/* Puede entrar con la palaba fase, en ese caso pondríamos la actividad*/
                If HiddenVistaProcMemoriaEstado.Value = Me.CONSTabButtonActividadProceso Then
                    HiddenVistaProcMemoriaEstado.Value = Me.CONSTabButtonActividadDatos
                End If

                Agenda2Web()
            End If

            Return True

        Catch ex As Exception
            ' Errors are logged and shown as an alert rather than redirecting. Returning False
            ' makes Page_Load reload the agenda.
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "RecuperarDatosTrasPostback", Me, "MyBody")
            Return False
        End Try
    End Function
#End Region

End Class
