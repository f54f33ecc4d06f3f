' Shows the organisation's areas as a TreeView, with an optional filter dropdown and a form for
' the selected area. The state that must outlive a request lives in the nested serializable class:
' Page_Unload stores it in Session under "WFOrganigramaForm", and RecuperarDatos restores it on
' postback before the form control is rebuilt. The tree loads lazily. Nodes below the configured
' depth get a placeholder "..." child, which Arbol_TreeNodeExpanded swaps for the real children.
' Selecting a node, or finding the user's own area while building the tree, loads that area's
' designer form into DivFormulario.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Apunte

Partial Public Class WFOrganigramaForm
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Node values are this prefix plus the area Id, for example "A15". The selection and expand
    ''' handlers split them back into the first character and the rest.
    ''' </summary>
    Private Const PREFIJO_AREA As String = "A"


#Region "cWFOrganigramaFormAux_ "
    ''' <summary>
    ''' Serializable so it can be kept in Session between requests. pArea is the area whose form is
    ''' shown, and pAreasFiltradas holds the area ids of the active filter. Nothing in
    ''' pAreasFiltradas means the tree is not filtered.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFOrganigramaFormAux_
        Inherits cAuxPage_
        Public pArea As cArea
        Public pAreasFiltradas As Collection = Nothing
        Public pAreaFiltros As Collection = Nothing
        'Manejo del indicativo modal
        Public pHidden_IndicativoModal As String

    End Class
#End Region 'cWFOrganigramaFormAux_

    ''' <summary>
    ''' Control built for the current area's form. FormularioParaLanzadores returns it when set, and
    ''' Page_SaveStateComplete passes it to the modal handling.
    ''' </summary>
    Dim pCForm As cControlFormulario
    Protected pAux As New cWFOrganigramaFormAux_
    ''' <summary>
    ''' Depth of the tree that starts expanded, read from ORGANIGRAMA_NIVELES_DESPLEGADOS with 2 as
    ''' the fallback.
    ''' </summary>
    Protected DefaultLevel As Integer

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

#Region "Control de Eventos de Pagina"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            MyBody.Attributes.Remove("onload")
            ' pb_Com must be set here first, because the cCom property and nearly every later step
            ' read it.
            pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSOrganigramaForm.js", True, False, False, 0, True)
            pAux.vSesionName = "WFOrganigramaForm"
            DefaultLevel = CInt(cCom.Get_ConfigValue2LongValue("ORGANIGRAMA_NIVELES_DESPLEGADOS", 2))
            If Not pAux.pb_Com.EsVisible("PAGINA_ORGANIGRAMA") Then
                Me.form1.Controls.Clear()
                cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing), Response, Session, "WFOrganigramaForm.aspx", True, 0, False)
            End If

            'Compruebo si hay un mensaje a mostrar de una página anterior para mostrarlo si es el caso en un modal.
            cUtilMisc.EjecutarMensajeDeAnteriorPagina(Session, MyBody)

            ' The first request builds the tree and logs the access. A postback restores the
            ' session copy of pAux instead and recreates the form control, since dynamic controls
            ' must be rebuilt on every request before their events and values can be handled.
            If Not IsPostBack Then
                CargarArbolAreas()
                cAuditoria.LogAudit_Organigrama_(pAux.pb_Com, cAuditoria.eAuditoriaAccion.Acceso, "¬Organigrama")
            Else
                RecuperarDatos()
                If pAux.Formulario IsNot Nothing Then
                    Cargarformulario(pAux.Formulario)
                End If
            End If

            ' Runs on every request because CargarFiltros re-reads the filter list and decides
            ' whether the dropdown is visible.
            CargarFiltros()
            CargarCabeceraInfo()
            ' The hidden field gets "1" or "0" for the page script, depending on the
            ' CONFIG_TREEVIEW_SCROLL setting.
            Me.INFO_TREEVIEW_SCROLL_MODE.Value = IIf(cCom.Get_ConfigValue1("CONFIG_TREEVIEW_SCROLL"), "1", "0")
            cUtilcomportamientoAlCerrarAgenda.COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(Me.cCom, Me)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Only a shortcut to pAux.pb_Com, so it is Nothing until Page_Load has prepared the page, or
    ''' after RecuperarDatos swaps in the session copy.
    ''' </summary>
    Protected ReadOnly Property cCom As cComunArea
        Get
            cCom = pAux.pb_Com
        End Get
    End Property

    Protected Sub CargarCabeceraInfo()
        'Modificamos las cabeceras ( el Page_Unload la enviará a la sesión )
        BarraPrincipal.InicializarCabecera(cCom, True)
        BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
        BarraPrincipal.PintarTabs_(False, String.Empty)

        Header.Title = cCom.GetWord("¬Organigrama", Nothing)
        ' The "lateral" layout keeps the side bar that shows or hides the tree. Any other value
        ' hides that bar and lets the header bar carry the tree and its title.
        If Me.cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "lateral" Then
            cUtilMisc.faux_set_tooltip(Page, TDBarraExpandir, cCom.GetWord("¬Mostrar/Ocultar Arbol", Nothing), cUtilMisc.TooltipPosition.Right, "")
        Else
            TDBarraExpandir.Style.Item("display") = "none"
            TDBarraExpandir.Attributes.Remove("onclick")
            BarraPrincipal.ConArbol = True
            BarraPrincipal.AniadirTitulo()
        End If


        SpanSimboloExpand.Attributes("class") = " PWArbolVisible "
        SpanSimboloExpand.Style.Item("background-image") = "url('" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "')"

        ' These two script functions give JSOrganigramaForm.js the icon URLs for the visible and
        ' hidden states of the tree tab.
        Dim ScripM As String = "function f_organigramaform_get_icono_back() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "';} "
        Dim ScripG As String = "function f_organigramaform_get_icono_go() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_oculto.gif", cCom) & "';} "
        MyBody.Controls.Add(cUtilMisc.fAux_Script(ScripM))
        MyBody.Controls.Add(cUtilMisc.fAux_Script(ScripG))

        ' Reading FormularioParaLanzadores here may build the placeholder form when no area form
        ' has been loaded yet.
        BarraPrincipal.CFParaElmentosModales = Me.FormularioParaLanzadores

    End Sub


    Public ReadOnly Property FormularioParaLanzadores() As cControlFormulario
        Get
            ' Returns the control built by Cargarformulario when there is one. Otherwise it builds
            ' a control into the hidden DIV around a cCatalogFormularioDePalo. That placeholder
            ' form is created on the first request, or whenever pAux has no form. The result is
            ' not stored in pCForm.
            If pCForm IsNot Nothing Then Return pCForm
            If Me.IsPostBack = False Or pAux.Formulario Is Nothing Then
                pAux.Formulario = New cCatalogFormularioDePalo(pAux.pb_Com)
            End If
            FormularioParaLanzadores =
                cUtilForm.CrearControlFormulario_(pAux.Formulario, HiddenDIV_FormularioOculto, Me,
                False, "DIVControlFormulario", Me.INFO_Tocado, False, False, False, False, Nothing, Nothing)
        End Get
    End Property


    Protected ReadOnly Property NombreArea() As String
        Get
            ' Returns an empty string while no area is selected.
            If pAux.pArea Is Nothing Then Return ""
            Return pAux.pArea.Nombre
        End Get
    End Property

    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        'Incluimos la siguiente informacion para poder manejar las cargas de agenda
        HiddenCurrentValueFormXPage.Value = pAux.vSesionName


        ' Tooltips and modal handling are applied here, after view state is saved, so they see the
        ' final state of the controls.
        cUtilMisc.faux_set_tooltip(Page, DropDownListFiltro, pAux.pb_Com.GetWord("¬Filtro", Nothing), cUtilMisc.TooltipPosition.Bottom, "")

        cUtilModal.GestionDeCamposModales(Me.DivCapaModal, Me.DivCapaOpaca, Me.Hidden_IndicativoModal, Me, pAux.pControlesOcultosParaVisualizarCapaModal, pCForm)

    End Sub

    Protected Sub RecuperarDatos()
        Dim pAux_ = CType(Session("WFOrganigramaForm"), cWFOrganigramaFormAux_)
        ' If the session entry has expired, the fresh pAux built for this request is kept, because
        ' a redirect would not work inside a dialog.
        If pAux_ Is Nothing Then
            'Aqui no podemos redirigir a un error ya que esta funcion la llamamos en el post back y
            'en un apddialog no funcionaria
            Exit Sub
        End If
        ' From here on, this request works with the session copy, so its database handle is
        ' reopened.
        pAux = pAux_
        pAux.ReabrirBD_()
        pAux.vSesionName = "WFOrganigramaForm"
        pAux.pb_Com.Traducir = Request.QueryString("traducir")  '  En el ContextMenú del filtro|Eliminar
    End Sub

    ''' <summary>
    ''' Copies the modal indicator from its hidden field into pAux so that it is saved to Session
    ''' together with the rest of the state.
    ''' </summary>
    Protected Shadows Function GuardarDatosParaPostback() As cWFOrganigramaFormAux_
        pAux.pHidden_IndicativoModal = Me.Hidden_IndicativoModal.Value

        Return pAux
    End Function


    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs on every request, including the first, so a later postback always finds a saved
        ' pAux unless the session is lost.
        Session("WFOrganigramaForm") = GuardarDatosParaPostback()
        cUtilMisc.SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

#End Region 'Control de Eventos de Pagina

#Region "Funciones"

    ''' <summary>
    ''' Clears and rebuilds the whole tree from the root areas. With AreasParaFiltrar set to
    ''' Nothing, every area is shown. If the roots cannot be loaded, it reports the error and leaves
    ''' the tree as it was.
    ''' </summary>
    Protected Sub CargarArbolAreas(Optional ByRef AreasParaFiltrar As Collection = Nothing)
        Try
            If cCom.OrganigramaAreas(False).AreasRaiz Is Nothing Then
                cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error al cargar las áreas", Nothing), cCom, "WFOrganigramaForm.CargarArbolAreas", Me.Page, "MyBody")
                Exit Sub
            End If

            Arbol.Nodes.Clear()
            Areas2TreeViewNodes(cCom.OrganigramaAreas(False).AreasRaiz, Arbol.Nodes, DefaultLevel, AreasParaFiltrar)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarArbolAreas", Me, "MyBody")
        End Try
    End Sub

    Protected Sub Areas2TreeViewNodes(ByRef Areas As Collection, ByRef Nodes As TreeNodeCollection, ByVal NivelLimite As Integer, Optional ByRef AreasParaFiltrar As Collection = Nothing)
        Dim vArea As cArea
        Dim vNode As TreeNode
        Try
            For Each vArea In Areas
                ' A filtered-out area also drops its whole subtree, because children are only ever
                ' added under their parent's node.
                If Not AreasParaFiltrar Is Nothing Then
                    If Not AreasParaFiltrar.Contains(vArea.Id) Then Continue For
                End If

                With vArea
                    vNode = New TreeNode(.Nombre, PREFIJO_AREA & .Id)
                    vNode.ImageUrl = cAppIco.UrlIcoXId(.IdIcono, cCom)

                    Nodes.Add(vNode)

                    ' With NivelLimite 2, areas of Nivel 0 and 1 start expanded and deeper ones
                    ' collapsed. The check below may still expand the branch that leads to the
                    ' user's own area.
                    If .Nivel <= NivelLimite - 1 Then vNode.Expand() Else vNode.Collapse()

                    ' When ORGANIGRAMA_DESPLEGAR_MI_AREA is enabled, the branch containing the
                    ' user's area is expanded. The user's own area is also selected and its form
                    ' loaded.
                    If cCom.Habilitado("ORGANIGRAMA_DESPLEGAR_MI_AREA") Then
                        If .AreasInferiores(True).Contains(cCom.MiAreaId) Then
                            vNode.Expand()
                        End If
                        If .Id = cCom.MiAreaId Then
                            vNode.Select()
                            Cargarformulario(vArea)
                            pAux.pArea = vArea
                        End If

                    End If

                    ' Children are built only when this node is expanded. Otherwise a placeholder
                    ' child with the value node value & "..." (for example "A15...") keeps the
                    ' expand icon visible. Example: with NivelLimite 2, a Nivel 2 area that is not
                    ' on the user's branch gets only the placeholder.
                    If .AreasInferiores(False).Count > 0 Then
                        If .Nivel <= NivelLimite - 1 Or vNode.Expanded.Value Then
                            Areas2TreeViewNodes(.AreasInferiores(False), vNode.ChildNodes, NivelLimite, AreasParaFiltrar)
                        Else
                            Dim vFalsoNodeHijo As New TreeNode("...", vNode.Value & "...")
                            vNode.ChildNodes.Add(vFalsoNodeHijo)

                        End If
                    End If

                End With
            Next
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Areas2TreeViewNodes", Page, "MyBody")
        End Try
    End Sub

    Protected Sub Arbol_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Arbol.SelectedNodeChanged
        Try
            Dim vPre, vId As String
            ' "A15" splits into "A" and "15". An empty SelectedValue makes Substring throw, which
            ' the Catch logs. Ids that are not in TodasLasAreas are ignored.
            vPre = Arbol.SelectedValue.Substring(0, 1)
            vId = Arbol.SelectedValue.Substring(1, Arbol.SelectedValue.Length - 1)
            If vPre = PREFIJO_AREA AndAlso cCom.OrganigramaAreas(False).TodasLasAreas.Contains(vId) Then
                Dim vArea As cArea = cCom.OrganigramaAreas(False).TodasLasAreas(vId)
                Cargarformulario(vArea)
                ' pArea is set only after Cargarformulario, because Cargarformulario compares the
                ' new area against the one shown before.
                pAux.pArea = vArea
                cAuditoria.LogAudit_OrganigramaNodeClick_(cCom, cAuditoria.eAuditoriaAccion.Acceso, vId, vArea.Nombre)
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Arbol_SelectedNodeChanged", Me, MyBody.ID)
        End Try
    End Sub


    Protected Sub Cargarformulario(ByVal aArea As cArea)
        Try
            ' With no previous area, it adopts aArea and clears the form so that the form is
            ' loaded.
            If pAux.pArea Is Nothing Then
                pAux.pArea = aArea
                pAux.Formulario = Nothing
            End If
            ' An area without AreaTipo shows no form. A form is reloaded when the area changes or
            ' no form is cached. Selecting the same area again reuses the cached form.
            If aArea.AreaTipo Is Nothing Then
                pAux.Formulario = Nothing
            ElseIf pAux.pArea.Id <> aArea.Id Or pAux.Formulario Is Nothing Then
                pAux.Formulario = New cCatalogFormulario(cCom)
                ' If the designer named by the area type fails to load, no form is shown rather
                ' than a half-built one.
                If pAux.Formulario.LoadXNombre(aArea.AreaTipo.CatalogFormularioDesigner, Nothing, False, False, String.Empty, String.Empty, True) Then
                    pAux.Formulario.IdRegistroDatos = aArea.Id
                    pAux.Formulario.CargarEstructuraFormulario(False, Nothing)
                    pAux.Formulario.CargarDatosDelformularioXId(aArea.Id, False, False, False)
                Else
                    pAux.Formulario = Nothing
                End If
            End If

            ' The panel is cleared every time, so an area without a form leaves it empty.
            DivFormulario.Controls.Clear()
            If pAux.Formulario IsNot Nothing Then
                Cargarformulario(pAux.Formulario)
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Cargarformulario", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Same name, different parameter: this overload builds the control for an already loaded form
    ''' into DivFormulario and keeps it in pCForm.
    ''' </summary>
    Protected Sub Cargarformulario(ByRef aForm As cCatalogFormulario)
        Try
            pCForm =
                cUtilForm.CrearControlFormulario_(aForm, DivFormulario, Me,
                False, "DIVControlFormulario", Me.INFO_Tocado, True, False, False, False, Nothing, Nothing)


        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Cargarformulario", Me, "MyBody")
        End Try
    End Sub

    Protected Sub CargarFiltros()
        Try
            ' The dropdown div stays hidden unless at least one filter exists. Items are added
            ' only on the first request, and view state keeps them on postbacks.
            DropDownListFiltro.EnableViewState = True
            DivSelectFiltro.Style.Item("display") = "none"
            pAux.pAreaFiltros = cAreaFiltro.LeerAreaFiltros(cCom)

            If pAux.pAreaFiltros Is Nothing Then Exit Sub
            If pAux.pAreaFiltros.Count = 0 Then Exit Sub

            DivSelectFiltro.Style.Item("display") = "inline"

            If Not Me.IsPostBack Then
                DropDownListFiltro.Items.Clear()

                ' The empty value of this "all" entry is what
                ' DropDownListFiltro_SelectedIndexChanged treats as no filter.
                DropDownListFiltro.Items.Add(New ListItem("[" & cCom.GetWord("¬Todos", Nothing) & "]", ""))


                For Each vAreaFiltro As cAreaFiltro In pAux.pAreaFiltros
                    DropDownListFiltro.Items.Add(New ListItem(vAreaFiltro.Descripcion, vAreaFiltro.Id))
                Next
            End If


        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarFiltros", Me, "MyBody")
        End Try
    End Sub

    Protected Sub DropDownListFiltro_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownListFiltro.SelectedIndexChanged
        Try
            Dim vId As String = Me.DropDownListFiltro.SelectedItem.Value
            Dim vAreaFiltro As cAreaFiltro
            'Cargamos las areas para el filtro seleccionado
            pAux.pAreasFiltradas = Nothing
            If vId <> "" AndAlso pAux.pAreaFiltros IsNot Nothing AndAlso pAux.pAreaFiltros.Contains(vId) Then
                vAreaFiltro = pAux.pAreaFiltros(vId)
                pAux.pAreasFiltradas = vAreaFiltro.FiltrarAreas(Nothing)
            End If

            ' The filter is kept in pAux, so later lazy expansions apply it as well.
            CargarArbolAreas(pAux.pAreasFiltradas)

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "DropDownListFiltro_SelectedIndexChanged", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Empty handler. Collapsing a node needs no server work.
    ''' </summary>
    Protected Sub Arbol_TreeNodeCollapsed(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles Arbol.TreeNodeCollapsed

    End Sub

    Protected Sub Arbol_TreeNodeExpanded(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles Arbol.TreeNodeExpanded
        Dim vValueNode As String = e.Node.Value

        ' Only the first child is checked, because of the Exit For. The placeholder is always the
        ' sole child that Areas2TreeViewNodes adds.
        For Each vNode As TreeNode In e.Node.ChildNodes
            If vNode.Value = vValueNode & "..." Then
                Dim vPre, vId As String
                'Borro el elemento fantasma 
                e.Node.ChildNodes.Remove(vNode)
                vPre = e.Node.Value.Substring(0, 1)
                vId = e.Node.Value.Substring(1, e.Node.Value.Length - 1)
                If vPre = PREFIJO_AREA AndAlso cCom.OrganigramaAreas(False).TodasLasAreas.Contains(vId) Then
                    Dim vArea As cArea = cCom.OrganigramaAreas(False).TodasLasAreas(vId)
                    ' Passing Nivel + 1 as the limit loads a single level. For example, expanding
                    ' a Nivel 2 area gives limit 3, so its Nivel 3 children fail the check 3 <= 2
                    ' and get placeholders of their own. The current filter is applied again here.
                    Areas2TreeViewNodes(vArea.AreasInferiores(False), e.Node.ChildNodes, vArea.Nivel + 1, pAux.pAreasFiltradas)
                End If

            End If
            Exit For
        Next
    End Sub


#End Region 'Funciones

End Class
