Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security.Membership
Imports System.Web.Security.MembershipUser
Imports System.Web.Security
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.HttpResponse
Imports System.Web.HttpApplicationState
Imports System.Web.HttpRequest
Imports System.Web.HttpApplication
Imports System.Web.HttpCookie
Imports System.Web.HttpException
Imports System.Web.HttpCookieCollection
Imports System.Web.UI.ScriptManager
Imports _Comunes.cUtilCadena
Imports _UtilLDAP.SQLBD_LDAP
Imports _Apunte

Imports System.Text

Partial Class WFSelectorEmpleados
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region " Propiedades de la clase "

    ''' <summary>
    ''' Conjunto de variables auxiliares
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Protected Class cWFSelectorEmpleadosAux_
        Inherits cAuxPage_
        ''' <summary>
        ''' The employee currently chosen in the dialog. It is Nothing until a row is picked or an
        ''' initial employee arrives through the exchange session variable, and both accept paths
        ''' refuse to close while it is Nothing.
        ''' </summary>
        Public pEmpleadoSeleccionado As cEmpleado
        ''' <summary>
        ''' The last list shown in the results table, keyed by contract id in the modes that fill it
        ''' here. Each request rebuilds the table from it, and the ex-employee checkbox redraws it
        ''' without a new query.
        ''' </summary>
        Public pUltimaListaEmpleados As Collection
        ''' <summary>
        ''' Comma-separated contract ids, e.g. "12,35", passed to every text search made through
        ''' Aux_Buscar. It stays empty when the dialog is unrestricted.
        ''' </summary>
        Public pListaUsuariosPermitidos As String
        ' False once a restricted mode (role, area, group, allowed list) hid the org chart.
        Public pSelectorVerOrganigrama As Boolean = True
        ''' <summary>
        ''' Starts with no selection, no list and no restriction. This is also the state a postback
        ''' keeps when the session copy is missing, because RecuperarDatosTrasPostback then leaves
        ''' this instance in place.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.pEmpleadoSeleccionado = Nothing
            Me.pUltimaListaEmpleados = Nothing
            Me.pListaUsuariosPermitidos = String.Empty
        End Sub
    End Class

#End Region

#Region "Propiedades Proceso"

    ''' <summary>
    ''' Read from the "modo" query value on every request. It decides how
    ''' CargarListaInicialDeUsuariosYAreas fills the first list and whether the accepted value gets
    ''' a mode suffix.
    ''' </summary>
    Protected pModo As cAuxProceso.eModoDeUsarElSelectorDeEmpleados = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Ninguno
    ''' <summary>
    ''' Session key for this dialog's state: "WFSelectorEmpleados" plus the "identif" query value.
    ''' Selector windows opened with different identif values therefore keep separate state.
    ''' </summary>
    Protected pIdentif As String = String.Empty
    ''' <summary>
    ''' Agenda id from the query string. In the partial-role modes, "WFProceso" plus this id is the
    ''' session key of the process page's state object.
    ''' </summary>
    Protected pIdAgenda As String = String.Empty
    ''' <summary>
    ''' Employee read from the exchange variable on the first request. Only in SelectEmpleado mode
    ''' does it become the selection.
    ''' </summary>
    Protected pRefEmpleado As cEmpleado = Nothing
    ''' <summary>
    ''' Name of the session entry shared with the calling page. It is read on entry for an initial
    ''' employee and written with the chosen contract on accept.
    ''' </summary>
    Protected pVariableSesionIntercambioEmpleado As String = String.Empty
    ''' <summary>
    ''' A new instance is created for each request. On postback it is replaced by the copy saved in
    ''' session at the previous Unload, when that copy exists.
    ''' </summary>
    Protected pAux As cWFSelectorEmpleadosAux_ = New cWFSelectorEmpleadosAux_()
    ''' <summary>
    ''' Configuration flag. When False, inactive employees are never listed, whatever the checkbox
    ''' says, and the checkbox span is hidden.
    ''' </summary>
    Protected pMostrarExEmpleados As Boolean = True
    ''' <summary>
    ''' Starts from configuration and is cleared by any restricted mode. Once cleared, the "my area"
    ''' tab is removed, the tree view's content is emptied and no tree is built.
    ''' </summary>
    Protected pSelectorVerOrganigrama As Boolean = True
    ''' <summary>
    ''' Configuration flag for favorites and personal groups. When False, the groups tab is hidden,
    ''' the groups view is emptied and no favorites or group nodes are added to the tree.
    ''' </summary>
    Protected pSelectorVerFavoritos As Boolean = True
    Private _divToolBar As Object
    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

#End Region

#Region "Constantes"

    ''' <summary>
    ''' Prefijos a anteponer a los ID del tree para poder saber el destino
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PREFIJO_AREA As String = "A"
    ''' <summary>
    ''' Every tree node value starts with one of these letters, and
    ''' TreeViewAreas_SelectedNodeChanged dispatches on the first character. For example, area 42 is
    ''' "A42", group 7 is "G7", and a bare "G" is the "my groups" parent node.
    ''' </summary>
    Private Const PREFIJO_GRUPO As String = "G"
    Private Const PREFIJO_MIAREA As String = "M"
    Private Const PREFIJO_FAVORITOS As String = "F"
    Private Const PREFIJO_BUSCAR As String = "B"
    Private Const PREFIJO_TODOS As String = "T"

#End Region

#Region " Control de Errores "

    ''' <summary>
    ''' Si ha habido error, habrá que llamar al log y redirigir a página de error
    ''' </summary>
    ''' <param name="Mensaje">Texto del mensaje</param>
    ''' <remarks></remarks>
    Protected Sub TrataError(ByVal Mensaje As String)
        ' Hands the message to MensajeRedirect, then marks the page as switched off so Page_Unload
        ' drops the state instead of saving it. It also removes the state already stored in
        ' session.
        MensajeRedirect(Mensaje, Response, Session, "", True, 0, False)
        Me.SwichOff.Value = "1"
        Session.Remove(Me.pIdentif)
    End Sub

#End Region

#Region "Formateado y carga de datos"

    ''' <summary>
    ''' Shared context created by PrepararPagina_ in Page_Load and kept inside pAux. After a
    ''' postback restore, this returns the context carried in the restored object. Nearly every
    ''' method reads translations, configuration and the current user through it.
    ''' </summary>
    Public ReadOnly Property cCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    Private Property DivToolBar() As Object
        Get
            Return _divToolBar
        End Get
        Set(ByVal value As Object)
            _divToolBar = value
        End Set
    End Property

    ''' <summary>
    ''' Formatear El datagrid, Cargar los datos del proceso
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The order of steps matters. The context must exist before configuration is read, the
        ' state must be restored before groups and results are rebuilt, and all dynamic controls
        ' must exist before postback events fire after Load.
        Try
            'Inicialización de la página
            Mybody.Attributes("onload") = String.Empty

            ' This call must come first, because cCom, which every later step uses, comes from it.
            Me.pAux.pb_Com = PrepararPagina_(Me, PreferenciasDeUsuario, False, "./JsLibs/Paginas/JSSelectorEmpleados.js", False, False, False, 0, True)
            If Me.cCom Is Nothing Then Call TrataError("WFProceso.Page_load: No se pueden cargar los datos globales de la aplicación")

            'Leer parámetros de configuración del selector
            Me.pMostrarExEmpleados = cCom.Habilitado("CONFIG_SELECTOR_DE_EMPLEADOS_MOSTRARBAJAS")
            Me.pSelectorVerFavoritos = cCom.Habilitado("CONFIG_SELECTOR_DE_EMPLEADOS_FAVORITOS")
            Me.pSelectorVerOrganigrama = cCom.Habilitado("CONFIG_SELECTOR_DE_EMPLEADOS_ORGANIGRAMA")

            'Carga de datos
            Me.pIdentif = "WFSelectorEmpleados" & Request.QueryString("identif")
            Me.pAux.vSesionName = Me.pIdentif

            'Recuperamos el Id de la agenda para recuperar el proceso
            Me.pIdAgenda = Request.QueryString("agenda")
            ' CType turns the numeric query text into the mode enum. Text that does not convert
            ' throws, and the catch below logs it.
            Me.pModo = CType(Request.QueryString("modo"), cAuxProceso.eModoDeUsarElSelectorDeEmpleados)
            Me.pVariableSesionIntercambioEmpleado = Request.QueryString("DatoEmpleado")

            ' An absent query value leaves the hidden field empty rather than Nothing; a present
            ' value is copied as it is.
            If (Request.QueryString("campoforzarpostback") Is Nothing) Then
                Me.HiddenCampoForzarPostback.Value = ""
            Else
                Me.HiddenCampoForzarPostback.Value = Request.QueryString("campoforzarpostback")

            End If

            ' The first request builds the initial list and the tree. Postbacks instead restore
            ' the state saved in session at the last Unload.
            If Not Page.IsPostBack Then
                CargarEmpleadoInicial()
                CargarListaInicialDeUsuariosYAreas()
            Else
                RecuperarDatosTrasPostback()
            End If

            ' These three calls run on every request because the group links, the results table
            ' and the selection labels are created in code. The group links must exist at this
            ' point for their click handlers to fire.
            CargarGrupos()
            CargarEmpleados(pAux.pUltimaListaEmpleados)
            CargarEmpleadoSeleccionado()

            ' pre busqueda de usuarios mediante parametro tipo texto
            Dim parametro_prebusqueda As String = Request.QueryString("prebusqueda")

            ' The pre-search runs only on the first request. It reuses the normal search, so any
            ' allowed-list restriction still applies.
            If Not IsNull(parametro_prebusqueda) And Not IsPostBack Then
                Me.TextBoxBuscarDialog.Text = parametro_prebusqueda
                Aux_Buscar()
            End If

            ' PresentacionPagina also attaches the tab button click handlers, so it must stay
            ' inside Load, before the postback event phase.
            Call PresentacionPagina()
        Catch ex As Exception
        LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, Mybody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' PreRender comes after the click handlers, so the view index they write into
    ''' HiddenElementoVisible picks the visible view: 0 after area loads, 1 for search, 2 for
    ''' groups. When the field is empty, the default is view 0 with the org chart and view 1 without
    ''' it.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If (IsNull(HiddenElementoVisible.Value)) Then
            MultiViewSelectorEmpleados.ActiveViewIndex = IIf(Me.pSelectorVerOrganigrama, 0, 1)
        Else
            MultiViewSelectorEmpleados.ActiveViewIndex = Val(HiddenElementoVisible.Value)
        End If

    End Sub


    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
    End Sub

    ''' <summary>
    ''' State survives between requests only through session. It is stored here and removed again on
    ''' restore, unless accepting or an error set SwichOff to "1", in which case it is discarded.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        'Guardar los datos auxiliares en la session
        If Me.SwichOff.Value <> "1" Then
            Session(Me.pIdentif) = Me.pAux
        Else
            Session.Remove(Me.pIdentif)
        End If

		SalirDeLaPagina(Me.pAux.pb_Com, Session)
    End Sub

    ''' <summary>
    ''' Restores the state saved by the previous Unload. If the session entry is gone, the fresh
    ''' pAux from the field initializer stays, so the list and the selection start empty.
    ''' </summary>
    Protected Sub RecuperarDatosTrasPostback()

        Dim pAuxAux_ As cWFSelectorEmpleadosAux_ = Session(Me.pIdentif)
        If pAuxAux_ Is Nothing Then
            Exit Sub
        End If
        Me.pAux = pAuxAux_
        Me.pAux.ReabrirBD_()
        Me.pAux.vSesionName = Me.pIdentif 'Si no saldrá al salir de la página
        ' A restricted mode decided on the first request keeps the org chart hidden.
        Me.pSelectorVerOrganigrama = Me.pSelectorVerOrganigrama And Me.pAux.pSelectorVerOrganigrama
        ' Traducir is re-read from the query string on each postback and overrides the value saved
        ' with the restored context.
        Me.pAux.pb_Com.Traducir = Request.QueryString("traducir")
        ' Removed right after reading, so session holds no copy during the request; Page_Unload
        ' writes the current copy back.
        Session.Remove(Me.pIdentif)
    End Sub
#End Region

#Region "Estilos y textos"

    ''' <summary>
    ''' Runs on every request after the lists are loaded, so it shows or hides buttons according to
    ''' the current flags and the current selection.
    ''' </summary>
    Public Sub PresentacionPagina()
        'Formateo De Texto
        DivCabecera.InnerText = cCom.GetWord("¬Selector de empleados", Nothing)

#Region "Botonera"
        Me.TabButtonAceptar.Style("display") = "inline"
        Me.TabButtonAceptar.ToolTip = cCom.GetWord("¬Aceptar", Nothing)
        ' Each tab button gets two CSS rules appended, one for the normal icon and one for the
        ' :hover icon, both keyed by the button's server ID.
        DynamicStyles.InnerHtml &= "#" & TabButtonAceptar.ID & " { background:url('" & cAppIco.UrlIcoXNombre("selector_aceptar.gif", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml &= "#" & TabButtonAceptar.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("selector_aceptar_hover.gif", cCom) & "') no-repeat scroll center center; } "
        ' Handlers added with AddHandler are not remembered between requests. They are attached
        ' again here each time, before the event phase.
        AddHandler TabButtonAceptar.Click, AddressOf ButtonAceptarEmpleado_Click
        TabButtonAceptar.CssClass = " btn btn-plan navbar-btn "
        ' With the org chart hidden, the "my area" button is taken out of the control tree so it
        ' cannot raise a click, and the view holding the tree is emptied.
        If Not Me.pSelectorVerOrganigrama Then
            Me.TabButtonMiArea.Style("display") = "none"
            Me.TabButtonMiArea.Parent.Controls.Remove(Me.TabButtonMiArea)
            Me.ViewTreeViewAreas.Controls.Clear()

        Else
            Me.TabButtonMiArea.Style("display") = "inline"
            Me.TabButtonMiArea.CssClass = " btn btn-plan navbar-btn "
            Me.TabButtonMiArea.ToolTip = cCom.GetWord("¬Mi área", Nothing)
            DynamicStyles.InnerHtml &= "#" & TabButtonMiArea.ID & " { background:url('" & cAppIco.UrlIcoXNombre("selector_miarea.gif", cCom) & "') no-repeat scroll center center; } "
            DynamicStyles.InnerHtml &= "#" & TabButtonMiArea.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("selector_miarea_hover.gif", cCom) & "') no-repeat scroll center center; } "
            AddHandler Me.TabButtonMiArea.Click, AddressOf ImageButtonMiArea_Click
        End If

        Me.TabButtonBuscar.Style("display") = "inline"
        Me.TabButtonBuscar.CssClass = " btn btn-plan navbar-btn "
        Me.TabButtonBuscar.ToolTip = cCom.GetWord("¬Buscar", Nothing)
        DynamicStyles.InnerHtml &= "#" & TabButtonBuscar.ID & " { background:url('" & cAppIco.UrlIcoXNombre("selector_buscar.gif", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml &= "#" & TabButtonBuscar.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("selector_buscar_hover.gif", cCom) & "') no-repeat scroll center center; } "
        AddHandler TabButtonBuscar.Click, AddressOf ImageButtonBuscar_Click

        ' Groups follow the same pattern: the tab is hidden and its view emptied when favorites
        ' are disabled by configuration.
        If Not Me.pSelectorVerFavoritos Then
            Me.TabButtonMisGrupos.Style("display") = "none"
            Me.ViewGestionDeGrupos.Controls.Clear()
        Else
            Me.TabButtonMisGrupos.Style("display") = "inline"
            Me.TabButtonMisGrupos.CssClass = " btn btn-plan navbar-btn "
            Me.TabButtonMisGrupos.ToolTip = cCom.GetWord("¬Misgrupos", Nothing)
            DynamicStyles.InnerHtml &= "#" & TabButtonMisGrupos.ID & " { background:url('" & cAppIco.UrlIcoXNombre("selector_favoritos.gif", cCom) & "') no-repeat scroll center center; } "
            DynamicStyles.InnerHtml &= "#" & TabButtonMisGrupos.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("selector_favoritos_hover.gif", cCom) & "') no-repeat scroll center center; } "
            AddHandler TabButtonMisGrupos.Click, AddressOf ImageButtonMisGrupos_Click
        End If

        Me.TabButtonCancelar.Style("display") = "inline"
        Me.TabButtonCancelar.Attributes("class") = " btn btn-plan navbar-btn "
        Me.TabButtonCancelar.Attributes("title") = cCom.GetWord("¬Cancelar", Nothing)
        DynamicStyles.InnerHtml &= "#" & TabButtonCancelar.ID & " { background:url('" & cAppIco.UrlIcoXNombre("selector_cancelar.gif", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml &= "#" & TabButtonCancelar.ID & ":hover { background:url('" & cAppIco.UrlIcoXNombre("selector_cancelar_hover.gif", cCom) & "') no-repeat scroll center center; } "
        ' Cancel only runs client script and does not post back. Nothing on the server runs, and
        ' the state saved at the last Unload stays in session.
        TabButtonCancelar.Attributes("onclick") = "javascript:CerrarVentanaModal();"

#End Region

        Me.WFSelectorEmpleados_ImgMostrarExEmpleados.Alt = Me.cCom.GetWord("¬Mostrar Exempleados", Nothing)
        Me.CheckBoxExempleados.Attributes("title") = Me.WFSelectorEmpleados_ImgMostrarExEmpleados.Alt
        Me.WFSelectorEmpleados_ImgMostrarExEmpleados.Attributes("title") = Me.WFSelectorEmpleados_ImgMostrarExEmpleados.Alt

        Me.WFSelectorEmpleados_ImgMostrarExEmpleados.Src = cAppIco.UrlIcoXNombre("selector_usuario_baja.gif", cCom)
        Me.WFSelectorEmpleados_TxtMostrarExEmpleados.InnerText = Me.cCom.GetWord("¬Incluir usuarios de baja", Nothing)
        Me.WFSelectorEmpleados_TxtMostrarExEmpleados.Attributes("class") = " PWLabel "

        Me.TxtBuscarPor.InnerText = Me.cCom.GetWord("¬Buscar por nombre, apellidos, puesto o DNI", Nothing)
        Me.BtnBuscar.Attributes("title") = Me.cCom.GetWord("¬Buscar", Nothing)
        Me.BtnBuscar.Attributes("class") = " btn btn-default PWButton "
        Me.TxtButtonAceptarBusqueda.InnerText = Me.cCom.GetWord("¬Buscar", Nothing)
        Me.ImgButtonAceptarBusqueda.Src = cAppIco.UrlIcoXNombre("selector_btn_buscar.gif", cCom)
        ' The visible search button forwards its click to the hidden server button
        ' HdnButtonAceptarBusqueda, whose server handler runs the search.
        Me.BtnBuscar.Attributes("onclick") = "document.getElementById('" & Me.HdnButtonAceptarBusqueda.ID & "').click();"

        Me.TxtGrupos.InnerText = Me.cCom.GetWord("¬Grupos", Nothing)
        Me.TxtButtonEliminarBusqueda.InnerText = Me.cCom.GetWord("¬Eliminar grupo", Nothing)
        Me.BtnEliminarGrupo.Attributes("title") = Me.cCom.GetWord("¬Eliminar grupo", Nothing)
        Me.ImgButtonEliminarGrupo.Attributes("onclick") = "document.getElementById('" & Me.HdnButtonEliminarGrupo.ID & "').click();"
        ' Both confirmation texts are escaped for a JavaScript alert before being placed in the
        ' call. If ConfirmarEliminacionDeGrupo returns false, the postback is cancelled.
        Me.HdnButtonEliminarGrupo.OnClientClick = "return ConfirmarEliminacionDeGrupo('" &
            _Comunes.cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(Me.cCom.GetWord("¬Se va a eliminar el grupo", Nothing)) & "','" &
            _Comunes.cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(Me.cCom.GetWord("¬Esta operación no podrá deshacerse", Nothing)) & "');"
        Me.ImgButtonEliminarGrupo.Src = cAppIco.UrlIcoXNombre("selector_btn_borrargrupo.gif", cCom)


        Me.BtnAniadirAlGrupo.Attributes("title") = Me.cCom.GetWord("¬Añadir al grupo", Nothing)
        Me.ButtonAniadirAlGrupo.Text = Me.cCom.GetWord("¬Añadir al grupo", Nothing)
        Me.ButtonAniadirAlGrupo.CssClass = " btn btn-default PWButton "
        Me.BtnSacarDelGrupo.Attributes("title") = Me.cCom.GetWord("¬Sacar del grupo", Nothing)
        Me.ButtonSacarDelGrupo.Text = Me.cCom.GetWord("¬Sacar del grupo", Nothing)
        Me.ButtonSacarDelGrupo.CssClass = " btn btn-default PWButton "
        Dim MensajeDelBotonSacarGrupo As String
        ' The removal confirmation needs the employee's name, so it is set only when an employee
        ' is selected; otherwise OnClientClick is left as it was.
        If Not Me.pAux.pEmpleadoSeleccionado Is Nothing Then
            MensajeDelBotonSacarGrupo = Me.cCom.GetWord("¬se va a quitar del grupo a", Nothing) & " " & Me.pAux.pEmpleadoSeleccionado.NombreCompleto
            Me.ButtonSacarDelGrupo.OnClientClick = " return confirm(" & Str2JavascriptParametro(MensajeDelBotonSacarGrupo, "'") & ");"
        End If

        Me.TXTNombreGrupo.InnerText = Me.cCom.GetWord("¬Nombre", Nothing)
        Me.TxtButtonNuevoGrupo.InnerText = Me.cCom.GetWord("¬Nuevo grupo", Nothing)
        Me.BtnNuevoGrupo.Attributes("title") = Me.cCom.GetWord("¬Nuevo grupo", Nothing)
        Me.ImgNuevoGrupo.Src = cAppIco.UrlIcoXNombre("selector_btn_aniadirgrupo.gif", cCom)
        Me.BtnNuevoGrupo.Attributes("onclick") = "document.getElementById('" & Me.HdnButtonNuevoGrupo.ID & "').click();"
        Me.TextBoxNombreNuevoGrupo.CssClass = " form-control PWTextBox "

        ' The ex-employee span follows the configuration flag only. The checkbox's enabled state
        ' is set separately in CargarEmpleadoInicial.
        If Not Me.pMostrarExEmpleados Then
            WFSelectorEmpleados_SpanExEmpleados.Style("display") = "none"
        Else
            WFSelectorEmpleados_SpanExEmpleados.Style("display") = "inline"
        End If

    End Sub

#End Region

#Region " Funcionalidades de la Página "

    ''' <summary>
    ''' Busca el código del empleado a cargar si se ha indicado una variable de intercambio
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarEmpleadoInicial()
        ' The exchange variable is optional. Without the query value, or without a session entry
        ' of that name, nothing is preloaded.
        If Not Me.pVariableSesionIntercambioEmpleado Is Nothing AndAlso
            Not Session(Me.pVariableSesionIntercambioEmpleado) Is Nothing Then
            ' Only SelectEmpleado turns the incoming employee into the current selection. In the
            ' other modes it is kept in pRefEmpleado, and the ex-employee checkbox is locked
            ' unchecked, so inactive employees stay out of the list.
            If Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectEmpleado Then
                Me.pRefEmpleado = pAuxObj2Empleado(Session(Me.pVariableSesionIntercambioEmpleado))
                If Not Me.pRefEmpleado Is Nothing Then
                    Me.pAux.pEmpleadoSeleccionado = Me.pRefEmpleado
                End If
            Else
                Me.pRefEmpleado = pAuxObj2Empleado(Session(Me.pVariableSesionIntercambioEmpleado))
                Me.CheckBoxExempleados.Enabled = False
                Me.CheckBoxExempleados.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Convierte cualquier tipo de empleado(cEmpleado o string o nulo) a cEmpleado
    ''' </summary>
    ''' <param name="Obj"></param>
    ''' <remarks></remarks>
    Protected Function pAuxObj2Empleado(ByVal Obj As Object) As cEmpleado
        ' An existing cEmpleado is returned as it is. Any other value is turned to text and read
        ' as a contract id, e.g. "1234" loads the employee of contract 1234. Nothing as input, or
        ' a failed load, gives Nothing.
        If Obj Is Nothing Then Return Nothing
        If TypeOf Obj Is cEmpleado Then Return CType(Obj, cEmpleado)
        Dim RefEmpleado_ As New cEmpleado(Me.cCom)
        If RefEmpleado_.LoadXContrato(Obj.ToString) Then Return RefEmpleado_
        Return Nothing
    End Function


    ''' <summary>
    ''' Carga el empleado seleccionado y muestra sus datos
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarEmpleadoSeleccionado()

        ' With no selection, the accept button and the group tools are hidden, so nothing can be
        ' accepted or grouped.
        If pAux.pEmpleadoSeleccionado Is Nothing Then
            WFSelectorEmpleados_EmpleadoSeleccionado.InnerText = cCom.GetWord("¬Ningun empleado seleccionado", Nothing)
            DropDownListGrupos.Style("display") = "none"
            DivAgregarSacarDeGrupos.Style("display") = "none"
            TabButtonAceptar.Style("display") = "none"
        Else
            ' The icon for the selection shows whether the employee is active or has left.
            WFSelectorEmpleados_EmpleadoSeleccionado.Style("background-image") = "url('" & cAppIco.UrlIcoXNombre(IIf(pAux.pEmpleadoSeleccionado.Activo, "selector_seleccionado_activo.gif", "selector_usuario_baja.gif"), cCom) & "')"
            WFSelectorEmpleados_EmpleadoSeleccionado.InnerText = pAux.pEmpleadoSeleccionado.NombreCompleto
            TabButtonAceptar.Style("display") = "inline"
            DivAgregarSacarDeGrupos.Style("display") = "inline"
            ' The group list is built only when the user owns at least one group. Its values use
            ' the codes the add and remove handlers expect: "-1" is the placeholder, "0" is
            ' favorites, and any other value is a group id.
            If Me.cCom.MiEmpleadoObject.GruposContrato(False).Count > 0 Then
                DropDownListGrupos.Style("display") = "inline"
                DropDownListGrupos.Items.Clear()
                DropDownListGrupos.Items.Add(New ListItem("--" & cCom.GetWord("¬Grupos", Nothing) & "--", -1))
                DropDownListGrupos.Items.Add(New ListItem(cCom.GetWord("¬Favoritos", Nothing), 0))

                For Each GrupUsuario As cGrupoContrato In cCom.MiEmpleadoObject.GruposContrato(False)
                    DropDownListGrupos.Items.Add(New ListItem(GrupUsuario.Nombre, GrupUsuario.Id))
                Next
            End If
            TextoAgregarAGrupo.InnerHtml = Str2InnerHtmlEncode(cCom.GetWord("¬Agregar o sacar de un grupo a", Nothing)) & "&nbsp;<b>" & Str2InnerHtmlEncode(pAux.pEmpleadoSeleccionado.NombreCompleto) & "</b> "
        End If

        ' Called last so the highlighted row matches the selection just loaded.
        AjustarEstiloResultadoSeleccionado()
    End Sub

    ''' <summary>
    ''' Re-applies the alternating row classes and marks the selected employee's row. It matches row
    ''' IDs of the form "TR" plus the contract id, e.g. "TR1234".
    ''' </summary>
    Protected Sub AjustarEstiloResultadoSeleccionado()
        'Aplicar classes al resultado seleccionado, o sea, la fila seleccionada
        Dim TableListaResultados As Table = CType(DivListaResultados.FindControl("TableListaResultados"), Table)
        Dim FilaParImpar As Boolean
        Dim esLaPrimerFila As Boolean
        ' Nothing is done when the table was not built, as happens when CargarEmpleados received
        ' no list.
        If TableListaResultados Is Nothing Then Exit Sub
        FilaParImpar = True
        esLaPrimerFila = True
        For Each Fila As TableRow In TableListaResultados.Rows
            If esLaPrimerFila Then
                esLaPrimerFila = False 'La primera siempre será la cabecera
            Else
                Fila.CssClass = Microsoft.VisualBasic.IIf(FilaParImpar, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ")
                FilaParImpar = Not FilaParImpar
                ' The selected row's class replaces its alternating class, so that row loses
                ' PWTableRow1 or PWTableRow2.
                If Not Me.pAux.pEmpleadoSeleccionado Is Nothing AndAlso Fila.ID = "TR" & Me.pAux.pEmpleadoSeleccionado.IDContrato Then
                    Fila.CssClass = " active "
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cargas la lista de grupos
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarGrupos()

        ' Rebuilt on every request and after each group change. This keeps its LinkButtons
        ' available for event dispatch and keeps the active entry in line with
        ' HiddenGrupoSeleccionado.
        Try
            'Sólo reflejamos la opción de preferencias podemos realizar el algún proceso
            If Not Me.pSelectorVerFavoritos Then Exit Sub

            GestionGrupos_Lista.Controls.Clear()

            ' With no groups, the panel shows a message instead of the favorites entry, so this
            ' panel offers favorites only when at least one group exists.
            If Me.cCom.MiEmpleadoObject.GruposContrato(False).Count = 0 Then
                GestionGrupos_Lista.InnerText = cCom.GetWord("¬No hay grupos", Nothing)
                Exit Sub
            End If

            Dim myli As HtmlGenericControl
            Dim LinkBtn As LinkButton
            myli = New HtmlGenericControl("li")
            ' Favorites always uses the id "0": the list item is "TRGRUPO_0" and the link is
            ' "GRUPO_0". The same "0" is what ButtonEliminarGrupo_Click refuses to delete.
            myli.ID = "TRGRUPO_" & "0"
            myli.Attributes("class") = Microsoft.VisualBasic.IIf(Me.HiddenGrupoSeleccionado.Value = "0", " active ", String.Empty)
            myli.Style("background-image") = cAppIco.UrlIcoXNombre("selector_ico_favoritos.gif", cCom)
            LinkBtn = New LinkButton()
            LinkBtn.ID = "GRUPO_" & "0"
            LinkBtn.Text = cCom.GetWord("¬Favoritos", Nothing)

            LinkBtn.OnClientClick = "javascript:PantallaEnEspera('');"
            ' Favorites has its own handler. Every real group shares LinkButtonGrupo_Click, which
            ' reads the group id back from the link's ID.
            AddHandler LinkBtn.Click, AddressOf ImageButtonFavoritos_Click

            myli.Controls.Add(LinkBtn)

            GestionGrupos_Lista.Controls.Add(myli)

            For Each grupo As cGrupoContrato In Me.cCom.MiEmpleadoObject.GruposContrato(False)
                myli = New HtmlGenericControl("li")
                myli.ID = "TRGRUPO_" & grupo.Id
                myli.Attributes("class") = Microsoft.VisualBasic.IIf(Me.HiddenGrupoSeleccionado.Value = grupo.Id, " active ", String.Empty)
                myli.Style("background-image") = cAppIco.UrlIcoXNombre("selector_ico_grupo.gif", cCom)
                LinkBtn = New LinkButton()
                ' The link ID is "GRUPO_" plus the group id, e.g. "GRUPO_7". LinkButtonGrupo_Click
                ' strips the prefix to get "7" back.
                LinkBtn.ID = "GRUPO_" & grupo.Id

                ' The group name is HTML-encoded because LinkButton.Text is rendered as markup.
                LinkBtn.Text = Str2InnerHtmlEncode(grupo.Nombre)
                LinkBtn.OnClientClick = "javascript:PantallaEnEspera('');"
                AddHandler LinkBtn.Click, AddressOf LinkButtonGrupo_Click


                myli.Controls.Add(LinkBtn)

                GestionGrupos_Lista.Controls.Add(myli)

            Next

        Catch ex As Exception
        LogExcepcionYAlert(Me, ex, cCom, "CargarGrupos", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Carga de empleados inicial.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarListaInicialDeUsuariosYAreas()

        ' These query values choose the source of the first list; "rol", "area" and "grupo" are
        ' each used according to pModo below.
        Dim Rol_ As String = Request.QueryString("rol")
        Dim IdAreaOrigen As String = Request.QueryString("area")
        Dim IdGrupoOrigen As String = Request.QueryString("grupo")

        'En el caso de pasarse helpers como parámetro los recuperamos de la session
        Dim ParametroDeUnUso As Object = Session("ParametroDeUnUso") 'No hay control de errores si no le ha llegado el valor

        ' A one-shot session value names a restriction. It applies only in SelectEmpleado mode
        ' without a role, and it is removed after reading, so the next opening of the dialog
        ' starts unrestricted unless it is set again.
        If Not IsNull(ParametroDeUnUso) AndAlso (Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectEmpleado And IsNull(Rol_)) Then
            Me.pSelectorVerOrganigrama = False
            Try
                Dim NombreRestriccion As String = Session("ParametroDeUnUso")
                Session.Remove("ParametroDeUnUso")
                ' The first column of each row is read as a contract id. A missing value gives -1
                ' and is skipped, as is 0, so rows 12, 0 and 35 give "12,35".
                Dim ListaUsuariosPermitidos As New _Comunes.cSelect_(Me.cCom.BaseDatos, NombreRestriccion)
                Dim ConComaParaSelect As String = String.Empty
                Dim ListaDeUsuariosPermitidos As New StringBuilder
                Dim IdContrato As Integer = 0
                While Not ListaUsuariosPermitidos.EOF
                    IdContrato = ListaUsuariosPermitidos.CampoNumSiExiste(0, -1)
                    If IdContrato > 0 Then
                        ListaDeUsuariosPermitidos.Append(ConComaParaSelect & IdContrato.ToString)
                        ConComaParaSelect = ","
                    End If
                    ListaUsuariosPermitidos.MoveNext()
                End While
                Me.pAux.pListaUsuariosPermitidos = ListaDeUsuariosPermitidos.ToString
                ' The initial list comes from the search call with empty text and the allowed list
                ' just built. Later searches pass the same list.
                Me.pAux.pUltimaListaEmpleados = _Apunte.cEmpleado.EmpleadosXTextoBusqueda(Me.cCom, String.Empty, True, Me.pAux.pListaUsuariosPermitidos, -1, "full")
            Catch ex As Exception
                ' Any failure in this block goes to TrataError, which discards the saved state.
                TrataError(ex.Message)
            End Try
        Else
            ' Area mode lists the employees of one area and hides the org chart. The area id must
            ' be numeric.
            If Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectXArea Then

                Me.pSelectorVerOrganigrama = False
                ' The list is loaded only when none exists yet.
                If pAux.pUltimaListaEmpleados Is Nothing Then
                    If IsNull(IdAreaOrigen) Or Not IsNumeric(IdAreaOrigen) Then
                        TrataError(Me.cCom.GetWord("¬No se ha indicado el Area", Nothing))
                    End If
                    Me.pAux.pUltimaListaEmpleados = _Apunte.cEmpleado.EmpleadosXArea(Me.cCom, IdAreaOrigen, True, "full")
                End If
            End If


            'La llamada para seleccionar por grupos usando reunión como llave no está disponible todavia (se necesita optimizar código y consultas)
            If Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectXGrupoIdReunion Then

                ' Group mode loads the role group by id and collects the employees of its
                ' contracts.
                Me.pSelectorVerOrganigrama = False
                If pAux.pUltimaListaEmpleados Is Nothing Then
                    If IsNull(IdGrupoOrigen) Or Not IsNumeric(IdGrupoOrigen) Then
                        TrataError(Me.cCom.GetWord("¬No se ha indicado el Grupo", Nothing))
                    End If

                    Dim InstanciaDelGrupo As New _Apunte.cGrupoRoles(Me.cCom)
                    'Cargamos la instancia del grupo a otorgar
                    If Not InstanciaDelGrupo.LoadXId(IdGrupoOrigen, Nothing) Then
                        TrataError(Me.cCom.GetWord("¬Error al Cargar los datos del grupo", Nothing))
                    End If

                    pAux.pUltimaListaEmpleados = New Collection
                    Dim EmpleadoDelRol As cEmpleado
                    For Each Contrato As cContratoRolInfo In InstanciaDelGrupo.ContratosRol
                        ' The list is keyed by contract id, so a contract that appears twice in
                        ' the group is loaded and shown once. Contracts whose load fails are left
                        ' out.
                        If Not pAux.pUltimaListaEmpleados.Contains(Contrato.IdContrato) Then
                            EmpleadoDelRol = New cEmpleado(Me.cCom)
                            If EmpleadoDelRol.LoadXContrato(Contrato.IdContrato) Then
                                pAux.pUltimaListaEmpleados.Add(EmpleadoDelRol, EmpleadoDelRol.IDContrato)
                            End If
                        End If
                    Next

                End If
            End If

            ' Role mode builds the list the same way from the role's contracts. The role object
            ' comes from GetApropiateRolObject without a process.
            If Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectXRol Then

                Me.pSelectorVerOrganigrama = False
                If pAux.pUltimaListaEmpleados Is Nothing Then
                    If IsNull(Rol_) Or Not IsNumeric(Rol_) Then
                        TrataError(Me.cCom.GetWord("¬No se ha indicado el Rol", Nothing))
                    End If

                    'Miramos si existe el Proceso; si no se crea una instancia del rol directamente
                    Dim RefRol As _Apunte.cCatalogRol = _Apunte.cCatalogRol.GetApropiateRolObject(Me.cCom, Rol_, Nothing)

                    'Obtenemos la información del rol y generamos las referencias a los contratos de los empleados asociados
                    If Not RefRol.LoadXId(Rol_) Then
                        TrataError(Me.cCom.GetWord("¬Error al Cargar los datos del rol", Nothing))
                    End If
                    Me.pAux.pUltimaListaEmpleados = New Collection
                    Dim EmpleadoDelRol As cEmpleado
                    For Each Contrato As cContratoRolInfo In RefRol.ContratosRol

                        'Esta protección no es real ya que no podíamos controlar que pudiera cambiar la estructura de la tabla relaciones Rol-empleados
                        'y que no se borrar cuando se borra el empleado
                        If Not Me.pAux.pUltimaListaEmpleados.Contains(Contrato.IdContrato) Then
                            EmpleadoDelRol = New cEmpleado(Me.cCom)
                            If EmpleadoDelRol.LoadXContrato(Contrato.IdContrato) Then
                                Me.pAux.pUltimaListaEmpleados.Add(EmpleadoDelRol, EmpleadoDelRol.IDContrato)
                            End If
                        End If
                    Next

                End If
            End If

            'En estos modos de uso se busca carga a los empleados que ya tienen asignado un rol parcial vigente
            If (Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectXRolParcial Or
                 Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectXDesignacionParcial Or
                 Me.pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectEmpleado) And Not IsNull(Rol_) And Not IsNull(Me.pIdAgenda) Then

                ' This branch needs both a role and an agenda id. The agenda id finds the process
                ' page's state in session, and the process taken from it is passed to the role
                ' lookup.
                Me.pSelectorVerOrganigrama = False
                'Nos recuperamos de la sesión el Proceso, ya que es necesario pasarselo a Rol.Load...
                Dim RefAux As cWFProcesoAux_ = Session("WFProceso" & Me.pIdAgenda)
                Dim RefProceso As _Apunte.cProceso = Nothing
                If RefAux IsNot Nothing Then
                    If RefAux.pAgenda IsNot Nothing Then
                        RefProceso = RefAux.pAgenda.Proceso
                    End If
                End If
                ' Only SelectEmpleado may go on without a process; in that case Nothing is passed
                ' to GetApropiateRolObject.
                If Me.pModo <> cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SelectEmpleado AndAlso RefProceso Is Nothing Then
                    TrataError(Me.cCom.GetWord("¬Error al Cargar los datos del rol", Nothing))
                End If

                If IsNull(Rol_) Or Not IsNumeric(Rol_) Then
                    TrataError(Me.cCom.GetWord("¬No se ha indicado el Rol", Nothing))
                End If
                'Obtenemos la información del rol y generamos las referencias a los contratos de los empleados asociados
                Try
                    'Los empleados a seleccionar tienen que ser los que tengan un acceso al Proceso
                    Dim RefRol As _Apunte.cCatalogRol = _Apunte.cCatalogRol.GetApropiateRolObject(Me.cCom, Rol_, RefProceso)
                    ' All of the role's contracts become the allowed list, e.g. contracts 5 and 9
                    ' give "5,9". The same list also limits later searches.
                    RefRol.LoadXId(Rol_)

                    Dim ListaDeUsuariosPermitidos As New StringBuilder
                    Dim ConComaParaSelect As String = String.Empty
                    For Each Contrato As cContratoRolInfo In RefRol.ContratosRol
                        ListaDeUsuariosPermitidos.Append(ConComaParaSelect & Contrato.IdContrato)
                        ConComaParaSelect = ","
                    Next
                    Me.pAux.pListaUsuariosPermitidos = ListaDeUsuariosPermitidos.ToString
                    Me.pAux.pUltimaListaEmpleados = _Apunte.cEmpleado.EmpleadosXTextoBusqueda(Me.cCom, String.Empty, True, Me.pAux.pListaUsuariosPermitidos, -1, "full")
                Catch ex As Exception
                    TrataError(Me.cCom.GetWord("¬Error al Cargar los datos del rol", Nothing) & vbNewLine & ex.Message)
                End Try
            End If

            ' With no restricted mode the org chart is used. The user's own area is the starting
            ' list, and the tree is built once, on this first request; later postbacks rely on the
            ' TreeView's view state for its nodes.
            If Me.pSelectorVerOrganigrama Then
                'Se muestra el área del usuario registrado si no hay otra lista cargada
                If pAux.pUltimaListaEmpleados Is Nothing Then
                    Me.pAux.pUltimaListaEmpleados = _Apunte.cEmpleado.EmpleadosXArea(Me.cCom, cCom.MiAreaId, True, "full")
                End If
                'Cargar el árbol de Areas
                CargarArbolAreas()
            End If

            ' Ensures the list is not Nothing after the first request, so the selection handler
            ' can call Contains on it.
            If pAux.pUltimaListaEmpleados Is Nothing Then
                pAux.pUltimaListaEmpleados = New Collection
            End If
        End If
        ' Stored in pAux so that later postbacks, through RecuperarDatosTrasPostback, keep the org
        ' chart hidden even when configuration would show it.
        Me.pAux.pSelectorVerOrganigrama = Me.pSelectorVerOrganigrama
    End Sub

    ''' <summary>
    ''' Cargar el árbol de areas
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarArbolAreas()

        Try
            If Not Me.pSelectorVerOrganigrama Then Exit Sub

            ' When the org chart has no root areas, the error is shown and the tree stays empty,
            ' including the fixed entries below.
            If cCom.OrganigramaAreas(False).AreasRaiz Is Nothing Then
                LogErrorYAlert(Me, cCom.GetWord("¬Error al Cargar las Áreas", Nothing), cCom, "CargarArbolAreas", Me, "MyBody")
                Exit Sub
            End If

            TreeViewAreas.Nodes.Clear()
            ' Areas come first, then the fixed entries in this order: my area, search, favorites
            ' and my groups when enabled, and all employees. Each value carries its prefix letter.
            Areas2TreeViewNodes(cCom.OrganigramaAreas(False).AreasRaiz, TreeViewAreas.Nodes)
            TreeViewAreas.Nodes.Add(New TreeNode(cCom.GetWord("¬Mi área", Nothing), PREFIJO_MIAREA, _Apunte.cAppIco.UrlIcoXNombre("selector_ico_miarea.gif", cCom)))
            TreeViewAreas.Nodes.Add(New TreeNode(cCom.GetWord("¬Buscar", Nothing), PREFIJO_BUSCAR, _Apunte.cAppIco.UrlIcoXNombre("selector_ico_buscar.gif", cCom)))
            If Me.pSelectorVerFavoritos Then
                TreeViewAreas.Nodes.Add(New TreeNode(cCom.GetWord("¬Favoritos", Nothing), PREFIJO_FAVORITOS, _Apunte.cAppIco.UrlIcoXNombre("selector_ico_favoritos.gif", cCom)))
                ' Each personal group becomes a child node whose value is "G" plus the group id;
                ' the parent node itself has the bare "G".
                Dim grupos As Collection = cCom.MiEmpleadoObject.GruposContrato(False)
                Dim Nodo As New TreeNode(cCom.GetWord("¬Misgrupos", Nothing), PREFIJO_GRUPO, _Apunte.cAppIco.UrlIcoXNombre("selector_ico_grupo.gif", cCom))

                If grupos IsNot Nothing Then
                    For Each grupo As cGrupoContrato In grupos
                        Nodo.ChildNodes.Add(New TreeNode(Str2InnerHtmlEncode(grupo.Nombre), PREFIJO_GRUPO & grupo.Id, _Apunte.cAppIco.UrlIcoXNombre("Vacio.gif", cCom)))
                    Next
                End If
                TreeViewAreas.Nodes.Add(Nodo)
            End If

            TreeViewAreas.Nodes.Add(New TreeNode(cCom.GetWord("¬Todos los empleados", Nothing), PREFIJO_TODOS, _Apunte.cAppIco.UrlIcoXNombre("network.gif", cCom)))
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargarArbolAreas", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Cargar los empleados.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CargarEmpleadosXArea(ByVal IdArea As String)
        ' Loads and shows one area. The list also becomes pAux's last list, so it survives the
        ' next postback.
        CargarEmpleados(_Apunte.cEmpleado.EmpleadosXArea(Me.cCom, IdArea, True, "full"))
    End Sub

    ''' <summary>
    ''' Carga los empleados de una lista en un control dado.
    ''' </summary>
    ''' <param name="ListaEmpleados">La lista de empleados a procesar.</param>
    ''' <remarks></remarks>
    Protected Sub CargarEmpleados(ByRef ListaEmpleados As Collection)

        Try
            ' Stored before any check, so a Nothing list leaves an empty remembered list and
            ' builds no table.
            pAux.pUltimaListaEmpleados = ListaEmpleados

            If pAux.pUltimaListaEmpleados Is Nothing Then pAux.pUltimaListaEmpleados = New Collection

            ' Column visibility comes from configuration and applies to the header and the rows
            ' alike, so both always have the same number of cells.
            Dim VerCampoPuesto As Boolean = cCom.EsVisible("SELECTOREMPLEADOS_PUESTO")
            Dim VerCampoArea As Boolean = cCom.EsVisible("SELECTOREMPLEADOS_AREA")


            If ListaEmpleados Is Nothing Then Exit Sub

            Dim TablaResultados As New Table()

            TablaResultados.ID = "TableListaResultados"

            TablaResultados.Style("width") = "100%"
            TablaResultados.Attributes("class") = " table table-condensed PWTable"

            Dim FilaParImpar As Boolean
            FilaParImpar = True

            'cabecera
            Dim CabezeraFila As New TableHeaderRow
            CabezeraFila.CssClass = " PWTableHeader "
            CabezeraFila.Cells.Add(NewHCell(String.Empty, "30px", " PWTableCellHeader "))
            CabezeraFila.Cells.Add(NewHCell(cCom.GetWord("¬Nombre", Nothing), "", " PWTableCellHeader "))
            If VerCampoPuesto Then
                CabezeraFila.Cells.Add(NewHCell(cCom.GetWord("¬Puesto", Nothing), "", " PWTableCellHeader "))
            End If

            If VerCampoArea Then
                CabezeraFila.Cells.Add(NewHCell(cCom.GetWord("¬Area", Nothing), "", " PWTableCellHeader "))
            End If

            TablaResultados.Rows.Add(CabezeraFila)

            ' An inactive employee is skipped when ex-employees are disabled by configuration or
            ' when the checkbox is unchecked. The row is shown only when both allow it.
            For Each Empleado As _Apunte.cEmpleado In pAux.pUltimaListaEmpleados
                If Not Empleado.Activo And Not pMostrarExEmpleados Then
                Else
                    If Not Empleado.Activo And Not CheckBoxExempleados.Checked Then
                    Else
                        Dim fila As New TableRow 'Empleado
                        ' Rows alternate between PWTableRow1 and PWTableRow2, starting with 1.
                        ' Skipped employees do not advance the alternation.
                        fila.CssClass = Microsoft.VisualBasic.IIf(FilaParImpar, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ")
                        fila.Style("cursor") = "pointer"
                        ' The row ID, "TR" plus the contract id (e.g. "TR1234"), is what
                        ' AjustarEstiloResultadoSeleccionado compares with the selection.
                        fila.ID = "TR" & Empleado.IDContrato
                        fila.Attributes("onclick") = "javascript:SeleccionarEmpleado(this);"

                        FilaParImpar = Not FilaParImpar

                        fila.Cells.Add(cUtilMisc.NewCell("<img src='" & cAppIco.UrlIcoXNombre(IIf(Empleado.Activo, "selector_usuario_activo.gif", "selector_usuario_baja.gif"), cCom) & "'/>", "30px", " PWTableCell "))
                        ' Names, positions and areas pass through GetWord and are HTML-encoded
                        ' before being written into the cells.
                        fila.Cells.Add(cUtilMisc.NewCell(Str2InnerHtmlEncode(cCom.GetWord(Empleado.NombreCompleto, Nothing)), "", " PWTableCell "))
                        If VerCampoPuesto Then
                            fila.Cells.Add(cUtilMisc.NewCell(Str2InnerHtmlEncode(cCom.GetWord(Empleado.NbPuesto, Nothing)), "", " PWTableCell "))
                        End If
                        If VerCampoArea Then
                            fila.Cells.Add(cUtilMisc.NewCell(Str2InnerHtmlEncode(cCom.GetWord(Empleado.NbArea, Nothing)), "", " PWTableCell "))
                        End If
                        TablaResultados.Rows.Add(fila)
                    End If
                End If
            Next

            ' Replacing the div's contents keeps a single table with the ID
            ' "TableListaResultados", which AjustarEstiloResultadoSeleccionado looks up.
            DivListaResultados.Controls.Clear()
            DivListaResultados.Controls.Add(TablaResultados)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargarEmpleados", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Crea recursivamente nodos de las Areas en los nodos del TreeView.
    ''' </summary>
    ''' <param name="Areas">Colección de areas.</param>
    ''' <param name="Nodes">Colección de nodos del tree.</param>
    ''' <remarks></remarks>
    Protected Sub Areas2TreeViewNodes(ByRef Areas As Collection, ByVal Nodes As TreeNodeCollection)
        ' Recursive. Each area adds a node whose value is "A" plus its id, then its subareas under
        ' that node. Areas at level 1 or less start open; deeper ones start closed.
        Try
            Dim Nodo As TreeNode
            For Each Area As _Apunte.cArea In Areas
                Nodo = New TreeNode(cCom.GetWord(Area.Nombre, Nothing), PREFIJO_AREA & Area.Id)
                Nodes.Add(Nodo)
                If Area.AreasInferiores(False).Count > 0 Then
                    Areas2TreeViewNodes(Area.AreasInferiores(False), Nodo.ChildNodes)
                End If
                If Area.Nivel <= 1 Then
                    Nodo.Expand()
                Else
                    Nodo.Collapse()
                End If
                ' A node is forced open when the user's area is one of its direct subareas, and
                ' the user's own area node is selected, so the tree opens at the user's position.
                If Area.AreasInferiores(False).Contains(cCom.MiAreaId) Then Nodo.Expand()

                If Area.Id = cCom.MiAreaId Then Nodo.Select()

            Next
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Areas2TreeViewNodes", Me, "MyBody")
        End Try
    End Sub

#End Region

#Region " Gestión de los eventos  "

    ''' <summary>
    ''' Evento de cambio de área seleccionada en el arbol.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub TreeViewAreas_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewAreas.SelectedNodeChanged
        Try
            ' The first character of the node value picks the action. The rest, when present, is
            ' the area or group id.
            Dim Valor As String = TreeViewAreas.SelectedValue
            Select Case Valor.Substring(0, 1)
                Case PREFIJO_AREA
                    ' For example, "A42" loads area "42".
                    CargarEmpleadosXArea(Valor.Replace(PREFIJO_AREA, ""))
                    Me.HiddenElementoVisible.Value = "0"
                Case PREFIJO_MIAREA
                    CargarEmpleadosXArea(cCom.MiAreaId)
                    Me.HiddenElementoVisible.Value = "0"
                Case PREFIJO_BUSCAR
                    ' Search only switches to the search view; the list stays until a search is
                    ' run.
                    Me.HiddenElementoVisible.Value = "1"
                Case PREFIJO_FAVORITOS
                    CargarEmpleados(cCom.MiEmpleadoObject.Leer_Favoritos(True))
                    Me.HiddenElementoVisible.Value = "2"
                Case PREFIJO_GRUPO

                    ' The bare "G" is the "my groups" parent and clears the group selection. "G7"
                    ' loads group 7's employees and records the group's id and name.
                    If Valor <> PREFIJO_GRUPO Then
                        CargarEmpleados(_Apunte.cEmpleado.EmpleadosXGrupoContrato(Me.cCom, Valor.Replace(PREFIJO_GRUPO, ""), True, "full"))
                        Me.HiddenGrupoSeleccionado.Value = Valor.Replace(PREFIJO_GRUPO, "")
                        Me.HiddenNombreGrupoSeleccionado.Value = CType(cCom.MiEmpleadoObject.GruposContrato(False).Item(Valor.Replace(PREFIJO_GRUPO, "")), cGrupoContrato).Nombre
                    Else
                        Me.HiddenGrupoSeleccionado.Value = ""
                        Me.HiddenNombreGrupoSeleccionado.Value = ""
                    End If
                    Me.HiddenElementoVisible.Value = "2"
                    ' The groups panel is rebuilt so its active entry follows the new
                    ' HiddenGrupoSeleccionado.
                    Call CargarGrupos()
                Case PREFIJO_TODOS
                    CargarEmpleados(_Apunte.cEmpleado.TodosLosEmpleados(Me.cCom, True, "full"))
                    Me.HiddenElementoVisible.Value = "0"
            End Select
        Catch ex As Exception
        LogExcepcionYAlert(Me, ex, cCom, "TreeViewAreas_SelectedNodeChanged", Me, Mybody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Evento botón de selección.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub BotonSeleccionar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BotonSeleccionar.Click
        Try
            ' HiddenIdSeleccionado carries a contract id; an empty value does nothing.
            If IsNull(HiddenIdSeleccionado.Value) Then Exit Sub

            ' The employee object already in the remembered list, keyed by contract id, is used
            ' first. Otherwise the employee is loaded, and a failed load leaves no selection,
            ' which Aux_AceptarEmpleado then reports.
            If Me.pAux.pUltimaListaEmpleados.Contains(HiddenIdSeleccionado.Value) Then
                Me.pAux.pEmpleadoSeleccionado = CType(Me.pAux.pUltimaListaEmpleados(HiddenIdSeleccionado.Value), cEmpleado)
            Else
                Me.pAux.pEmpleadoSeleccionado = New cEmpleado(Me.cCom)
                If Not Me.pAux.pEmpleadoSeleccionado.LoadXContrato(HiddenIdSeleccionado.Value) Then
                    Me.pAux.pEmpleadoSeleccionado = Nothing
                End If
            End If
            CargarEmpleadoSeleccionado()
            ' Selecting here accepts at once: the choice is written to the exchange variable and
            ' the state is dropped.
            Call Aux_AceptarEmpleado()
        Catch ex As Exception
        LogExcepcionYAlert(Me, ex, cCom, "BotonSeleccionar_Click", Me, Mybody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Asigna el empleado seleccionado a la variable de intercambio
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ButtonAceptarEmpleado_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Si no hay empleado seleccionado no se hace nada
            If pAux.pEmpleadoSeleccionado Is Nothing Then

                LogErrorYAlert(Me, cCom.GetWord("¬Debe seleccionar un empleado", Nothing), cCom, "ButtonAceptarEmpleado_Click", Me, "MyBody")

                Exit Sub
            End If

            'Actualiza la variable de sesión de intercambio
            Session(pVariableSesionIntercambioEmpleado) = DatoEmpleadoElegido()

            'Bandera para no guardar al salir de la página
            SwichOff.Value = "1"
            ' Together with SwichOff, this stops Page_Unload from saving state, so the next
            ' opening starts fresh.
            Session.Remove(Me.pIdentif)
        Catch ex As Exception
        LogExcepcionYAlert(Me, ex, cCom, "ButtonAceptarEmpleado_Click", Me, Mybody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Only switches to the search view; the search itself runs from the hidden search button.
    ''' </summary>
    Protected Sub ImageButtonBuscar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.HiddenElementoVisible.Value = "1"
    End Sub

    ''' <summary>
    ''' In the groups panel, favorites appears as group "0".
    ''' </summary>
    Protected Sub ImageButtonFavoritos_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            CargarEmpleados(cCom.MiEmpleadoObject.Leer_Favoritos(True))
            Me.HiddenElementoVisible.Value = "2"
            Me.HiddenGrupoSeleccionado.Value = "0"
            CargarGrupos()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonFavoritos_Click", Me, Mybody.ID)
        End Try

    End Sub
    Protected Sub ImageButtonMisGrupos_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.HiddenElementoVisible.Value = "2"
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonMisGrupos_Click", Me, Mybody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the user's own area and returns to the list view.
    ''' </summary>
    Protected Sub ImageButtonMiArea_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            CargarEmpleadosXArea(cCom.MiAreaId)
            Me.HiddenElementoVisible.Value = "0"
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonMiArea_Click", Me, Mybody.ID)
        End Try

    End Sub


    Protected Sub ImageButtonAceptarBusqueda_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HdnButtonAceptarBusqueda.Click
        Try
            Call Aux_Buscar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAceptarBusqueda_Click", Me, Mybody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' The group id comes from the link's ID, e.g. "GRUPO_7" gives "7". The same id looks up the
    ''' group's name in the user's cached groups.
    ''' </summary>
    Protected Sub LinkButtonGrupo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim IdGrupo As String
            IdGrupo = CType(sender, LinkButton).ID.Replace("GRUPO_", "")
            CargarEmpleados(_Apunte.cEmpleado.EmpleadosXGrupoContrato(Me.cCom, IdGrupo, True, "full"))
            Me.HiddenGrupoSeleccionado.Value = IdGrupo
            Me.HiddenNombreGrupoSeleccionado.Value = CType(cCom.MiEmpleadoObject.GruposContrato(False).Item(IdGrupo), cGrupoContrato).Nombre
            Me.HiddenElementoVisible.Value = "2"
            Call CargarGrupos()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "LinkButtonGrupo_Click", Me, Mybody.ID)
        End Try

    End Sub

    Protected Sub ButtonNuevoGrupo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HdnButtonNuevoGrupo.Click
        Try
            ' A blank or whitespace-only name creates nothing.
            If Me.TextBoxNombreNuevoGrupo.Text.Trim = "" Then Exit Sub

            Dim NuevoGrupo As New _Apunte.cGrupoContrato(cCom.BaseDatos)
            NuevoGrupo.Nombre = Me.TextBoxNombreNuevoGrupo.Text.Trim
            NuevoGrupo.IdContrato = cCom.MiContratoId
            ' The group is saved first, then added to the user's cached group collection under the
            ' Id it has after Save, so the panel includes it without a reload.
            NuevoGrupo.Save()

            cCom.MiEmpleadoObject.GruposContrato(False).Add(NuevoGrupo, NuevoGrupo.Id)
            Me.HiddenElementoVisible.Value = "2"

            ' The new group becomes the selected entry in the panel.
            Me.HiddenGrupoSeleccionado.Value = NuevoGrupo.Id
            Me.HiddenNombreGrupoSeleccionado.Value = NuevoGrupo.Nombre

            Me.TextBoxNombreNuevoGrupo.Text = ""

            Call CargarGrupos()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonNuevoGrupo_Click", Me, Mybody.ID)
        End Try
    End Sub

    Protected Sub ButtonEliminarGrupo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HdnButtonEliminarGrupo.Click
        Try
            ' An empty value means no group, and "0" means favorites; neither can be deleted.
            If Me.HiddenGrupoSeleccionado.Value = "" Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha indicado el Grupo", Nothing), cCom, "ButtonEliminarGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            If Me.HiddenGrupoSeleccionado.Value = "0" Then
                LogErrorYAlert(Me, cCom.GetWord("¬Favoritos no puede borrarse", Nothing), cCom, "ButtonEliminarGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            Dim GrupoABorrar As _Apunte.cGrupoContrato
            GrupoABorrar = cCom.MiEmpleadoObject.GruposContrato(False).Item(Me.HiddenGrupoSeleccionado.Value)
            ' The cached collection and the drop-down are changed only after Delete succeeds.
            If Not GrupoABorrar.Delete Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha podido borrar el grupo", Nothing), cCom, "ButtonEliminarGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            If cCom.MiEmpleadoObject.GruposContrato(False).Contains(Me.HiddenGrupoSeleccionado.Value) Then
                cCom.MiEmpleadoObject.GruposContrato(False).Remove(Me.HiddenGrupoSeleccionado.Value)
            End If
            Dim ElementoDelCombo As ListItem
            For Each ElementoDelCombo In Me.DropDownListGrupos.Items
                If ElementoDelCombo.Value = Me.HiddenGrupoSeleccionado.Value Then
                    Me.DropDownListGrupos.Items.Remove(ElementoDelCombo)
                    ' Stops right after Remove, because the For Each loop cannot continue over a
                    ' list that has just changed.
                    Exit For
                End If
            Next


            Me.HiddenGrupoSeleccionado.Value = ""
            Me.HiddenNombreGrupoSeleccionado.Value = ""

            Call CargarGrupos()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonEliminarGrupo_Click", Me, Mybody.ID)
        End Try
    End Sub

    Protected Sub ImageButtonAniadirAlGrupo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAniadirAlGrupo.Click
        Try

            ' Adding needs a selected employee; without one, the user is alerted and nothing
            ' changes.
            If Me.pAux.pEmpleadoSeleccionado Is Nothing Then
                LogErrorYAlert(Me, cCom.GetWord("¬Debe seleccionar un empleado", Nothing), cCom, "ImageButtonAniadirAlGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            ' The group is read from the hidden field using the drop-down's codes. "0" is
            ' favorites, "-1" is none, and any other value is a group id that must exist among the
            ' user's groups.
            Dim Valor As String = Me.HiddenDropDownListGruposSelected.Value

            If Valor = "0" Then
                cCom.MiEmpleadoObject.AgregarAFavoritos(Me.pAux.pEmpleadoSeleccionado.IDContrato)
                cUtilMisc.sMensajeAlert(Me.pAux.pEmpleadoSeleccionado.NombreCompleto & "  " & cCom.GetWord("¬se ha agregado a favoritos", Nothing), String.Empty, _Apunte.cApunteGen.eTiposDeAlert.Information, Me, "MyBody")
                Exit Sub
            End If

            If Valor = "-1" Or Not cCom.MiEmpleadoObject.GruposContrato(False).Contains(Valor) Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha indicado el Grupo", Nothing), cCom, "ImageButtonAniadirAlGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            Dim RefGrupo As _Apunte.cGrupoContrato = cCom.MiEmpleadoObject.GruposContrato(False).Item(Valor)

            If Not RefGrupo.AgregarAlGrupo(Me.pAux.pEmpleadoSeleccionado.IDContrato) Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha podido realizar la operación", Nothing), cCom, "ImageButtonAniadirAlGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            ' After a group add succeeds, the employee is also added to favorites.
            cCom.MiEmpleadoObject.AgregarAFavoritos(Me.pAux.pEmpleadoSeleccionado.IDContrato)
            cUtilMisc.sMensajeAlert(Me.pAux.pEmpleadoSeleccionado.NombreCompleto & "  " & cCom.GetWord("¬se ha agregado al grupo", Nothing), String.Empty, _Apunte.cApunteGen.eTiposDeAlert.Information, Me, "MyBody")

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAniadirAlGrupo_Click", Me, Mybody.ID)
        End Try
    End Sub

    Protected Sub ImageButtonSacarDelGrupo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSacarDelGrupo.Click
        Try

            If Me.pAux.pEmpleadoSeleccionado Is Nothing Then
                LogErrorYAlert(Me, cCom.GetWord("¬Debe seleccionar un empleado", Nothing), cCom, "ImageButtonSacarDelGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            Dim Valor As String = Me.HiddenDropDownListGruposSelected.Value

            ' "0" removes the employee from favorites only. Removing from a real group below does
            ' not touch favorites.
            If Valor = "0" Then
                cCom.MiEmpleadoObject.SacarDeFavoritos(Me.pAux.pEmpleadoSeleccionado.IDContrato)
                cUtilMisc.sMensajeAlert(Me.pAux.pEmpleadoSeleccionado.NombreCompleto & "  " & cCom.GetWord("¬ya no esta en el grupo", Nothing), String.Empty, _Apunte.cApunteGen.eTiposDeAlert.Information, Me, "MyBody")
                Exit Sub
            End If

            If Valor = "-1" Or Not cCom.MiEmpleadoObject.GruposContrato(False).Contains(Valor) Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha indicado el Grupo", Nothing), cCom, "ImageButtonSacarDelGrupo_Click", Me, "MyBody")
                Exit Sub
            End If

            Dim RefGrupo As _Apunte.cGrupoContrato = cCom.MiEmpleadoObject.GruposContrato(False).Item(Valor)

            If Not RefGrupo.SacarDelGrupo(Me.pAux.pEmpleadoSeleccionado.IDContrato) Then
                LogErrorYAlert(Me, cCom.GetWord("¬No se ha podido realizar la operación", Nothing), cCom, "ImageButtonSacarDelGrupo_Click", Me, "MyBody")
                Exit Sub
            End If
            cUtilMisc.sMensajeAlert(Me.pAux.pEmpleadoSeleccionado.NombreCompleto & "  " & cCom.GetWord("¬ya no esta en el grupo", Nothing), String.Empty, _Apunte.cApunteGen.eTiposDeAlert.Information, Me, "MyBody")

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonSacarDelGrupo_Click", Me, Mybody.ID)
        End Try
    End Sub


#Region " Funciones Auxiliares de Manejo de Eventos "


    ''' <summary>
    ''' What goes back to the calling page: the contract picked, as text; a new notified person
    ''' as "contract|mode", as the process page reads it.
    ''' </summary>
    Private Function DatoEmpleadoElegido() As String
        Return Me.pAux.pEmpleadoSeleccionado.IDContrato & If(pModo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Nuevo_Notificado, "|" & CInt(eModoAgenda.ModoParticipanteNotificado), String.Empty)
    End Function

    ''' <summary>
    ''' Evento de selección (Almacena el empleado y cierra la ventana modal actual)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Aux_AceptarEmpleado()
        ' Same steps as ButtonAceptarEmpleado_Click; this path is used when a row is chosen
        ' through BotonSeleccionar_Click.
        Try
            'Si no hay empleado seleccionado no se hace nada
            If Me.pAux.pEmpleadoSeleccionado Is Nothing Then
                LogErrorYAlert(Me, cCom.GetWord("¬Debe seleccionar un empleado", Nothing), cCom, "Aux_AceptarEmpleado", Me, "MyBody")
                Exit Sub
            End If

            'Actualiza la variable de sesión de intercambio
            Session(Me.pVariableSesionIntercambioEmpleado) = DatoEmpleadoElegido()

            'Bandera para no guardar al salir de la página
            Me.SwichOff.Value = "1"
            Session.Remove(Me.pIdentif)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Aux_AceptarEmpleado", Me, Mybody.ID)
        End Try
    End Sub

    Protected Sub Aux_Buscar()
        ' A blank search text keeps the current list but still switches to the search view. A
        ' search is limited by pListaUsuariosPermitidos, which is empty when unrestricted.
        If Me.TextBoxBuscarDialog.Text.Trim <> "" Then
            CargarEmpleados(_Apunte.cEmpleado.EmpleadosXTextoBusqueda(Me.cCom, Me.TextBoxBuscarDialog.Text, True, Me.pAux.pListaUsuariosPermitidos, -1, "full"))
        End If
        Me.HiddenElementoVisible.Value = "1"
    End Sub

    ''' <summary>
    ''' Redraws the remembered list so the checkbox filter takes effect without a new query.
    ''' </summary>
    Protected Sub CheckBoxExempleados_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxExempleados.CheckedChanged
        Try
            If Not pAux.pUltimaListaEmpleados Is Nothing Then
                CargarEmpleados(pAux.pUltimaListaEmpleados)
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CheckBoxExempleados_CheckedChanged", Me, Mybody.ID)
        End Try
    End Sub

#End Region

#End Region

End Class
