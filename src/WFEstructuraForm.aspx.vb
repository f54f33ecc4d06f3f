' Shows a repository of table or group type as a tree of nodes next to an edit form for the
' selected node, with a toolbar of refresh, save and exit buttons. Page_Load checks access and the
' repository type, reads the query string, restores the page state from session and builds the
' form control; Page_LoadComplete runs after control events, draws the tree and on a first load
' picks a node by simulating a click on the hidden selector. All state that must outlive a request
' lives in pAux, which Page_Unload stores in session under the key from AuxVsession and
' RecuperarDatos reads back on the next request. Refresh and exit are each a visible span whose
' script clicks a hidden server Button, and they ask for confirmation first when unsaved changes
' could be lost.
Imports _Apunte
Imports _Apunte.cAuditoria
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class WFEstructuraForm
	Inherits System.Web.UI.Page
	Implements System.Web.SessionState.IRequiresSessionState


	Const PREFIJO As String = "ST"

#Region " Propiedades Especificas del Formulario "

	''' <summary>
	''' Control that renders pAux.Formulario inside DivFormulario; it stays Nothing when there is no
	''' usable form, and SinFormulario resets it.
	''' </summary>
	Private pCForm As cControlFormulario
	''' <summary>
	''' Request-spanning state of the page; RecuperarDatos swaps this instance for the copy kept in
	''' session, so anything read from it before that call comes from the new, empty instance.
	''' </summary>
	Protected pAux As New cWFEstructuraFormAux2_
	''' <summary>
	''' When True, Page_LoadComplete rebuilds the tree HTML on every request; ButtonGuardar_Click
	''' sets it to True again after saving.
	''' </summary>
	Public RefrescarEstruturaEnPostback As Boolean = True
	''' <summary>
	''' Longest tree line passed to pAuxPreparaTextoArbol; Page_Load replaces this default with the
	''' configured value.
	''' </summary>
	Public pAux_CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA As Integer = 100
	Public pDefaultTreeNode As System.Web.UI.WebControls.TreeNode = Nothing

	''' <summary>
	''' Button_Seleccionar_Click sets this to True when the posted key matches a tree node and to
	''' False when it matches none.
	''' </summary>
	Public SeHaEjecutadoSelectodNodeChange As Boolean = False


#End Region


	Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

	Protected BotonRefrescarV As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
	Protected BotonRefrescarHd As New System.Web.UI.WebControls.Button
	Protected BotonGuardar As New System.Web.UI.WebControls.Button
	Protected BotonSalirV As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
	Protected BotonSalirHD As New System.Web.UI.WebControls.Button


	''' <summary>
	''' True whenever the query string holds an nv parameter, whatever its value; it hides the bars
	''' and skips history and exit handling.
	''' </summary>
	Protected AbiertoEnNuevaVentana As Boolean = False
	Protected ElementoInicio As String = String.Empty
	Protected ForzarSeleccionElemento As String = String.Empty
	Protected ForzarSeleccionValor As String = String.Empty
	''' <summary>
	''' Taken from n when it is a positive number, otherwise from the repository's Nivel2Expand.
	''' </summary>
	Protected NivelAExpandirXDefecto As Integer = 0
	''' <summary>
	''' Built in CargarCabeceraInfo as repository Id, a pipe and eli; used as the tab id and as the
	''' key in COLECCION_DE_REPOSITORIOS_ABIERTOS.
	''' </summary>
	Protected IdentificadorOculto As String


	''' <summary>
	''' Set by ButtonSalir_Click so that Page_Unload drops the session state instead of storing it.
	''' </summary>
	Protected LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina As Boolean = False


	''' <summary>
	''' Once a node has loaded edit info, that info decides whether refresh is offered; before that
	''' the global visibility setting decides.
	''' </summary>
	Protected ReadOnly Property ConBotonRefresh As Boolean
		Get
			If Me.pAux.pInfoEd IsNot Nothing Then
				Return Me.pAux.pInfoEd.Refresh
			Else
				Return cCom.EsVisible("BOTON_REFRESCAR_REPOSITORIO")
			End If
		End Get
	End Property


	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		Try

			Me.MyBody.Attributes.Remove("onload")
			' Creates the cComunArea that cCom returns, so it has to run before any other use of
			' cCom in this request.
			Me.pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSRepositorioForm.js", True, False, True, 0, True)

			If Not Me.pAux.pb_Com.EsVisible("PAGINA_REPOSITORIO") Then
				Me.form1.Controls.Clear()
				Dim smsg As String = Me.pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
				cUtilMisc.MensajeRedirect(smsg, Me.Response, Me.Session, "WFRepositorioForm.aspx", True, 0, False)
			End If

			'''aqui ya podemos cargar los parametros dentro de la pagina

			'ID del Artículo que se ha de editar
			Me.pAux.pIdRep = Request.QueryString("Id")


			' Fails when Id is missing, names no known repository, or names one that is neither
			' TIPO_TABLA nor TIPO_GRUPO.
			If Not Es_Una_Estructura_Valida() Then
				Me.form1.Controls.Clear()
				Dim smsg As String = Me.pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing)
				cUtilMisc.MensajeRedirect(smsg, Me.Response, Me.Session, "WFRepositorioForm.aspx", True, 0, False)
			End If

			Me.AbiertoEnNuevaVentana = IIf(Request.QueryString("nv") Is Nothing, False, True)
			Me.ElementoInicio = Request.QueryString("eli")
			Me.ForzarSeleccionElemento = Request.QueryString("els")
			Me.ForzarSeleccionValor = Request.QueryString("elsv")
			Dim valn As String = Request.QueryString("n")
			' For example n=3 expands three levels, while n=0, n=abc or no n at all fall back to
			' the repository default.
			If IsNumeric(valn) AndAlso Val(valn) > 0 Then
				Me.NivelAExpandirXDefecto = CInt(valn)
			Else
				Me.NivelAExpandirXDefecto = Me.pAux.Rep.Nivel2Expand
			End If

			' The key must exist before RecuperarDatos, because that method looks up the session
			' under it.
			Me.pAux.vSesionName = AuxVsession()

			' The configured value is read as a double and turned into an Integer, with 100 when
			' it is not set.
			Me.pAux_CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA = CInt(cCom.Get_ConfigValue2DoubleValue("CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA", 100))

			cUtilMisc.EjecutarMensajeDeAnteriorPagina(Me.Session, Me.MyBody)

			' May replace pAux with the stored copy, so every later step sees the restored
			' selection, form and tree.
			Me.RecuperarDatos()

			' On a fresh GET that restored a form from session, the form's record is read again so
			' the page shows current data.
			If Not Me.IsPostBack AndAlso Me.pAux.Formulario IsNot Nothing Then
				Me.pAux.Formulario.CargarDatosDelformularioXId(Me.pAux.Formulario.IdRegistroDatos, False, False, False)
			End If

			' A placeholder form does not count as valid; the real form is shown read-only when
			' the node's edit info is SoloLectura.
			If FormularioValido Then
				Me.pCForm = cUtilForm.CrearControlFormulario_(Me.pAux.Formulario _
						 , Me.DivFormulario _
						 , Me _
						 , IIf(Me.pAux.pInfoEd.Edicion = _Apunte.eEdicion.SoloLectura, True, False) _
						 , "DIVControlFormulario" _
						 , Me.INFO_Tocado _
						 , False, False, False, False, Nothing, Nothing)
			End If

			If Not FormularioValido Then
				Me.SinFormulario()
			End If

			' Passes the scroll setting to the client script as "1" or "0".
			Me.INFO_TREEVIEW_SCROLL_MODE.Value = IIf(cCom.Get_ConfigValue1("CONFIG_TREEVIEW_SCROLL"), "1", "0")

			' Only visible repositories opened in the main window are recorded in the history that
			' the exit button goes back to.
			If Not Me.pAux.Rep.InfoAcceso.Oculto And Not Me.AbiertoEnNuevaVentana Then
				cUtilcomportamientoAlCerrarAgenda.COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(Me.cCom, Me)
			End If

			Me.CargarCabeceraInfo()

			cUtilMisc.MostrarAvisoErroresPagina(Me.cCom, Me.Page)

		Catch ex As Exception
			cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "Page_Load", Me, Me.MyBody.ID)
		End Try

	End Sub

	''' <summary>
	''' False both when there is no form and when the form is the placeholder
	''' cCatalogFormularioDePalo that FormularioParaLanzadores creates.
	''' </summary>
	Protected ReadOnly Property FormularioValido As Boolean
		Get

			If Me.pAux.Formulario Is Nothing Then
				Return False
			Else
				Return Not (TypeOf Me.pAux.Formulario Is _Apunte.cCatalogFormularioDePalo)
			End If

		End Get
	End Property

	''' <summary>
	''' Runs after the postback events, so the tree drawn here already reflects a selection made by
	''' Button_Seleccionar_Click in this request.
	''' </summary>
	Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete


		' Sends the session key to the client so that script can refer to this page's stored
		' state.
		Me.HiddenCurrentValueFormXPage.Value = Me.pAux.vSesionName

		If Me.RefrescarEstruturaEnPostback Then Me.CargarArbolEstructura()

		If Not Me.IsPostBack Then


			' A view is audited once, on the first load, not on postbacks.
			cAuditoria.LogAudit_Repositorio_(Me.pAux.Rep, _Apunte.cAuditoria.eAuditoriaAccion.Visualizar, Nothing)


			Dim leerdefault As Boolean = True

			'mirar si hay que cargar el primer elemento

			Dim selnn As cMemoriaNodoRepositorio = Me.NodoForzadoXParametros
			' Order of choice: the node forced by els and elsv, then the node remembered from
			' session, then the tree default; a remembered node sets leerdefault to False because
			' its form came back with the session state.
			If selnn Is Nothing Then
				selnn = Me.pAux.pFalsoArbol.SelectedNode
				leerdefault = selnn Is Nothing
			End If
			' This default is only used when neither a forced node nor a remembered node exists,
			' so leerdefault is still True here.
			If selnn Is Nothing Then selnn = Me.pAux.pFalsoArbol.GetDefaultnode()
			If selnn IsNot Nothing Then
				Me.HiddenSelected.Value = selnn.Clave

				' Button_Seleccionar_Click reads HiddenSelected.Value, which was set just above,
				' so it loads this node as if the user had clicked it.
				If leerdefault Then
					'lanzar como Seleccion Normal
					Me.Button_Seleccionar_Click(HiddenSelector, New EventArgs)
					' Drawn again now that a node is selected, so the way to it shows open.
					Me.CargarArbolEstructura()
					' The selection replaces pInfoEd, so the refresh and save buttons are rebuilt
					' to match the node's edit info.
					Me.CargarBotonesAdicionalesEnLabarraDeTareas()
				End If

			End If
		End If


	End Sub

	''' <summary>
	''' Builds the session key from the repository Id, eli and p1 to p10; with Id 7, eli X, p1 a and
	''' p2 b it gives "WFEstructuraForm7EXab". Different parameter sets therefore keep separate
	''' state, and a missing p value adds nothing to the key.
	''' </summary>
	Function AuxVsession() As String
		If Me.pAux.Rep IsNot Nothing Then
			Dim i As Integer
			Dim vsaux As String
			Dim vp As String

			vsaux = "WFEstructuraForm" & Me.pAux.Rep.Id & _
					"E" & Request.QueryString("eli")


			For i = 1 To 10
				vp = Request.QueryString("p" & i.ToString)  '- Necesarios para la anterior
				vsaux &= IIf(_Comunes.cUtilCadena.IsNull(vp), String.Empty, vp)
			Next i
			Return vsaux
		Else
			Return String.Empty
		End If

	End Function


	''' <summary>
	''' Runs after view state has been saved, so the changes made here reach the rendered page but
	''' are not kept in view state.
	''' </summary>
	Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
		Call Me.aplicarIdioma()

		cUtilModal.GestionDeCamposModales(Me.DivCapaModal, Me.DivCapaOpaca, Me.Hidden_IndicativoModal, Me, Me.pAux.pControlesOcultosParaVisualizarCapaModal, Me.pCForm)
	End Sub


	''' <summary>
	''' Saves pAux for the next postback unless the exit button asked for it to be discarded.
	''' </summary>
	Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

		'OJO Subirlo cuando se haga el Unload

		Me.pAux.PrimeraVez = False

		If LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina Then
			Me.Session(Me.pAux.vSesionName) = Nothing
		Else
			Me.Session(Me.pAux.vSesionName) = Me.GuardarDatosParaPostback
		End If


		cUtilMisc.SalirDeLaPagina(Me.pAux.pb_Com, Me.Session)

	End Sub

#Region "Propiedades Especificas del Formulario"

	Protected ReadOnly Property cCom() As _Apunte.cComunArea
		Get
			Return Me.pAux.pb_Com
		End Get
	End Property

	''' <summary>
	''' Holds only on the first GET and only when both els and elsv are non-empty.
	''' </summary>
	Protected ReadOnly Property ForzarSeleccion As Boolean
		Get
			Return (Not Me.IsPostBack) And (Not _Comunes.cUtilCadena.IsNull(ForzarSeleccionElemento)) And (Not _Comunes.cUtilCadena.IsNull(ForzarSeleccionValor))
		End Get
	End Property

	''' <summary>
	''' True only when edit info exists, offers saving, is not read-only, and a form exists that was
	''' not rendered read-only; every other case skips the unsaved-changes prompt.
	''' </summary>
	Protected ReadOnly Property RequiereConfirmacionAntesDeSalir As Boolean
		Get
			If Me.pAux.pInfoEd Is Nothing Then
				Return False
			ElseIf Not Me.pAux.pInfoEd.ConBotonDeGrabar Then
				Return False
			ElseIf Me.pAux.pInfoEd.Edicion = _Apunte.eEdicion.SoloLectura Then
				Return False
			ElseIf Me.pAux.Formulario Is Nothing Then
				Return False
			ElseIf Me.pAux.Formulario.Formulario_Renderizado_En_Solo_Lectura Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

#End Region


	''' <summary>
	''' Builds the header bar. In a new window the upper bars are hidden and tabs are painted for
	''' that mode; in the main window tabs come from session and the repository tab is marked as
	''' selected.
	''' </summary>
	Protected Sub CargarCabeceraInfo()


		Me.BarraPrincipal.InicializarCabecera(cCom, True)

		Me.IdentificadorOculto = Me.pAux.Rep.Id & "|" & Request.QueryString("eli")


		If Me.AbiertoEnNuevaVentana Then
			Me.BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
			Me.BarraPrincipal.ContenedorBarraCero.Style("display") = "none"
			Me.BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()
			Me.BarraPrincipal.MostrarAvisos = False
			' The id of the changed-flag field is passed only when confirmation is needed, and an
			' empty string otherwise.
			Me.BarraPrincipal.PintarTabs_(Me.AbiertoEnNuevaVentana, IIf(Me.RequiereConfirmacionAntesDeSalir, Me.INFO_Tocado.ID, ""))
		Else
			Me.BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Me.Session)
			If Not Me.pAux.Rep.InfoAcceso.Oculto Then
				Me.BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Me.Session, Me.MiRepositorio.Id)
			End If


			Me.BarraPrincipal.TabSeleccionado = "Repositorio" & Me.pAux.pIdRep
			Me.BarraPrincipal.PintarTabs_(False, IIf(Me.RequiereConfirmacionAntesDeSalir, Me.INFO_Tocado.ID, ""))
		End If
		Me.CargarTituloDeLaPagina()

		Me.CargarBotonesAdicionalesEnLabarraDeTareas()

		' Gives modal launchers a form control even when the selected node has no form.
		Me.BarraPrincipal.CFParaElmentosModales = Me.FormularioParaLanzadores

	End Sub

	''' <summary>
	''' Clears the button container first, because Page_Load and Page_LoadComplete can both call
	''' this method in one request and the buttons must not appear twice.
	''' </summary>
	Protected Sub CargarBotonesAdicionalesEnLabarraDeTareas()

		Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Clear()

		If Me.ConBotonRefresh Then
			Call ConstruirBotonRefrescar()
		End If
		If Me.pAux.pInfoEd IsNot Nothing Then
			If Me.pAux.pInfoEd.ConBotonDeGrabar Then
				Call Me.ConstruirBotonGuardar()

				Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonGuardar)
			End If
		End If


		' A hidden repository opened in the main window gets an exit button and a tab of its own,
		' and becomes the only entry in the open-repositories collection.
		If Me.pAux.Rep.InfoAcceso.Oculto And Not Me.AbiertoEnNuevaVentana Then

			Me.ConstruirBotonSalir()


			Me.BarraPrincipal.AddProceso_(Me.IdentificadorOculto, _
			 Me.cCom.GetWord(Me.pAux.Rep.Nombre, Nothing), _
			 Me.cCom.GetWord(Me.pAux.Rep.Nombre, Nothing), _
			 "", "")

			Me.BarraPrincipal.TabSeleccionado = Me.IdentificadorOculto
			Me.BarraPrincipal.PintarTabs_(Me.AbiertoEnNuevaVentana, IIf(Me.RequiereConfirmacionAntesDeSalir, Me.INFO_Tocado.ID, ""))


			' els and elsv are renamed so that opening the tab again from the stored URL does not
			' force that node selection again, because ForzarSeleccion reads only els and elsv.
			Dim urlnueva As String = cUtilMisc.URLRelativa(Request)
			urlnueva = urlnueva.Replace("&els=", "&nels=")
			urlnueva = urlnueva.Replace("&elsv=", "&nelsv=")


			' Entry format is Id|eli|name|url; pipes in the name become [%pipe%] so that a split
			' on "|" keeps the url in slot 3, for example "7|E1|A[%pipe%]B|..." for the name
			' "A|B".
			Dim vNuevaCadena As String = Me.IdentificadorOculto & "|" & Me.cCom.GetWord(Me.pAux.Rep.Nombre, Nothing).Replace("|", "[%pipe%]") & "|" & _
			 urlnueva

			Dim oculto As New Microsoft.VisualBasic.Collection
			oculto.Add(vNuevaCadena, Me.IdentificadorOculto)

			Dim coleccion As Collection
			coleccion = Me.Session("COLECCION_DE_REPOSITORIOS_ABIERTOS")

			If coleccion IsNot Nothing Then
				Dim Cadena As String
				Dim Elementos() As String
				Dim CadenaEstructura As String
				Dim CadenaElemeinicio As String
				' Each old entry gives the repository Id in slot 0, eli in slot 1, and in slot 3 a
				' url from which ParametrosDeRepositorio adds the parameter part of the key.
				For Each Cadena In coleccion
					Elementos = Cadena.Split("|".ToCharArray)
					CadenaEstructura = Elementos(0)
					CadenaElemeinicio = String.Empty
					If Elementos.Length > 1 Then
						CadenaElemeinicio = Elementos(1)
					End If
					If Elementos.Length > 3 Then CadenaElemeinicio &= cUtilMisc.ParametrosDeRepositorio(Elementos(3))
					If Not _Comunes.cUtilCadena.IsNull(CadenaEstructura) And Not (CadenaEstructura = Me.MiRepositorio.Id) Then
						' Drops the page state of other repositories, under the key AuxVsession builds
						' (with the p1..p10 values of the entry's URL).
						Me.Session.Remove("WFEstructuraForm" & CadenaEstructura & "E" & CadenaElemeinicio)
					End If
				Next
			End If
			' Replaces the whole collection with the single new entry, so only the current hidden
			' repository remains listed.
			Me.Session("COLECCION_DE_REPOSITORIOS_ABIERTOS") = oculto


		End If

	End Sub

	''' <summary>
	''' Without a real form control, this builds one over a placeholder form inside the hidden DIV,
	''' so that toolbar and modal elements always have a form to attach to.
	''' </summary>
	Public ReadOnly Property FormularioParaLanzadores() As cControlFormulario
		Get
			If Me.pCForm IsNot Nothing Then
				Return Me.pCForm
			Else
				If Me.Page.IsPostBack = False Or Me.pAux.Formulario Is Nothing Then
					Me.pAux.Formulario = New _Apunte.cCatalogFormularioDePalo(cCom)
				End If
				Return cUtilForm.CrearControlFormulario_(Me.pAux.Formulario, Me.HiddenDIV_FormularioOculto, Me, False, "DIVControlFormulario", Me.INFO_Tocado, False, False, False, False, Nothing, Nothing)
			End If
		End Get
	End Property


	''' <summary>
	''' Window title is application name, " / " and repository title, with the separator used only
	''' when both parts are non-empty; for example "App" and an empty title give just "App".
	''' </summary>
	Public Sub CargarTituloDeLaPagina()
		Me.BarraPrincipal.InicializarCabecera(cCom, True)
		If Me.pAux.Rep Is Nothing Then Return

		Dim vTituloWindow As String = Me.cCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")
		Dim vNombre As String = Me.pAux.Rep.Nombre
		Dim vTooltip As String = String.Empty
		Dim Ttile_desdenombre As String = String.Empty
		' Fills vTooltip and Ttile_desdenombre from the name through its reference arguments; when
		' no title results, the repository tooltip is used instead.
		Call _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, vNombre, vTooltip, Ttile_desdenombre)
		If _Comunes.cUtilCadena.IsNull(Ttile_desdenombre) Then Ttile_desdenombre = _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Me.pAux.Rep.Get_Tooltip())

		Dim separador As String = IIf(_Comunes.cUtilCadena.IsNull(vTituloWindow) Or _Comunes.cUtilCadena.IsNull(Ttile_desdenombre), "", " / ")
		Me.Header.Title = (vTituloWindow & separador & Ttile_desdenombre).Trim

		Dim iconoEditar As String = String.Empty

		' The extended title is preferred over the plain name when one is set.
		Dim vTitOriginalConCaraterEspecial As String = IIf(_Comunes.cUtilCadena.IsNull(Me.pAux.Rep.TituloExtendido), Me.pAux.Rep.Nombre, Me.pAux.Rep.TituloExtendido)
		_Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, vTitOriginalConCaraterEspecial, vTooltip, iconoEditar)


		Dim SelectedNode As cMemoriaNodoRepositorio = Me.pAux.pFalsoArbol.SelectedNode
		If SelectedNode IsNot Nothing Then
			' Breadcrumbs follow the selected node's chain of parents; they are left unchanged
			' when nothing is selected.
			Me.BarraPrincipal.MigasDePan = SelectedNode.NodosParaMigasDePan()
		End If
		Me.BarraPrincipal.TituloContenido = iconoEditar


		'Si la configuración del repositorio activa es la vista lateral no habrá árbol en la cabecera. Solo en la ventana propia del repositorio
		Me.BarraPrincipal.ConArbol = cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "cabecera"
		Me.BarraPrincipal.AniadirTitulo()

	End Sub

	''' <summary>
	''' The visible span only runs client script that clicks the hidden server button, whose id is
	''' the bar id, an underscore and the button id, the same id the stylesheet rules target.
	''' Because the button is created here and its handler attached here, this method must run on
	''' every request before postback events, or the click would never reach ButtonRefrescar_Click.
	''' </summary>
	Public Sub ConstruirBotonRefrescar()


		Me.BotonRefrescarV = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
		Me.BotonRefrescarV.ID = "refrescarV"

		cUtilMisc.faux_set_tooltip(Me _
			, Me.BotonRefrescarV _
			, Me.cCom.GetWord("¬Refrescar", Nothing) _
			, cUtilMisc.TooltipPosition.Bottom _
			, Me.BarraPrincipal.ID)

		Me.BotonRefrescarV.Attributes("class") = " btn btn-plan navbar-btn "

		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonRefrescarV.ID & _
		 " { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.png", Me.cCom) & "') no-repeat scroll center center; } "
		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonRefrescarV.ID & _
			 ":hover { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_refrescar_hover.png", Me.cCom) & "') no-repeat scroll center center; } "


		Me.BotonRefrescarHd = New System.Web.UI.WebControls.Button()
		Me.BotonRefrescarHd.ID = "refrescarHd"
		Me.BotonRefrescarHd.Style("display") = "none"
		AddHandler Me.BotonRefrescarHd.Click, AddressOf Me.ButtonRefrescar_Click
		If Me.RequiereConfirmacionAntesDeSalir Then
			Me.BotonRefrescarV.Attributes("onclick") = cUtilMisc.ConfirmAnGoXId(Me.cCom, _
			 "¬Al refrescar los cambios que no ha guardado se perderán" _
			 , Nothing, _Apunte.cApunteGen.eTiposDeAlert.WARNING _
			 , Me.BarraPrincipal.ID & "_" & Me.BotonRefrescarHd.ID _
			 , Nothing, True)
		Else
			Me.BotonRefrescarV.Attributes("onclick") = "$(""#" & Me.BarraPrincipal.ID & "_" & Me.BotonRefrescarHd.ID & """).click();"
		End If


		Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonRefrescarHd)
		Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonRefrescarV)

	End Sub

	''' <summary>
	''' Builds the save button and its icon styles but does not place it; each caller adds it to the
	''' container itself.
	''' </summary>
	Public Sub ConstruirBotonGuardar()
		Me.BotonGuardar = New System.Web.UI.WebControls.Button
		Me.BotonGuardar.ID = "guardar"
		Me.BotonGuardar.ToolTip = Me.cCom.GetWord("¬Guardar", Nothing)
		AddHandler Me.BotonGuardar.Click, AddressOf Me.ButtonGuardar_Click

		Me.BotonGuardar.CssClass = " btn btn-plan navbar-btn "

		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonGuardar.ID & _
		" { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_guardar.png", Me.cCom) & "') no-repeat scroll center center; } "
		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonGuardar.ID & _
			 ":hover { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_guardar_hover.png", Me.cCom) & "') no-repeat scroll center center; } "


	End Sub

	''' <summary>
	''' Same visible span and hidden button pattern as refresh; the confirmation version also takes
	''' the changed-flag field so the prompt can depend on whether anything was edited.
	''' </summary>
	Public Sub ConstruirBotonSalir()

		Me.BotonSalirV = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
		Me.BotonSalirV.ID = "salirV"

		cUtilMisc.faux_set_tooltip(Me _
				, Me.BotonSalirV _
				, Me.cCom.GetWord("¬Salir", Nothing) _
				, cUtilMisc.TooltipPosition.Bottom _
				, Me.BarraPrincipal.ID)

		Me.BotonSalirV.Attributes("class") = " btn btn-plan navbar-btn "

		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonSalirV.ID & _
			 " { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_salir.png", Me.cCom) & "') no-repeat scroll center center; } "
		Me.DynamicStyles.InnerHtml &= "#BarraPrincipal_" & Me.BotonSalirV.ID & _
		 ":hover { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_salir_hover.png", Me.cCom) & "') no-repeat scroll center center; } "

		Me.BotonSalirHD = New System.Web.UI.WebControls.Button()
		Me.BotonSalirHD.ID = "salirHd"
		Me.BotonSalirHD.Style("display") = "none"
		AddHandler Me.BotonSalirHD.Click, AddressOf Me.ButtonSalir_Click
		If Me.RequiereConfirmacionAntesDeSalir Then
			Me.BotonSalirV.Attributes("onclick") = cUtilMisc.ConfirmarCambiosAntesDeEjecutarXId(Me.cCom, Me.INFO_Tocado.ID _
			 , "¬Si cierra sin grabar los cambios se perderán" _
			 , Nothing, _Apunte.cApunteGen.eTiposDeAlert.WARNING _
			 , Me.BarraPrincipal.ID & "_" & Me.BotonSalirHD.ID _
			 , Nothing, True)
		Else
			Me.BotonSalirV.Attributes("onclick") = "$(""#" & Me.BarraPrincipal.ID & "_" & Me.BotonSalirHD.ID & """).click();"
		End If


		Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonSalirV)
		Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonSalirHD)

	End Sub

	''' <summary>
	''' The expand bar is used only in the lateral tree view; in every other view it is hidden and
	''' loses its click handler. Both script functions return icon URLs to the client code that
	''' toggles the tree.
	''' </summary>
	Public Sub aplicarIdioma()

		If Me.cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "lateral" Then
			Me.TDBarraExpandir.Attributes("title") = Me.cCom.GetWord("¬Mostrar/Ocultar Arbol", Nothing)
		Else
			Me.TDBarraExpandir.Style("display") = "none"
			Me.TDBarraExpandir.Attributes.Remove("onclick")
		End If


		Dim lsIconoBackExpand As String = "function f_repositorioform_get_icono_back() { return '" & _Apunte.cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", Me.cCom) & "';} "
		Dim lsIconoGoExpand As String = "function f_repositorioform_get_icono_go() { return '" & _Apunte.cAppIco.UrlIcoXNombre("arbol_solapa_oculto.gif", Me.cCom) & "';} "

		Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(lsIconoBackExpand))
		Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(lsIconoGoExpand))

	End Sub

#Region "Funciones MIS Propias de Este Control"

	''' <summary>
	''' Does nothing when no state is stored under the key; otherwise adopts the stored state and
	''' recomputes the key from the current query string.
	''' </summary>
	Protected Sub RecuperarDatos()
		Dim pAux_lc As cWFEstructuraFormAux2_
		pAux_lc = Me.Session(Me.pAux.vSesionName)
		If pAux_lc Is Nothing Then Exit Sub

		Me.pAux = pAux_lc

		Me.pAux.ReabrirBD_()
		Me.pAux.vSesionName = Me.AuxVsession()
		Me.pAux.pb_Com.Traducir = Me.Request.QueryString("traducir")
		' On a fresh GET without the remember-tree setting, the selection, form, tree and edit
		' info are reset, so the page opens with nothing selected.
		If Not Me.IsPostBack And Not Me.cCom.Habilitado("CONFIG_REPOSITORIO_RECORDAR_ARBOL") Then
			Me.pAux.Formulario = Nothing
			Me.pAux.pSelNode = Nothing
			Me.pAux.pFalsoArbol = New cMemoriaNodoRepositorio(Nothing, True)
			Me.pAux.pInfoEd = Nothing
		End If


	End Sub

	''' <summary>
	''' Copies the modal indicator into pAux so that it survives inside the session copy.
	''' </summary>
	Protected Function GuardarDatosParaPostback() As cWFEstructuraFormAux2_
		Me.pAux.pHidden_IndicativoModal = Me.Hidden_IndicativoModal.Value
		Return Me.pAux
	End Function

	Protected Function Es_Una_Estructura_Valida() As Boolean
		If Me.pAux.pIdRep IsNot Nothing Then
			Dim rep As _Apunte.cRepositorio = Me.cCom.RepositorioXId(Me.pAux.pIdRep, Nothing)
			If rep IsNot Nothing Then
				Return (rep.Tipo = _Apunte.cRepositorio.eTipo.TIPO_TABLA Or rep.Tipo = _Apunte.cRepositorio.eTipo.TIPO_GRUPO)
			End If
		End If
		Return False
	End Function

	Protected ReadOnly Property MiRepositorio() As _Apunte.cRepositorio
		Get
			If Me.pAux.pIdRep IsNot Nothing Then
				Return Me.cCom.RepositorioXId(Me.pAux.pIdRep, Nothing)
			Else
				Return Nothing

			End If
		End Get
	End Property

	''' <summary>
	''' Finds the element named by els, then the tree node with that element's Id and the value
	''' elsv; it returns Nothing when forcing is off or either step finds nothing.
	''' </summary>
	Protected ReadOnly Property NodoForzadoXParametros() As cMemoriaNodoRepositorio
		Get
			If Me.ForzarSeleccion = False Then Return Nothing

			Dim itemrep As _Apunte.cRepositorioElemento = Me.pAux.Rep.EncontrarElemento(ForzarSeleccionElemento)
			If itemrep Is Nothing Then Return Nothing

			Return Me.pAux.pFalsoArbol.BuscarNodo2(itemrep.Id, ForzarSeleccionValor)
		End Get
	End Property

	''' <summary>
	''' With eli set, only that element is loaded, with the parameters p1 to pN where N is its
	''' NivelDelRepositorio; without eli every top-level element is loaded with no parameters at
	''' level 0. The builder fills pFalsoArbol and renders the tree HTML, and any failure is logged
	''' without stopping the page.
	''' </summary>
	Protected Sub CargarArbolEstructura()
		Try

			Dim rep As _Apunte.cRepositorio = cCom.RepositorioXId(Me.pAux.pIdRep, Nothing)
			If rep Is Nothing Then Exit Sub
			If Me.pAux.Rep.Elementos(False) Is Nothing Then Exit Sub

			Dim vConstructor As New cContructorDeArbolParaRepositorio(Me.pAux.pIdRep, Me.pAux.vSesionName, Me.cCom)


			If Not _Comunes.cUtilCadena.IsNull(Me.ElementoInicio) Then

				Dim itemrep As _Apunte.cRepositorioElemento = Me.pAux.Rep.EncontrarElemento(ElementoInicio)
				If itemrep IsNot Nothing Then


					Dim data As Collection = Nothing

					If itemrep.NivelDelRepositorio > 0 Then
						' For N = 2 this reads p1 and p2 into the array, and pv ends holding p2,
						' the last parameter read.
						Dim param(itemrep.NivelDelRepositorio - 1) As String
						Dim pv As String = String.Empty
						For i As Integer = 0 To itemrep.NivelDelRepositorio - 1
							pv = Request.QueryString("p" & (i + 1).ToString)
							param(i) = pv
						Next
						data = itemrep.CargarNodosDelRepositorio(param, pv, Nothing)
					Else
						data = itemrep.CargarNodosDelRepositorio(Nothing, String.Empty, Nothing)
					End If

					vConstructor.ConstruirArbol_(itemrep, Me.pAux.pFalsoArbol, data, Nothing, 0, itemrep.NivelDelRepositorio, 0, Me.NivelAExpandirXDefecto, Me.ForzarSeleccion, ForzarSeleccionElemento, ForzarSeleccionValor, False)

				End If

			Else

				For Each nivel1 As _Apunte.cRepositorioElemento In Me.pAux.Rep.Elementos(False).InnerCollection

					Dim data2 As Collection = nivel1.CargarNodosDelRepositorio(Nothing, String.Empty, Nothing)
					vConstructor.ConstruirArbol_(nivel1, Me.pAux.pFalsoArbol, data2, Nothing, 0, 0, 0, Me.NivelAExpandirXDefecto, Me.ForzarSeleccion, ForzarSeleccionElemento, ForzarSeleccionValor, False)

				Next
			End If


			DivArbol.InnerHtml = vConstructor.ToString


		Catch ex As Exception
			cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "CargarArbolEstructura", Me, "MyBody")
		End Try
	End Sub


	Public Sub SinFormulario()
		Me.pAux.Formulario = Nothing
		Me.pAux.pSelNode = Nothing
		Me.pAux.pInfoEd = Nothing
		Me.pCForm = Nothing
		Me.DivFormulario.Controls.Clear()
	End Sub

#End Region


	''' <summary>
	''' When the shared helper throws, the text comes back unchanged, followed by two line breaks
	''' when Recursive is set.
	''' </summary>
	Function pAuxPreparaTextoArbol(ByVal Text As String, Optional ByVal Recursive As Boolean = False) As String

		Try
			Return cUtilMisc.pAuxPreparaTextoArbol(Text, Me.pAux_CONFIG_REPOSITORIO_ARBOL_MAXCHAR_LINEA, Recursive)
		Catch ex As Exception

			Return Text & IIf(Recursive, vbCrLf & vbCrLf, "")

		End Try

	End Function


	''' <summary>
	''' Comprueba si son nodos distintos, recorriendo también los nodos padre.
	''' </summary>
	Protected Function pSonDiferentesNodos(ByVal aNode1 As _Apunte.cRespositorioNodo, ByVal aNode2 As _Apunte.cRespositorioNodo) As Boolean

		Try
			If aNode1.clave <> aNode2.clave Then Return True
			If aNode1.IDSNodos_Padres <> aNode2.IDSNodos_Padres Then Return True

			' Once either chain reaches its root, the nodes count as equal; a thrown exception is
			' logged and also gives False.
			If aNode1.NodoPadre Is Nothing Or aNode2.NodoPadre Is Nothing Then Return False

			Return pSonDiferentesNodos(aNode1.NodoPadre, aNode2.NodoPadre)
		Catch ex As Exception
			cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "pSonDiferentesNodos", Me, "MyBody")
			Return False
		End Try

	End Function

	''' <summary>
	''' Loads the form only when the node differs from the stored selection or no form is loaded
	''' yet; the first selection is adopted and forces a load. The form name and edit info depend on
	''' the ids of the node's parents, missing edit info becomes a blocked one, and a missing name,
	''' a non-visible edit info or a failed load leaves the page without a form.
	''' </summary>
	Protected Sub Cargarformulario(ByVal aNn As cMemoriaNodoRepositorio)

		Try

			Dim repNodo As _Apunte.cRespositorioNodo = Nothing
			If aNn IsNot Nothing Then repNodo = aNn.MiRepositorioNodo

			If Me.pAux.pSelNode Is Nothing Then
				Me.pAux.pSelNode = repNodo
				Me.pAux.Formulario = Nothing
			End If

			If Me.pSonDiferentesNodos(Me.pAux.pSelNode, repNodo) Or Me.pAux.Formulario Is Nothing Then
				Me.pAux.Formulario = Nothing
				Me.pAux.pSelNode = repNodo

				Dim idnodos() As String = aNn.Get_ListaIDsDeLosNodosPadre(False).Split("|"c)
				Dim NomFormCargar As String = Me.pAux.pSelNode.Get_NbFormularioEdiccion(idnodos)
				Me.pAux.pInfoEd = Me.pAux.pSelNode.Get_InfoEdicion(idnodos)

				If Me.pAux.pInfoEd Is Nothing Then
					Me.pAux.pInfoEd = cRepositorioInfoEdicion.Bloqueado()
				End If

				If _Comunes.cUtilCadena.IsNull(NomFormCargar) Or Not Me.pAux.pInfoEd.Visible Then
					SinFormulario()
				Else
					Me.pAux.Formulario = New _Apunte.cCatalogFormulario(cCom)
					Dim efXML As _Apunte.cSys_EsquemaXMLBase = Nothing
					' Development repositories load the form from the development schema when one
					' is present.
					If Me.MiRepositorio.Desarrollo Then
						If cCom.MiEsquemaXMLDev IsNot Nothing Then efXML = cCom.MiEsquemaXMLDev
					End If


					If Me.pAux.Formulario.LoadXNombre(NomFormCargar.Trim, efXML, False, False, String.Empty, String.Empty, True) Then
						Me.pAux.Formulario.EstadoDecarga = _Apunte.cCatalogFormulario.eEstadoDeCargaDelFormulario.InformacionCargada
						Me.pAux.Formulario.IdRegistroDatos = Me.pAux.pSelNode.Id

						Me.pAux.Formulario.CargarEstructuraFormulario(False, Nothing)
						Me.pAux.Formulario.CargarDatosDelformularioXId(Me.pAux.pSelNode.Id, False, False, False)
						' The last id in the parent list becomes the record's parent; for "3|8"
						' that is 8.
						If idnodos.Length > 0 Then
							Me.pAux.Formulario.IdRegistroDatosPadre = idnodos(idnodos.Length - 1)
						End If
					Else
						SinFormulario()
					End If
				End If
			End If

			Me.DivFormulario.Controls.Clear()


			' A newly shown form starts with no pending changes.
			Me.INFO_Tocado.Value = String.Empty
			If Me.pAux.Formulario IsNot Nothing Then

				Me.pCForm = cUtilForm.CrearControlFormulario_(Me.pAux.Formulario _
								 , Me.DivFormulario _
								 , Me _
								 , IIf(Me.pAux.pInfoEd.Edicion = _Apunte.eEdicion.SoloLectura, True, False) _
								 , "DIVControlFormulario" _
								 , Me.INFO_Tocado _
								 , False, False, False, False, Nothing, Nothing)


			End If

			' Once the real form control exists, the placeholder built in the hidden DIV is no
			' longer needed.
			If Me.pCForm IsNot Nothing Then
				Me.HiddenDIV_FormularioOculto.Controls.Clear()
				Me.BarraPrincipal.CFParaElmentosModales = Me.pCForm
			End If

		Catch ex As Exception
			cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "Cargarformulario", Me, "MyBody")
		End Try
	End Sub

#Region "Funciones Propias de Este calendario para la gestión"


	''' <summary>
	''' Rebuilds the form control from stored data, which discards unsaved edits, and clears the
	''' changed flag.
	''' </summary>
	Protected Sub ButtonRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		If Me.pCForm IsNot Nothing Then
			If Me.pCForm.pFormulario IsNot Nothing Then
				Me.pCForm.ReConstruirControl(True, True, True)
			End If
		End If
		Me.INFO_Tocado.Value = String.Empty

	End Sub

	''' <summary>
	''' wasnew is True when the record had no Id; after a successful save such a form is rebuilt so
	''' that it shows the new record.
	''' </summary>
	Protected Sub ButtonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		If Me.pCForm Is Nothing Then Exit Sub

		Dim wasnew As Boolean = Me.pAux.Formulario.IdRegistroDatos = ""
		Dim newpk As String = ""
		If Me.pCForm.VolcarDatosYGuardar_("", newpk, True, False, False, True) Then

			If wasnew Then
				'actualizar la pagina
				Me.pCForm.ReConstruirControl(False, False, True)
			End If

		End If
		' The tree is redrawn after the save in Page_LoadComplete, so it reflects the saved data.
		Me.RefrescarEstruturaEnPostback = True


	End Sub
	''' <summary>
	''' Does nothing in a new window; otherwise it removes this repository from the open collection
	''' and goes back to the last history page, then to the configured start page, then to
	''' WFInicioform.
	''' </summary>
	Protected Sub ButtonSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		If Me.AbiertoEnNuevaVentana Then Exit Sub

		Dim coleccion As Collection
		coleccion = Me.Session("COLECCION_DE_REPOSITORIOS_ABIERTOS")

		Dim vURL As String = String.Empty

		If coleccion IsNot Nothing Then

			If coleccion.Contains(Me.IdentificadorOculto) Then
				coleccion.Remove(Me.IdentificadorOculto)
				Me.Session("COLECCION_DE_REPOSITORIOS_ABIERTOS") = coleccion
			End If

		End If

		vURL = cUtilcomportamientoAlCerrarAgenda.COMPORTAMIENTO_ALCERRAR_ANTERIOR_UltimaPaginaEnHistorico(Me.cCom, Me.Session)
		If _Comunes.cUtilCadena.IsNull(vURL) Then vURL = Me.cCom.Get_ConfigValue2("CONFIG_PAGINA_DE_INICIO")
		If _Comunes.cUtilCadena.IsNull(vURL) Then vURL = "./WFInicioform.aspx"

		' Makes Page_Unload clear this page's session state rather than store it.
		Me.LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina = True

		' Passing False lets the request finish normally, so Page_Unload still runs and clears the
		' state.
		Call Me.Response.Redirect(vURL, False)

	End Sub

	''' <summary>
	''' Empties the form and rebuilds its control only when LimpiarDatosDelFormulario reports
	''' success.
	''' </summary>
	Protected Sub Button_Nuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
		If Me.pCForm Is Nothing Then Exit Sub

		If Me.pCForm.pFormulario.LimpiarDatosDelFormulario(True) Then
			Me.pCForm.ReConstruirControl(False, False, True)

		End If

	End Sub

	Protected Sub Button_Borrar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

	End Sub


	''' <summary>
	''' Fired by the hidden selector from the client, or called directly from Page_LoadComplete; the
	''' node key arrives in HiddenSelected. Choosing the node that is already selected ends here,
	''' leaving form and title as they are, while an unknown key clears the form.
	''' </summary>
	Protected Sub Button_Seleccionar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HiddenSelector.Click
		Try
			Dim clave As String = HiddenSelected.Value

			Dim oldselectedtnode As cMemoriaNodoRepositorio = Me.pAux.pFalsoArbol.SelectedNode

			Dim selectedrepnodo As cMemoriaNodoRepositorio = Me.pAux.pFalsoArbol.BuscarNodo(clave)

			Dim snulo As Boolean = True
			If selectedrepnodo IsNot Nothing Then

				Me.SeHaEjecutadoSelectodNodeChange = True

				If oldselectedtnode IsNot Nothing Then
					If selectedrepnodo.Clave = oldselectedtnode.Clave Then
						Exit Sub
					End If
				End If
				snulo = False
				Cargarformulario(selectedrepnodo)
				selectedrepnodo.Selected_ = True

				Me.pAux.pSelNode = selectedrepnodo.MiRepositorioNodo

				'Decidir si mostrar el botón guardar si es no editable 
				If Me.pAux.pInfoEd IsNot Nothing Then
					If Me.pAux.pInfoEd.ConBotonDeGrabar Then
						' The save button is added or removed to match the new node's edit info,
						' so moving from an editable node to a read-only one hides it.
						If Not Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Contains(Me.BotonGuardar) Then
							Me.ConstruirBotonGuardar()
							Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(Me.BotonGuardar)
						End If
					Else
						If Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Contains(Me.BotonGuardar) Then
							Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Remove(Me.BotonGuardar)
						End If
					End If
				End If


				If cCom.Habilitado("CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR") Then
					cUtilMisc.AniadirScriptEnOnload(Me, "javascript:OcultarArbolSiempre();")
				End If


				' Each node change is audited with the node and its edit info.
				cAuditoria.LogAudit_RepositorioArbolNodeClick_(Me.pAux.Rep, cAuditoria.eAuditoriaAccion.Visualizar, Me.pAux.pSelNode, Me.pAux.pInfoEd)

			Else
				Me.SeHaEjecutadoSelectodNodeChange = False
			End If
			If snulo Then
				Me.SinFormulario()
			End If

			Call Me.CargarTituloDeLaPagina()

		Catch ex As Exception
			cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "Arbol_SelectedNodeChanged", Me, Me.MyBody.ID)
		End Try

	End Sub

#End Region

End Class
