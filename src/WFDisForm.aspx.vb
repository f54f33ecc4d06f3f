' Server side of a form-designer page: each request rebuilds the header bar and its toolbar
' buttons, and most buttons hand their work to client script functions named in their onclick
' handlers. Page state lives in one cWFDisenoAux_ object (pAux) kept in Session under the key held
' in vSesionName. The first request clears that entry, Page_Load swaps in the stored copy through
' RecuperarDatos, and Page_Unload writes pAux back. Page_Load must set pAux.pb_Com before the
' header and buttons are built, because cCom reads it for translations, icons and configuration. A
' form name from the query string or from the ReloadformDesigner session value reaches the client
' as the frminicial body attribute along with a startup script, and access depends on the
' CONFIG_DESARROLLO feature.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Comunes.cUtilCadena
Imports _Apunte.cCatalogFormulario
Imports _Apunte
Imports _Comunes
Imports _Apunte.cOrdenesCatalogFrm
Imports _Apunte.cUtilCaracteresEspeciales
Imports System.Web.UI.HtmlControls


Partial Class WFDisForm
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Form controller that ButtonRefrescar_Click uses to rebuild the designed control;
    ''' SinFormulario resets it to Nothing together with pAux.Formulario.
    ''' </summary>
    Private pCForm As cControlFormulario

    ''' <summary>
    ''' Per-page state carried across requests through Session; RecuperarDatos replaces the fresh
    ''' instance created here whenever Session already holds one.
    ''' </summary>
    Protected pAux As New cWFDisenoAux_
    ''' <summary>
    ''' Typed views of the request's profile and application object; each read casts again, so an
    ''' object of another type raises an InvalidCastException.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.Global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.Global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Shortcut to the helper kept in pAux; it is Nothing until Page_Load assigns pAux.pb_Com, so
    ''' nothing that reads it may run earlier.
    ''' </summary>
    Protected ReadOnly Property cCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property
    ''' <summary>
    ''' True only on the first, non-postback request, and only when both the element and the value
    ''' to preselect are set; And evaluates all three operands every time.
    ''' </summary>
    Protected ReadOnly Property ForzarSeleccion() As Boolean
        Get
            Return Not IsPostBack And Not cUtilCadena.IsNull(pAux.ForzarSeleccionElemento) And Not cUtilCadena.IsNull(pAux.ForzarSeleccionValor)
        End Get
    End Property

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    Public SeHaEjecutadoSelectodNodeChange As Boolean = False
    ''' <summary>
    ''' Each button field gets an instance here, but its Construir method replaces it with a new
    ''' control before adding it to the page.
    ''' </summary>
    Protected BotonRefrescarV As New HtmlGenericControl("span")
    Protected BotonRefrescarHd As New System.Web.UI.WebControls.Button
    Protected BotonXML As HtmlGenericControl = New HtmlGenericControl("span")
    Protected BotonVerXML As HtmlGenericControl = New HtmlGenericControl("span")
    Protected BotonXMLHd As New Button
    Protected BotonGuardar As New Button
    Protected BotonPA2Resp As New HtmlGenericControl("span")
    Protected BotonResp2PA As New HtmlGenericControl("span")
    Protected BotonConvertPA2Resp As New HtmlGenericControl("span")
    Protected BotonPropiedadesForm As New HtmlGenericControl("span")
    Protected BotonCopiarForm As New HtmlGenericControl("span")
    Protected BotonBuscadorForm As New HtmlGenericControl("span")
    Protected BotonBorrarForm As New HtmlGenericControl("span")
    Protected BotonNuevoForm As New HtmlGenericControl("span")
    Protected BotonDisenarform As New HtmlGenericControl("span")
    Protected BotonListaform As New HtmlGenericControl("span")
    Protected BotonRefrescarForm As New HtmlGenericControl("span")
    Protected SpanTituloform As New HtmlGenericControl("span")
    Const PREFIJO As String = "DS"

    ''' <summary>
    ''' When True, Page_Unload drops the Session entry instead of saving pAux back.
    ''' </summary>
    Protected LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina As Boolean = False
    ''' <summary>
    ''' Chooses which header layout CargarCabeceraInfo builds; Page_Load sets it to True before that
    ''' call.
    ''' </summary>
    Protected AbiertoNuevaVentana As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' IIf evaluates both branches, which does no harm here because reading a missing query key
        ' just yields Nothing; with no id the page works on the repository id prueba.
        pAux.IdRep = CStr(IIf(Request.QueryString("id") Is Nothing, "prueba", Request.QueryString("id")))
        pAux.vSesionName = "WFDisenoForm"
        ' A first request starts clean: designer state left in Session from an earlier visit and
        ' any view state are discarded, so RecuperarDatos below finds nothing to restore.
        If Not IsPostBack Then
            Session("WFDisenoForm") = Nothing
            ViewState.Clear()
        End If

        MyBody.Attributes("onload") = String.Empty
        ' Prepares the page and loads the designer's client script; the returned helper must be
        ' stored before any translation, icon or configuration lookup below.
        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSDisenoForm.js", True, False, True, 0, True)

        ' IIf returns Object, so ToLower and Trim are late-bound calls; a missing nbform becomes
        ' an empty string, and ' Clientes ' becomes 'clientes'.
        Dim cad As String = (IIf(Request.QueryString("nbform") Is Nothing, String.Empty, Request.QueryString("nbform"))).tolower.trim()

        ' The query-string form takes precedence over the ReloadformDesigner session value; either
        ' way the name goes into the frminicial body attribute, a script calls
        ' CargarFormularioInicial(true), and the name is HTML-encoded before it enters the title.
        If IsNotNull(cad) Then
            MyBody.Attributes("frminicial") = cad
            Dim strScript As String = "CargarFormularioInicial(" + "true" + ");"
            Controls.Add(cUtilMisc.fAux_Script(strScript, "ScriptCargarArbol"))
            Header.Title = "Diseñador de Formularios:" & HttpUtility.HtmlEncode(cad)
        ElseIf Not cUtilCadena.IsNull(CStr(Session("ReloadformDesigner"))) Then
            MyBody.Attributes("frminicial") = CStr(Session("ReloadformDesigner"))
            Header.Title = "Diseñador de Formularios:" & HttpUtility.HtmlEncode(CStr(Session("ReloadformDesigner")))
            Dim strScript As String = "CargarFormularioInicial(" + "true" + ");"
            Controls.Add(cUtilMisc.fAux_Script(strScript, "ScriptCargarArbol"))
        End If

        AbiertoNuevaVentana = True

        ' Without the CONFIG_DESARROLLO feature the form is emptied and the user is redirected
        ' with a translated message; whether the steps below still run depends on MensajeRedirect.
        If Not pAux.pb_Com.Habilitado("CONFIG_DESARROLLO") Then
            form1.Controls.Clear()
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing), Response, Session, "WFDisenoForm.aspx", True, 0, False)
        End If

        ' Relies on vSesionName, set above, to find the Session entry; when one exists, pAux
        ' becomes the stored object, so the values just set on the fresh instance, such as IdRep
        ' and pb_Com, give way to the stored ones.
        RecuperarDatos()

        ' With no form loaded, the page state is reset so the later steps see no form.
        If pAux.Formulario Is Nothing Then
            SinFormulario()
        End If

        ' Builds the header last, once pAux is final, because tab painting checks pAux.Formulario.
        CargarCabeceraInfo()
    End Sub
    ''' <summary>
    ''' Runs after every Load handler: exposes the Session key name to client script through a
    ''' hidden field and queues CargarArbol('') to load the tree.
    ''' </summary>
    Protected Sub Page_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        HiddenCurrentValueFormXPage.Value = pAux.vSesionName

        Dim strScript As String = "CargarArbol('');"
        Controls.Add(cUtilMisc.fAux_Script(strScript, "ScriptCargarArbol"))
    End Sub
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        ' Saving at the end of each request is what lets the next postback's RecuperarDatos pick
        ' up the same pAux, including changes made during this request.
        If LimpiarSesion_Ya_Se_Ha_cerrado_La_Pagina Then
            Session(pAux.vSesionName) = Nothing
        Else
            Session(pAux.vSesionName) = pAux 'Retornarla al session
        End If

        ' Runs whichever branch was taken above.
        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

    Protected Sub RecuperarDatos()

#Region "Recuperar pAux y cCom del Session"
        ' A missing or cleared entry leaves the freshly created pAux in place.
        Dim pAuxTEMP As cWFDisenoAux_ = CType(Session(pAux.vSesionName), cWFDisenoAux_)
        If pAuxTEMP Is Nothing Then
            Exit Sub
        End If

        pAux = pAuxTEMP
        ' The stored object is reused, so ReabrirBD_ runs on it right away, and the translation
        ' switch is then refreshed from this request's traducir query value.
        pAux.ReabrirBD_()
        ' Traducción
        pAux.pb_Com.Traducir = Request.QueryString("traducir")

#End Region

    End Sub
    Protected Sub CargarCabeceraInfo()
        ' The second argument is True only when the page is not in the new-window layout.
        BarraPrincipal.InicializarCabecera(Me.cCom, Not AbiertoNuevaVentana)
        ' In the new-window layout the first two bars are hidden and emptied, notices are turned
        ' off and only the tabs are painted; INFO_Tocado's ID is passed when a form is loaded,
        ' otherwise an empty string.
        If AbiertoNuevaVentana Then
            BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
            BarraPrincipal.ContenedorBarraCero.Style("display") = "none"
            BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()
            BarraPrincipal.MostrarAvisos = False
            BarraPrincipal.PintarTabs_(AbiertoNuevaVentana, IIf(Not pAux.Formulario Is Nothing, INFO_Tocado.ID, String.Empty))
            'No hay Barra0 ni Barra1
        Else
            ' Full layout: the bar is filled with the processes and repositories kept in Session
            ' before the tabs and title are drawn.
            BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.PintarTabs_(AbiertoNuevaVentana, IIf(Not pAux.Formulario Is Nothing, INFO_Tocado.ID, String.Empty))
            CargarTituloDeLaPagina()
        End If

        ' Runs for both layouts.
        CargarBotonesAdicionalesEnLabarraDeTareas()
    End Sub
    Public Sub CargarTituloDeLaPagina()
        ' Initializes the header again, this time with True, before the title is set.
        BarraPrincipal.InicializarCabecera(Me.cCom, True)
        ' Without a repository there is nothing to build the title from, so the header keeps what
        ' the initialization gave it.
        If pAux.Rep Is Nothing Then
            Exit Sub
        End If

        Dim NombreDeAplicacion As String = cCom.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION")

        Dim nombreOriginal As String = pAux.Rep.Nombre
        Dim idiomaOriginal As String = String.Empty
        Dim Icono As String = String.Empty

        ' This call fills idiomaOriginal and Icono through its by-reference arguments; when Icono
        ' comes back empty, the single-result overload applied to the repository tooltip supplies
        ' it.
        Grupo_Icono_Idioma(cCom, nombreOriginal, idiomaOriginal, Icono)

        If cUtilCadena.IsNull(Icono) Then
            Icono = Grupo_Icono_Idioma(cCom, pAux.Rep.Get_Tooltip)
        End If

        ' The separator appears only when both parts exist: application name 'Portal' with Icono
        ' 'Ventas' gives 'Portal / Ventas', while an empty Icono gives just 'Portal'.
        Dim segundoIDestaApp As String = CStr(IIf(cUtilCadena.IsNull(NombreDeAplicacion) Or cUtilCadena.IsNull(Icono), String.Empty, " / "))
        Header.Title = NombreDeAplicacion & segundoIDestaApp & Icono
        Header.Title = Header.Title.Trim
        ' nombreOriginal is cleared and reused as the output of the second call, which works on
        ' TituloExtendido or, when that is empty, on the repository name.
        nombreOriginal = String.Empty
        Grupo_Icono_Idioma(cCom, CStr(IIf(cUtilCadena.IsNull(pAux.Rep.TituloExtendido), pAux.Rep.Nombre, pAux.Rep.TituloExtendido)), idiomaOriginal, nombreOriginal)
        BarraPrincipal.TituloContenido = nombreOriginal
        ' The tree sits in the header when CONFIG_VISTA_ARBOLES reads 'cabecera', which is also
        ' the fallback value passed to the lookup.
        BarraPrincipal.ConArbol = cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "cabecera"

        BarraPrincipal.AniadirTitulo()
    End Sub
    Protected Sub CargarBotonesAdicionalesEnLabarraDeTareas()
        ' Only the additional-buttons container is cleared; the new, search, properties and copy
        ' buttons go straight into BarraPrincipal.Controls. The call order below sets the order of
        ' the buttons within each container.
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Clear()
        ConstruirBotonNuevoForm()
        ConstruirBotonBuscadorForm()
        ConstruirBotonListaForm()
        ConstruirBotonDisenarForm()
        ConstruirBotonPropiedadesForm()
        ConstruirBotonCopiarForm()
        ConstruirBotonXML()
        ConstruirBotonConvertPA2Responsive()
        ConstruirBotonResponsive2PA()
        ConstruirBotonPA2Responsive()
        ConstruirBotonBorrarForm()
        ConstruirBotonRefrescarForm()
    End Sub
    Sub SinFormulario()
        pAux.Formulario = Nothing
        pCForm = Nothing
    End Sub
    Sub ConstruirBotonNuevoForm()
        ' Each Construir method replaces its field with a new control, so the field points to the
        ' control actually rendered on this request.
        BotonNuevoForm = New HtmlGenericControl("span")

        BotonNuevoForm.ID = "btnNuevoForm"


        ' The tooltip text goes through GetWord for translation, and BarraPrincipal.ID is passed
        ' along with the control.
        cUtilMisc.faux_set_tooltip(Me, BotonNuevoForm, cCom.GetWord("¬Nuevo Formulario", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonNuevoForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonNuevoForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("add.png", cCom) & "') no-repeat scroll center center; "
        BotonNuevoForm.Attributes("onclick") = "ShowNewFormDialog(true);"
        ' Among the buttons built by CargarBotonesAdicionalesEnLabarraDeTareas, only this one and
        ' the search button are visible at load; the rest start with display none.
        BotonNuevoForm.Style("display") = "inline-block"
        BotonNuevoForm.Style("float") = "left"
        BotonNuevoForm.Style("margin-right") = "20px"

        BarraPrincipal.Controls.Add(BotonNuevoForm)
    End Sub
    ''' <summary>
    ''' Builds a visible span and a hidden server Button: a client click on the span ends in a click
    ''' on the hidden button, whose postback runs ButtonRefrescar_Click. The handler is wired here,
    ''' so this method has to run again on that postback for the event to fire.
    ''' </summary>
    Sub ConstruirBotonRefrescar()
        BotonRefrescarV = New HtmlGenericControl("span")

        BotonRefrescarV.ID = "refrescarV"

        cUtilMisc.faux_set_tooltip(Me, BotonRefrescarV, cCom.GetWord("¬Refrescar", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonRefrescarV.Attributes("class") = " btn btn-plan navbar-btn "
        ' The icon and its hover version are set through CSS rules appended to DynamicStyles and
        ' keyed by the client ID, which takes the control to render under the BarraPrincipal_
        ' prefix.
        DynamicStyles.InnerHtml &= "#BarraPrincipal_" & BotonRefrescarV.ID & " { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.png", cCom) & "') no-repeat scroll center center; } "
        DynamicStyles.InnerHtml &= "#BarraPrincipal_" & BotonRefrescarV.ID & ":hover { background:url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_refrescar_hover.png", cCom) & "') no-repeat scroll center center; } "

        BotonRefrescarHd = New Button
        BotonRefrescarHd.ID = "refrescarHd"
        BotonRefrescarHd.Style("display") = "none"
        AddHandler BotonRefrescarHd.Click, AddressOf ButtonRefrescar_Click


        ' With a form loaded, the click first asks for confirmation because unsaved changes are
        ' lost, then clicks the hidden button; without a form, jQuery clicks it straight away.
        If pAux.Formulario IsNot Nothing Then
            BotonRefrescarV.Attributes("onclick") = cUtilMisc.ConfirmAnGoXId(cCom, "¬Al refrescar los cambios que no ha guardado se perderán", Nothing, _Apunte.cApunteGen.eTiposDeAlert.Question, BarraPrincipal.ID & "_" & BotonRefrescarHd.ID, Nothing, True)
        Else
            BotonRefrescarV.Attributes("onclick") = "$(""#" & BarraPrincipal.ID & "_" & BotonRefrescarHd.ID & """).click();"
        End If

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonRefrescarHd)
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonRefrescarV)
    End Sub
    Sub ConstruirBotonXML()

        BotonXML = New HtmlGenericControl("span")
        BotonXML.ID = "ActualizarXML"

        cUtilMisc.faux_set_tooltip(Me, BotonXML, cCom.GetWord("¬Actualizar esquema XML", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonXML.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonXML.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("actualizar_esquemaXML_b_hover.png", cCom) & "') no-repeat scroll center center; "

        ' Hidden server button wired to DoNothing: a click on it posts back and runs the normal
        ' page cycle with no handler work.
        BotonXMLHd = New Button
        BotonXMLHd.ID = "Dis_ActualizarXML"
        BotonXMLHd.Style("display") = "none"
        AddHandler BotonXMLHd.Click, AddressOf DoNothing
        BotonXML.Attributes("onclick") = "ActualizarXML();"

        ' Both this button and the view-XML button built next start hidden.
        BotonXML.Style("display") = "none"
        BotonXML.Style("margin-right") = "30px"

        ' The view-XML button is added to the container here, before the hidden button and the
        ' update button, so it renders ahead of them.
        ConstruirBotonVerXML()

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonXMLHd)
        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonXML)

    End Sub
    Sub ConstruirBotonVerXML()

        BotonVerXML = New HtmlGenericControl("span")
        BotonVerXML.ID = "VerXML"

        cUtilMisc.faux_set_tooltip(Me, BotonVerXML, cCom.GetWord("¬Ver Esquema XML", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonVerXML.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonVerXML.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("code-24.png", cCom) & "') no-repeat scroll center center; "
        BotonVerXML.Attributes("onclick") = "ShowXMLCode();"

        BotonVerXML.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonVerXML)

    End Sub
    Sub ConstruirBotonConvertPA2Responsive()

        BotonConvertPA2Resp = New HtmlGenericControl("span")
        BotonConvertPA2Resp.ID = "btnConvertResponsive"

        cUtilMisc.faux_set_tooltip(Me, BotonConvertPA2Resp, cCom.GetWord("¬Convertir un formulario en proporciones absolutas a responsive", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonConvertPA2Resp.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonConvertPA2Resp.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("transition-24.png", cCom) & "') no-repeat scroll center center; "
        ' The translated label is escaped as a single-quoted JavaScript argument and passed with
        ' the code CPA2R; the next two buttons call the same client function with R2PA and PA2R.
        BotonConvertPA2Resp.Attributes("onclick") = "btnConvertResponsiveF(" + cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Convertir un formulario en proporciones absolutas a responsive", Nothing), "'") + ",'" & "CPA2R" & "');"

        BotonConvertPA2Resp.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonConvertPA2Resp)

    End Sub
    Sub ConstruirBotonResponsive2PA()

        BotonResp2PA = New HtmlGenericControl("span")
        BotonResp2PA.ID = "btnResponsive2PA"

        cUtilMisc.faux_set_tooltip(Me, BotonResp2PA, (cCom.GetWord("¬Volver a propiedades absolutas", Nothing)), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonResp2PA.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonResp2PA.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("undo-24-b.png", cCom) & "') no-repeat scroll center center; "
        BotonResp2PA.Attributes("onclick") = "btnConvertResponsiveF(" + cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Volver a propiedades absolutas", Nothing), "'") + ",'" & "R2PA" & "');"

        BotonResp2PA.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonResp2PA)

    End Sub
    Sub ConstruirBotonPA2Responsive()

        BotonPA2Resp = New HtmlGenericControl("span")
        BotonPA2Resp.ID = "btnPA2Responsive"

        cUtilMisc.faux_set_tooltip(Me, BotonPA2Resp, (cCom.GetWord("¬Volver a responsive", Nothing)), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonPA2Resp.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonPA2Resp.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("redo-24-b.png", cCom) & "') no-repeat scroll center center; "
        ' The left margin separates this button from the one before it in the container.
        BotonPA2Resp.Style("margin-left") = "30px"
        BotonPA2Resp.Attributes("onclick") = "btnConvertResponsiveF(" + cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Volver a responsive", Nothing), "'") + ",'" & "PA2R" & "');"

        BotonPA2Resp.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonPA2Resp)

    End Sub
    Sub ConstruirBotonPropiedadesForm()
        BotonPropiedadesForm = New HtmlGenericControl("span")
        BotonPropiedadesForm.ID = "btnPropForm"


        cUtilMisc.faux_set_tooltip(Me, BotonPropiedadesForm, cCom.GetWord("¬Propiedades Formulario", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)


        BotonPropiedadesForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonPropiedadesForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("property-24-b.png", cCom) & "') no-repeat scroll center center; "
        BotonPropiedadesForm.Attributes("onclick") = "DisplayPropForm(0);OpenDivProps(true);"
        BotonPropiedadesForm.Style("display") = "none"
        BotonPropiedadesForm.Style("float") = "left"
        ' Like the copy button, this one floats left in BarraPrincipal itself rather than sitting
        ' in the additional-buttons container.
        BarraPrincipal.Controls.Add(BotonPropiedadesForm)
    End Sub
    Sub ConstruirBotonCopiarForm()
        BotonCopiarForm = New HtmlGenericControl("span")
        BotonCopiarForm.ID = "btnCopyForm"

        cUtilMisc.faux_set_tooltip(Me, BotonCopiarForm, cCom.GetWord("Copiar formulario desde...", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonCopiarForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonCopiarForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("copy-24.png", cCom) & "') no-repeat scroll center center; "
        BotonCopiarForm.Attributes("onclick") = "ShowCopyForm()"
        BotonCopiarForm.Style("display") = "none"
        BotonCopiarForm.Style("float") = "left"

        BarraPrincipal.Controls.Add(BotonCopiarForm)
    End Sub
    Sub ConstruirBotonBuscadorForm()
        BotonBuscadorForm = New HtmlGenericControl("span")

        BotonBuscadorForm.ID = "btnBuscarForm"
        cUtilMisc.faux_set_tooltip(Me, BotonBuscadorForm, cCom.GetWord("¬Buscar Formulario", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonBuscadorForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonBuscadorForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("cplanzador_b_hover.png", cCom) & "') no-repeat scroll center center; "
        BotonBuscadorForm.Attributes("onclick") = "DisplayArbolBusqueda();"
        BotonBuscadorForm.Style("display") = "inline-block"
        BotonBuscadorForm.Style("float") = "left"


        BarraPrincipal.Controls.Add(BotonBuscadorForm)
    End Sub
    Sub ConstruirBotonBorrarForm()
        BotonBorrarForm = New HtmlGenericControl("span")
        BotonBorrarForm.ID = "btnBorrarForm"


        cUtilMisc.faux_set_tooltip(Me, BotonBorrarForm, cCom.GetWord("¬Borrar Formulario", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonBorrarForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonBorrarForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("erase.png", cCom) & "') no-repeat scroll center center; "
        ' The margins on both sides keep the delete button apart from its neighbours.
        BotonBorrarForm.Style("margin-left") = "30px"
        BotonBorrarForm.Style("margin-right") = "30px"
        BotonBorrarForm.Attributes("onclick") = "DeleteForm();"
        BotonBorrarForm.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonBorrarForm)

    End Sub
    Sub ConstruirBotonDisenarForm()

        BotonDisenarform = New HtmlGenericControl("span")
        BotonDisenarform.ID = "btnDisenarForm"

        cUtilMisc.faux_set_tooltip(Me, BotonDisenarform, cCom.GetWord("¬Diseñar este formulario", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)


        BotonDisenarform.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonDisenarform.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("design-web-24.png", cCom) & "') no-repeat scroll center center; "

        BotonDisenarform.Attributes("onclick") = "DisplayDisenar();"
        BotonDisenarform.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonDisenarform)
    End Sub
    Sub ConstruirBotonListaForm()

        BotonListaform = New HtmlGenericControl("span")
        BotonListaform.ID = "btnListaForm"
        cUtilMisc.faux_set_tooltip(Me, BotonListaform, cCom.GetWord("¬Lista de controles", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonListaform.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonListaform.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("list-24.png", cCom) & "') no-repeat scroll center center; "
        BotonListaform.Attributes("onclick") = "DisplayLista();"
        BotonListaform.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonListaform)

    End Sub
    Sub ConstruirBotonRefrescarForm()
        BotonRefrescarForm = New HtmlGenericControl("span")
        BotonRefrescarForm.ID = "btnRefreshform"


        cUtilMisc.faux_set_tooltip(Me, BotonRefrescarForm, cCom.GetWord("¬Refrescar", Nothing), cUtilMisc.TooltipPosition.Right, BarraPrincipal.ID)

        BotonRefrescarForm.Attributes("class") = " btn btn-plan navbar-btn  PWDBtnCabDesigner "
        BotonRefrescarForm.Style("background") = "url('" & _Apunte.cAppIco.UrlIcoXNombre("cabecera_boton_refrescar.png", cCom) & "') no-repeat scroll center center; "
        BotonRefrescarForm.Attributes("onclick") = "Refresh();"
        BotonRefrescarForm.Style("display") = "none"

        BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(BotonRefrescarForm)
    End Sub
    ''' <summary>
    ''' Empty handler for BotonXMLHd; it is Shared, so it needs no page instance.
    ''' </summary>
    Shared Sub DoNothing(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Shared Sub PAUX_Refresh(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the designed control only when both the controller and its form exist; INFO_Tocado
    ''' is emptied in either case.
    ''' </summary>
    Protected Sub ButtonRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If pCForm IsNot Nothing AndAlso pCForm.pFormulario IsNot Nothing Then
            pCForm.ReConstruirControl(True, True, True)
        End If
        INFO_Tocado.Value = String.Empty
    End Sub


End Class
