' Shows either a start form or the form bound to the repository named by the "id" query parameter,
' inside a shared header bar. Page_Load sets up the common area and checks the repository. It then
' loads the form into pAux.Formulario, renders it through Form2Web, and only after that builds the
' header, because the header reads the built control and the edition info. pAux carries the state
' between requests: Page_Unload stores it in Session under "WFInicioform" & IdRep, and
' RecuperarDatosTrasPostback restores it on postback. Hidden repositories get a single tab and an
' exit button, which clears the stored state and leaves the page.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports _Apunte
Imports _Comunes

Public Class WFInicioform
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Form name used by FormularioPrincipal when the employee's position sets no PanelDeControl of
    ''' its own.
    ''' </summary>
    Protected Const DEFAULT_FORMULARIOPRINCIPAL As String = "panelcontrol.general"

    ''' <summary>
    ''' Set by Form2Web when a form loads and left Nothing otherwise; the header and the button
    ''' handlers check it before use.
    ''' </summary>
    Protected PCFormulario As cControlFormulario = Nothing
    ''' <summary>
    ''' A fresh object each request; on postback RecuperarDatosTrasPostback swaps in the copy that
    ''' Page_Unload left in Session, if there is one.
    ''' </summary>
    Protected pAux As cWFInicioformAux_ = New cWFInicioformAux_
    ''' <summary>
    ''' Trimmed "id" query value; empty selects the start form, and it is part of every session key
    ''' this page uses.
    ''' </summary>
    Protected IdRep As String = String.Empty
    ''' <summary>
    ''' Trimmed "value" query value; it is the fallback record id when the repository names none,
    ''' and the second part of IdentificadorOculto.
    ''' </summary>
    Protected IdValue As String = String.Empty
    Protected pRep As cRepositorio = Nothing

    ''' <summary>
    ''' Placeholders only; each Construir method creates a new instance before adding it to the bar.
    ''' </summary>
    Protected BotonGuardar As Button = New Button
    Protected BotonSalirV As HtmlGenericControl = New HtmlGenericControl("span")
    Protected BotonSalirHD As Button = New Button
    Protected BotonRefrescarHD As Button = New Button
    Protected BotonRefrescarV As HtmlGenericControl = New HtmlGenericControl("span")

    ''' <summary>
    ''' Chosen in Page_Load and read by CargarCabeceraInfo to pick the page title; it stays
    ''' SinDefinir if Page_Load fails before choosing.
    ''' </summary>
    Protected pTipoDeCarga As eTipoDeCarga = eTipoDeCarga.SinDefinir
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    ''' <summary>
    ''' Set by CargarCabeceraInfo for hidden repositories as "Id|value". It is the tab key and the
    ''' key of this page's entry in the open-repositories collection. Load runs before click events,
    ''' so ButtonSalir_Click can use it.
    ''' </summary>
    Protected IdentificadorOculto As String
    ''' <summary>
    ''' Only ButtonSalir_Click sets it; it makes Page_Unload discard the stored state instead of
    ''' saving it.
    ''' </summary>
    Protected LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina As Boolean = False
#Region "Accesor a web controls"
    Protected WithEvents MiXUACOMPATIBLE As HtmlMeta
    Protected WithEvents MyFavicon As HtmlLink
    Protected WithEvents MyStylesheet As HtmlLink
    Protected WithEvents errnoscript As HtmlGenericControl
    Protected WithEvents DynamicStyles As HtmlGenericControl
    Protected WithEvents ScriptsCabecera As HtmlGenericControl
    Protected WithEvents modalista As HtmlAnchor
    Protected WithEvents MyScriptManager As ScriptManager
    Protected WithEvents Hidden_IndicativoModal As HtmlInputHidden
    Protected WithEvents DivCapaOpaca As HtmlGenericControl
    Protected WithEvents DivCapaModal As HtmlGenericControl
    Protected WithEvents ImgCapaRecarga As HtmlImage
    Protected WithEvents DivCapaRecarga As HtmlGenericControl
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    Protected WithEvents DivCabecera As HtmlGenericControl
    Protected WithEvents DivFormulario As HtmlGenericControl
    Protected WithEvents INFO_Tocado As HiddenField
    Protected WithEvents INFO_position_scroll_info As HiddenField
    Protected WithEvents HiddenCurrentValueFormXPage As HtmlInputHidden
    Protected WithEvents HiddenDIV_FormularioOculto As HtmlGenericControl
    Protected WithEvents DivControlesOcultos As HtmlGenericControl
    Protected WithEvents form1 As HtmlForm
    Protected WithEvents content As HtmlGenericControl
    Protected WithEvents MyBody As HtmlGenericControl
#End Region
#Region "Variables accesibles via page"
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Reads whatever pAux holds right now, so after RecuperarDatosTrasPostback it returns the
    ''' restored object's area, not the one set at the start of Page_Load.
    ''' </summary>
    Protected ReadOnly Property cCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property
    Protected Enum eTipoDeCarga
        SinDefinir
        FormularioDeInicio
        FormularioRepositorio
        FormularioDesdeFichero
    End Enum
#End Region
#Region "Page basics"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            MyBody.Attributes.Remove("onload")
            pAux.pb_Com = PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSInicioForm.js", True, False, True, 0, True)

            AplicarconfiguracionPagina(cCom, Me)
            pAux.pb_Com.Traducir = Request.QueryString("traducir")

            ' A missing parameter gives "", and a present one is trimmed, so "?id= 12 " yields
            ' "12".
            IdRep = IIf(Request.QueryString("id") Is Nothing, "", Request.QueryString("id")).ToString.Trim

            ' Only looked up when an id is given, so pRep stays Nothing for the start form.
            If IdRep <> "" Then pRep = cCom.RepositorioXId(IdRep, Nothing)

            ' An unknown or wrongly typed repository, for example an id that RepositorioXId cannot
            ' resolve, empties the form and sends a message redirect back to WFInicioform.aspx.
            If Not Es_Una_Estructura_Valida(IdRep, pRep) Then
                form1.Controls.Clear()
                Dim Msg As String = pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing)
                MensajeRedirect(Msg, Response, Session, "WFInicioform.aspx", True, 0, False)
            End If

            IdValue = IIf(Request.QueryString("value") Is Nothing, String.Empty, Request.QueryString("value")).ToString.Trim

            ' The same key is written in Page_Unload, read back in RecuperarDatosTrasPostback and
            ' sent to the client in Page_SaveStateComplete.
            pAux.vSesionName = "WFInicioform" & IdRep

            If pRep Is Nothing Then
                pTipoDeCarga = eTipoDeCarga.FormularioDeInicio
                CargarFormularioInicio()
            Else
                pTipoDeCarga = eTipoDeCarga.FormularioRepositorio
                CargarFormularioXRepositorio()
            End If

            ' Must follow the form load, because the save and refresh buttons depend on
            ' pAux.pInfoEd and the modal launchers depend on PCFormulario.
            CargarCabeceraInfo()

            EjecutarMensajeDeAnteriorPagina(Session, MyBody)

            DivControlesOcultos.Controls.Add(HiddenControlCadenaConex("WFInicioform", cCom.BaseDatos))

            ' Only visible repositories are recorded in the page history; hidden ones are left
            ' through their own exit button.
            If Not pRep Is Nothing Then
                If Not pRep.InfoAcceso.Oculto Then
                    COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(cCom, Me)
                End If
            End If

            MostrarAvisoErroresPagina(cCom, Page)
        Catch ex As Exception
            ' Any failure during load is logged and shown as an alert on MyBody rather than
            ' propagated.
            LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Runs at the end of every request, so the next postback finds pAux, including the loaded
    ''' form, under the page's session key.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina Then
            Session("WFInicioform" & IdRep) = Nothing
        Else
            Session("WFInicioform" & IdRep) = pAux
        End If
        SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete

    End Sub
    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        ' Runs after event handlers such as save or refresh, so the modal layers reflect their
        ' outcome.
        GestionDeCamposModales(DivCapaModal,
                               DivCapaOpaca,
                               Hidden_IndicativoModal,
                               Me,
                               pAux.pb_pControlesOcultosParaVisualizarCapaModal,
                               PCFormulario)

        ' Tells client script which session entry holds this page's state.
        HiddenCurrentValueFormXPage.Value = pAux.vSesionName
    End Sub


#End Region
#Region "Recuperar estado en Postbacks"

    Protected Sub RecuperarDatosTrasPostback()
        ' When no stored copy exists, the fresh pAux created for this request is kept.
        Dim auxSesion As cWFInicioformAux_ = CType(Session("WFInicioform" & IdRep), cWFInicioformAux_)

        If auxSesion IsNot Nothing Then
            Me.pAux = auxSesion
            ' The restored object gets ReabrirBD_ and its session name reassigned before any use.
            Me.pAux.ReabrirBD_()
            Me.pAux.vSesionName = "WFInicioform" & IdRep
        End If
    End Sub
#End Region
#Region "Carreteras principales"
    ''' <summary>
    ''' Serializable so the object can be kept in session state that serializes its contents.
    ''' </summary>
    <Serializable()>
    Protected Class cWFInicioformAux_
        Inherits cAuxPage_
        ''' <summary>
        ''' Passed to GestionDeCamposModales on every SaveStateComplete.
        ''' </summary>
        Public pb_pControlesOcultosParaVisualizarCapaModal As New Collection
        Public pb_Rep As cRepositorio = Nothing
        ''' <summary>
        ''' Edition settings taken from the repository; they decide read-only mode and the save and
        ''' refresh buttons, and stay Nothing on the start form and in the DEV and prohibited paths.
        ''' </summary>
        Public pInfoEd As cRepositorioInfoEdicion
    End Class

    Protected Sub CargarCabeceraInfo()

        BarraPrincipal.InicializarCabecera(cCom, True)
        BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)


        ' A hidden repository skips the session repository tabs and gets a single tab of its own
        ' below.
        If pRep Is Nothing OrElse Not pRep.InfoAcceso.Oculto Then
            BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session, IdRep)
        End If

        ' Start form gives "Inicio", id "12" gives "Repositorio12"; hidden repositories overwrite
        ' this with IdentificadorOculto.
        BarraPrincipal.TabSeleccionado = IIf(cUtilCadena.IsNull(IdRep), "Inicio", "Repositorio" & IdRep)


        Dim TituloContenido As String = String.Empty

        ' Uses TituloExtendido and falls back to Nombre; the start form passes an empty title to
        ' Grupo_Icono_Idioma.
        If pTipoDeCarga = eTipoDeCarga.FormularioRepositorio And Not pRep Is Nothing Then
            TituloContenido = pRep.TituloExtendido
            If cUtilCadena.IsNull(TituloContenido) Then TituloContenido = pRep.Nombre
        End If
        TituloContenido = Grupo_Icono_Idioma(cCom, TituloContenido)
        BarraPrincipal.TituloContenido = TituloContenido


        ' Used only in the final Else, when no load type matched.
        Dim tituloPagina As String = cCom.GetWord(cCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION"), Nothing)
        If pTipoDeCarga = eTipoDeCarga.FormularioRepositorio And Not pRep Is Nothing Then
            Me.Header.Title = cUtilMisc.CalcularTituloDePagina(cCom, pRep)
        ElseIf pTipoDeCarga = eTipoDeCarga.FormularioDesdeFichero And Not pAux.Formulario Is Nothing Then
            Me.Header.Title = cUtilMisc.CalcularTituloDePagina(cCom, TituloContenido)
        ElseIf pTipoDeCarga = eTipoDeCarga.FormularioDeInicio Then
            Me.Header.Title = cUtilMisc.CalcularTituloDePagina(cCom, "¬Inicio")
        Else
            Me.Header.Title = tituloPagina
        End If



        Dim EsOculto As Boolean = False
        If Not pRep Is Nothing Then

#Region "Gestión de colección de repositorios"

            If pRep.InfoAcceso.Oculto Then

                ' Repository "12" with value "7" gives "12|7".
                IdentificadorOculto = pRep.Id & "|" & IdValue


                EsOculto = True
                BarraPrincipal.AddProceso_(IdentificadorOculto, cCom.GetWord(pRep.Nombre, Nothing), cCom.GetWord(pRep.Nombre, Nothing), "", "")
                BarraPrincipal.TabSeleccionado = IdentificadorOculto

                ' Entry format is "Id|value|name|url". Pipes in the name are replaced by
                ' "[%pipe%]" so that splitting keeps the url at index 3.
                Dim strDato As String = IdentificadorOculto & "|" & cCom.GetWord(pRep.Nombre, Nothing).Replace("|", "[%pipe%]") & "|" & URLRelativa(Request)
                Dim strDatoEliminarPrimeraClave As String
                Dim PartesDeClave() As String
                Dim IdRepositorioclaveEliminarReport As String
                Dim IdRegistroRepositorioclaveEliminarReport As String

                ' The new collection holds only this page's entry and replaces the session one at
                ' the end, so only the latest hidden repository stays listed.
                Dim NuevaColeccionRepositorios As New Collection
                NuevaColeccionRepositorios.Add(strDato, IdentificadorOculto)

                Dim ColeccionRepositorios As Collection = CType(Session("COLECCION_DE_REPOSITORIOS_ABIERTOS"), Collection)

                If ColeccionRepositorios IsNot Nothing Then
                    ' Borrar las pestañas antiguas.
                    For Each strDatoEliminarPrimeraClave In ColeccionRepositorios
                        PartesDeClave = strDatoEliminarPrimeraClave.Split("|".ToCharArray)
                        IdRepositorioclaveEliminarReport = PartesDeClave(0)
                        IdRegistroRepositorioclaveEliminarReport = String.Empty
                        If PartesDeClave.Length > 1 Then

                            IdRegistroRepositorioclaveEliminarReport = PartesDeClave(1)

                        End If
                        ' The repository page's key also ends in the p1..p10 values of its URL.
                        If PartesDeClave.Length > 3 Then IdRegistroRepositorioclaveEliminarReport &= ParametrosDeRepositorio(PartesDeClave(3))
                        ' Entries of other repositories lose their WFEstructuraForm session state.
                        ' With IdRep "12", the entry "5|9|name|url" removes "WFEstructuraForm5E9"
                        ' followed by the url's parameters. Entries of this same repository are
                        ' only dropped from the list.
                        If Not cUtilCadena.IsNull(IdRepositorioclaveEliminarReport) And Not IdRepositorioclaveEliminarReport = IdRep Then
                            Session.Remove("WFEstructuraForm" & IdRepositorioclaveEliminarReport & "E" & IdRegistroRepositorioclaveEliminarReport)
                        End If

                    Next strDatoEliminarPrimeraClave
                End If


                Session("COLECCION_DE_REPOSITORIOS_ABIERTOS") = NuevaColeccionRepositorios

            End If

#End Region
        End If







        ' Only in direct-to-control edit mode are tabs painted with INFO_Tocado's id and the save
        ' button added.
        If Me.ConBotonDeGuardar Then
            BarraPrincipal.PintarTabs_(False, INFO_Tocado.ID)
            ConstruirBotonGuardar()
            BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonGuardar)
        Else
            BarraPrincipal.PintarTabs_(False, String.Empty)
        End If

        If Me.ConBotonRefresh Then
            ConstruirBotonRefresh()
        End If

        If EsOculto Then
            ConstruirBotonSalir()
        End If

        ' Modal launchers in the bar need a form control; FormularioParaLanzadores supplies a
        ' hidden one when no real form was built.
        BarraPrincipal.CFParaElmentosModales = Me.FormularioParaLanzadores

    End Sub

    ''' <summary>
    ''' When no form was rendered, each call builds a new hidden control in
    ''' HiddenDIV_FormularioOculto. It uses a cCatalogFormularioDePalo, created on first requests or
    ''' when pAux has no form, and that form is then saved with pAux.
    ''' </summary>
    Public ReadOnly Property FormularioParaLanzadores() As cControlFormulario
        Get
            Dim cf As cControlFormulario
            If Not Me.PCFormulario Is Nothing Then
                cf = PCFormulario
            Else
                If Not Me.IsPostBack Or pAux.Formulario Is Nothing Then pAux.Formulario = New cCatalogFormularioDePalo(cCom)
                cf = CrearControlFormulario_(pAux.Formulario, HiddenDIV_FormularioOculto, Me, False, "DIVControlFormulario", INFO_Tocado, False, False, False, False, Nothing, Nothing)
            End If
            Return cf
        End Get
    End Property

    Protected ReadOnly Property ConBotonDeGuardar() As Boolean
        Get
            ' False whenever there is no edition info, as on the start form.
            Return (Not Me.pAux.pInfoEd Is Nothing AndAlso Me.pAux.pInfoEd.Edicion = eEdicion.DirectaAControl)
        End Get
    End Property

    Protected ReadOnly Property ConBotonRefresh() As Boolean
        Get
            ' Without edition info, the refresh button depends on the
            ' "BOTON_REFRESCAR_REPOSITORIO" visibility setting instead.
            If Not Me.pAux.pInfoEd Is Nothing Then
                Return Me.pAux.pInfoEd.Refresh
            Else
                Return cCom.EsVisible("BOTON_REFRESCAR_REPOSITORIO")
            End If
        End Get
    End Property

    Protected ReadOnly Property RequiereConfirmacionAntesDeSalir() As Boolean
        Get
            Return ConBotonDeGuardar
        End Get
    End Property
#End Region
#Region "Opciones del formulario"
    Protected Function Es_Una_Estructura_Valida(ByVal aIdRep As String, ByVal aRep As cRepositorio) As Boolean
        'Repositorios validos por idioma 3->estructura. 
        Return (cUtilCadena.IsNull(aIdRep) OrElse aRep Is Nothing = False AndAlso (aRep.Tipo = cRepositorio.eTipo.InterfazEstructurasNet OrElse (cCom.DesarrolloActivo And aRep.Id = "DEV")))
    End Function
    Protected Sub CargarFormularioXRepositorio()
        ' The DEV repository and prohibited repositories never show a form; the div is hidden and
        ' pInfoEd may stay Nothing.
        If cCom.DesarrolloActivo And pRep.Id = "DEV" Then
            Me.pAux.Formulario = Nothing
            NoHayformulario()
            Exit Sub
        End If

        pAux.pInfoEd = pRep.Get_InfoEdicion

        If pAux.pInfoEd.Prohibido Then
            Me.pAux.Formulario = Nothing
            NoHayformulario()
            Exit Sub
        End If

        ' A postback restores the loaded form from session; only the first request audits the
        ' consultation and loads the form and its record.
        If IsPostBack Then
            RecuperarDatosTrasPostback()
        Else
            LogAudit_Repositorio_(pRep, eAuditoriaAccion.Consulta, pAux.pInfoEd)

            Dim idReg As String = Me.pRep.Get_IdFormulario
            ' The repository's own form id wins; the "value" query parameter is used only when it
            ' is empty.
            If cUtilCadena.IsNull(idReg) Then idReg = Me.IdValue
            pAux.Formulario = New cCatalogFormulario(cCom)
            Dim NBFormulario As String = pRep.Get_NBFormulario
            ' Development repositories load the structure from the development XML schema; a
            ' failed load or an exception logs an alert and hides the form.
            If Me.pRep.Desarrollo AndAlso cCom.MiEsquemaXMLDev IsNot Nothing Then
                Try
                    pAux.Formulario = New cCatalogFormulario(cCom)
                    If Not pAux.Formulario.LoadXNombre(NBFormulario, cCom.MiEsquemaXMLDev, True, False, String.Empty, String.Empty, True) Then
                        LogErrorYAlert(Me, String.Concat(cCom.GetWord("¬Error al cargar la estructura del formulario", Nothing), " ", NBFormulario, ".xml"), cCom, "WFInicioform.CargarFormularioDesdeFichero", Page, "MyBody")
                        Me.pAux.Formulario = Nothing
                        NoHayformulario()
                        Exit Sub
                    End If
                Catch ex As Exception
                    Me.pAux.Formulario = Nothing
                    NoHayformulario()
                    LogExcepcionYAlert(Me, ex, cCom, "WFInicioform.CargarFormularioXRepositorio", Page, "MyBody")
                    Exit Sub
                End Try
            Else
                If Not Me.pAux.Formulario.LoadXNombre(NBFormulario, Nothing, True, False, String.Empty, String.Empty, True) Then
                    pAux.Formulario = Nothing
                    NoHayformulario()
                    Exit Sub
                End If
            End If

            ' Loads the record's data and stores its id on the form for later saves.
            pAux.Formulario.CargarDatosDelformularioXId(idReg, False, False, False)
            pAux.Formulario.IdRegistroDatos = idReg

        End If

        ' Relies on enum order: read-only unless Edicion ranks above SoloLectura, so Edicion =
        ' SoloLectura gives SoloLectura True.
        Dim SoloLectura As Boolean = Not IIf(pAux.pInfoEd.Edicion > eEdicion.SoloLectura, True, False)
        Dim mostrarGrabar As Boolean = IIf(pAux.pInfoEd.Edicion = eEdicion.DirectaAControl, True, False)

        Form2Web(SoloLectura, mostrarGrabar)

    End Sub

    ''' <summary>
    ''' The start form is never read-only and never gets a save button.
    ''' </summary>
    Protected Sub CargarFormularioInicio()

        If IsPostBack Then
            RecuperarDatosTrasPostback()
        Else
            CargarFormularioInicioXDefecto()
        End If

        Form2Web(False, False)
    End Sub


    Protected Sub CargarFormularioInicioXDefecto()
        pAux.Formulario = New cCatalogFormulario(cCom)
        LogAudit_Inicio_(cCom, eAuditoriaAccion.Consulta, 2)
        ' The form name comes from FormularioPrincipal; a failed load hides the form div.
        If Not Me.pAux.Formulario.LoadXNombre(FormularioPrincipal, Nothing, True, False, String.Empty, String.Empty, True) Then
            pAux.Formulario = Nothing
            NoHayformulario()
            Exit Sub
        End If

        Try
            ' The start form always shows record "1".
            pAux.Formulario.CargarDatosDelformularioXId("1", False, False, False)
            pAux.Formulario.IdRegistroDatos = "1"
        Catch ex As Exception
            ' A cCIBException from the data load has its log entry deleted and is swallowed, so
            ' the form stays set and Form2Web still shows it; other exceptions propagate to
            ' Page_Load's handler.
            If TypeOf ex Is cCIBException Then
                cCom.BorrarLog(CType(ex, cCIBException).IdLog)
            Else
                Throw ex
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Stores the repository in pb_Rep, then loads the same default start form.
    ''' </summary>
    Protected Sub CargarFormularioInicioXRepositorio()
        pAux.pb_Rep = cCom.RepositorioXId(Me.IdRep, Nothing)
        CargarFormularioInicioXDefecto()
    End Sub

    Protected Sub Form2Web(ByVal SoloLectura As Boolean, ByVal MostrarBotonDeGrabar As Boolean)
        Try
            If pAux.Formulario Is Nothing Then
                NoHayformulario()
            Else
                ' INFO_Tocado is passed only when the save button will be shown; if creation
                ' throws, PCFormulario stays Nothing and the error is alerted.
                PCFormulario = CrearControlFormulario_(pAux.Formulario,
                                                       DivFormulario,
                                                       Me,
                                                       SoloLectura,
                                                       "DIVControlFormulario",
                                                       IIf(MostrarBotonDeGrabar, INFO_Tocado, Nothing),
                                                       False,
                                                       False,
                                                       False,
                                                       False,
                                                       Nothing,
                                                       Nothing)
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "WFInicioform.Form2Web", Page, "MyBody")
        End Try
    End Sub

    Protected Sub NoHayformulario()
        DivFormulario.Style.Item("display") = "none"
    End Sub

    Private Function FormularioPrincipal() As String
        ' Returns no name when development is active without a user; otherwise the position's
        ' panel, or the default when it has none.
        If cCom.DesarrolloActivo And Not cCom.ConUsuario Then Return String.Empty

        Dim ftipo As String = DEFAULT_FORMULARIOPRINCIPAL
        If Not cCom.MiEmpleadoObject.Puesto(False) Is Nothing Then
            If Not cUtilCadena.IsNull(cCom.MiEmpleadoObject.Puesto(False).PanelDeControl) Then ftipo = cCom.MiEmpleadoObject.Puesto(False).PanelDeControl
        End If
        Return ftipo
    End Function
#End Region
#Region "Botones"
    ''' <summary>
    ''' The visible span triggers the hidden server button through jQuery. The selectors and CSS ids
    ''' assume the button's client id is the bar's ID, an underscore, then the button's own ID.
    ''' </summary>
    Public Sub ConstruirBotonRefresh()
        BotonRefrescarV = New HtmlGenericControl("span")
        BotonRefrescarV.ID = "refrescarV"
        faux_set_tooltip(Me, BotonRefrescarV, cCom.GetWord("¬Refrescar", Nothing), cUtilMisc.TooltipPosition.bottom, BarraPrincipal.ID)
        BotonRefrescarV.Attributes("class") = " btn btn-plan navbar-btn "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonRefrescarV.ID & " { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.png", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonRefrescarV.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_refrescar_hover.png", cCom) & "') no-repeat scroll center center; } "
        BotonRefrescarHD = New Button
        BotonRefrescarHD.ID = "refrescarHd"
        BotonRefrescarHD.Style("display") = "none"
        AddHandler BotonRefrescarHD.Click, AddressOf ButtonRefrescar_Click

        ' In save mode a warning confirmation comes first, because a refresh drops unsaved
        ' changes.
        If RequiereConfirmacionAntesDeSalir Then
            BotonRefrescarV.Attributes("onclick") = ConfirmAnGoXId(cCom, "¬Al refrescar los cambios que no ha guardado se perderán", Nothing, eTiposDeAlert.warning, BarraPrincipal.ID & "_" & BotonRefrescarHD.ID, Nothing, True)
        Else
            BotonRefrescarV.Attributes("onclick") = "$(""#" & BarraPrincipal.ID & "_" & BotonRefrescarHD.ID & """).click();"
        End If

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonRefrescarHD)
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonRefrescarV)
    End Sub
    Protected Sub ButtonRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rebuilds the control from its form and then clears INFO_Tocado, so the page no longer
        ' counts as changed.
        If Not Me.PCFormulario Is Nothing AndAlso Not Me.PCFormulario.pFormulario Is Nothing Then
            PCFormulario.ReConstruirControl(True, True, True)
        End If
        INFO_Tocado.Value = String.Empty
    End Sub
    ''' <summary>
    ''' Built during Page_Load with the same ID each request, so on postback the control exists when
    ''' its Click event is raised.
    ''' </summary>
    Public Sub ConstruirBotonGuardar()
        BotonGuardar = New Button
        BotonGuardar.ID = "guardar"
        BotonGuardar.ToolTip = cCom.GetWord("¬Guardar", Nothing)

        AddHandler BotonGuardar.Click, AddressOf ButtonGuardar_Click
        BotonGuardar.CssClass = " btn btn-plan navbar-btn "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonGuardar.ID & " { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_guardar.png", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonGuardar.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_guardar_hover.png", cCom) & "') no-repeat scroll center center; } "

        faux_Format_tooltip(Me, BotonGuardar, cUtilMisc.TooltipPosition.top, BarraPrincipal.ID)

    End Sub
    Protected Sub ButtonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Nothing to save when no form control was built.
            If PCFormulario Is Nothing Then Exit Sub

            Dim CadenaError As String = String.Empty
            PCFormulario.VolcarDatosYGuardar_("", CadenaError, True, False, False, True)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "WFInicioform.ButtonGuardar_Click", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Added only for hidden repositories; it works the same way as the refresh pair, a visible
    ''' span plus a hidden server button.
    ''' </summary>
    Public Sub ConstruirBotonSalir()
        BotonSalirV = New HtmlGenericControl("span")
        BotonSalirV.ID = "salirV"
        faux_set_tooltip(Me, BotonSalirV, cCom.GetWord("¬Salir", Nothing), cUtilMisc.TooltipPosition.bottom, BarraPrincipal.ID)
        BotonSalirV.Attributes("class") = " btn btn-plan navbar-btn "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonSalirV.ID & " { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_salir.png", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml += "#BarraPrincipal_" & BotonSalirV.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_salir_hover.png", cCom) & "') no-repeat scroll center center; } "
        BotonSalirHD = New Button
        BotonSalirHD.ID = "salirHd"
        BotonSalirHD.Style("display") = "none"

        AddHandler BotonSalirHD.Click, AddressOf ButtonSalir_Click

        If RequiereConfirmacionAntesDeSalir Then
            ' In save mode the confirmation is tied to INFO_Tocado's id before the hidden button
            ' is clicked.
            BotonSalirV.Attributes("onclick") = ConfirmarCambiosAntesDeEjecutarXId(cCom, INFO_Tocado.ID, "¬Si cierra sin grabar los cambios se perderán", Nothing, eTiposDeAlert.warning, BarraPrincipal.ID & "_" & BotonSalirHD.ID, Nothing, True)
        Else
            BotonSalirV.Attributes("onclick") = "$(""#" & BarraPrincipal.ID & "_" & BotonSalirHD.ID & """).click();"
        End If

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonSalirV)
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonSalirHD)

    End Sub

    Protected Sub ButtonSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ColeccionRepositorios As Collection = CType(Session("COLECCION_DE_REPOSITORIOS_ABIERTOS"), Collection)
        Dim NuevaURL As String = String.Empty

        ' Removes this page's entry, keyed by IdentificadorOculto, from the open-repositories
        ' collection.
        If Not ColeccionRepositorios Is Nothing AndAlso ColeccionRepositorios.Contains(Me.IdentificadorOculto) Then
            ColeccionRepositorios.Remove(Me.IdentificadorOculto)
            Session("COLECCION_DE_REPOSITORIOS_ABIERTOS") = ColeccionRepositorios
        End If
        ' The destination is the last page in the history, else the configured start page, else
        ' this page without parameters.
        NuevaURL = COMPORTAMIENTO_ALCERRAR_ANTERIOR_UltimaPaginaEnHistorico(cCom, Session)
        If cUtilCadena.IsNull(NuevaURL) Then NuevaURL = cCom.Get_ConfigValue2("CONFIG_PAGINA_DE_INICIO")
        If cUtilCadena.IsNull(NuevaURL) Then NuevaURL = "./WFInicioform.aspx"

        ' Redirect(…, False) does not end the request, so Page_Unload still runs and this flag
        ' makes it discard the stored state.
        LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina = True
        Response.Redirect(NuevaURL, False)
    End Sub

#End Region

End Class
