' Edits one rule of a rules engine for workflow processes: its header fields, the phases and
' elements it applies to, its versions, and a tree of conditions for the version being edited. All
' editing state is held in pAux, a serializable object that Page_Unload stores in Session under
' "WFReglaEdicionform". On a postback RecuperarDatosDelPostback restores it; a first request
' builds the rule from the "id" query string instead. Every request then goes through Page_Load to
' Regla2Web, which fills the header fields only on the first load and rebuilds the applications,
' versions and conditions each time, and then to AplicarIdioma. Because the dynamic checkboxes and
' image buttons are recreated during Load, their Click handlers exist again before ASP.NET raises
' postback events. Each handler first copies the form into the rule with Web2Regla, then changes
' the rule or the version, then redraws the affected part.
Imports System.Web.UI
Imports _Comunes
Imports _Apunte

''' <summary>
''' Descripción breve de WFReglaEdicionForm
''' </summary>
Partial Public Class WFReglaEdicionForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Marked Serializable because each instance is put into Session state in Page_Unload and read
    ''' back on the next postback.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFReglasEdicionFormAux
        Inherits cAuxPage_

        ''' <summary>
        ''' The rule being edited. InicializarRegla sets it to Nothing when a numeric id fails to
        ''' load, and every render method returns early in that case.
        ''' </summary>
        Public pRegla As cRegla = Nothing
        ''' <summary>
        ''' Id of the version shown in the version panel. An empty value or an unknown id makes
        ''' VersionEnEdicion fall back to the rule's VersionActual.
        ''' </summary>
        Public pIdVersion As String = String.Empty

    End Class
    ''' <summary>
    ''' The instance created here serves only the first request. On postbacks
    ''' RecuperarDatosDelPostback replaces it with the copy kept in Session.
    ''' </summary>
    Protected pAux As New cWFReglasEdicionFormAux
    ''' <summary>
    ''' Maps IdElemento to the checkbox built for it. Cargar_Apliaciones rebuilds it on each
    ''' rendering, and Web2Regla reads the posted check states from it.
    ''' </summary>
    Protected pChkAplicaciones As New Collection

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' Casts the context profile to the default profile type so that members of the Page
            ' base class are not used instead.
            Profile = CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    ''' <summary>
    ''' Gives typed access to the application's global class for this request.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ApplicationInstance = CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    '-----------------------------------------------
    'mis variables de sitio
    '-----------------------------------------------
    Protected ReadOnly Property MiCom() As cComunArea
        Get
            ' Shared helper returned by PrepararPagina_ in Page_Load. Throughout the page it
            ' supplies translations (GetWord), feature flags (Habilitado), date and hour formats,
            ' and the database clock.
            MiCom = pAux.pb_Com
        End Get
    End Property
    ''' <summary>
    ''' Resolves the version being edited from pAux.pIdVersion, falling back to the rule's current
    ''' version. For example, if pIdVersion is "7" but no version with that key exists any more, the
    ''' current version is returned and, when one exists, its id replaces "7" in pIdVersion. Reading
    ''' this property can therefore change pIdVersion.
    ''' </summary>
    Protected ReadOnly Property VersionEnEdicion() As cReglaVersion
        Get
            If MiRegla Is Nothing Then
                VersionEnEdicion = Nothing
            Else
                ' An empty stored id skips the lookup and returns VersionActual directly, without
                ' writing anything back.
                If Not cUtilCadena.IsNull(pAux.pIdVersion) Then
                    If MiRegla.TodasLasVersiones.Contains(pAux.pIdVersion) Then
                        VersionEnEdicion = MiRegla.TodasLasVersiones(pAux.pIdVersion)
                    Else
                        If Not MiRegla.VersionActual Is Nothing Then
                            pAux.pIdVersion = MiRegla.VersionActual.Id
                        End If
                        VersionEnEdicion = MiRegla.VersionActual
                    End If
                Else
                    VersionEnEdicion = MiRegla.VersionActual
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' Thin wrapper over pAux.pRegla, so the rule set here survives in Session together with the
    ''' rest of pAux.
    ''' </summary>
    Protected Property MiRegla() As cRegla
        Get
            MiRegla = pAux.pRegla
        End Get
        Set(value As cRegla)
            pAux.pRegla = value
        End Set
    End Property

    ''' <summary>
    ''' True both when there is no rule object at all and when the rule has no ID yet, meaning it
    ''' has never been saved. Conditions, versions and the add-condition button are all withheld
    ''' while this is True.
    ''' </summary>
    Protected ReadOnly Property EsNuevaRegla() As Boolean
        Get
            If pAux.pRegla Is Nothing Then
                EsNuevaRegla = True
            Else
                EsNuevaRegla = cUtilCadena.IsNull(pAux.pRegla.ID)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Condition editor controls keyed by condition ID, filled by Cargar_CondicionesRec and walked
    ''' by Web2Regla. Within a request, an ID already present keeps its first control, because
    ''' entries are only added for IDs not yet in the collection.
    ''' </summary>
    Protected pControlesCondiciones As New Collection
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

#Region "Eventos Genéricos"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'quitamos el scripts por defecto para meter los nuestros......
        MyBody.Attributes.Remove("onload")
        ' The body's default onload script is removed on the line above so that the page script
        ' passed here takes its place. The object returned by PrepararPagina_ becomes pb_Com and
        ' is used by MiCom for everything that follows.
        pAux.pb_Com = PrepararPagina_(Me, PreferenciasDeUsuario, False, "./JsLibs/Paginas/JSReglaEdicionForm.js", True, False, False, 0, True)
        ' Access needs two checks: the rules engine must be enabled, and the user must either be a
        ' super-administrator or have editing enabled. On failure the form's controls are cleared,
        ' so nothing of the editor is rendered, and MensajeRedirect shows the message instead.
        If Not MiCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS") Then
            form1.Controls.Clear()
            MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing), Response, Session, "WFReglaEdicionForm.aspx", True, 0, False)
            Exit Sub
        ElseIf Not MiCom.SUPERADMINISTRADOR AndAlso Not MiCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_EDICION") Then
            form1.Controls.Clear()
            MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing), Response, Session, "WFReglaEdicionForm.aspx", True, 0, False)
            Exit Sub
        Else
            ' The header title is set before the rule is loaded, so it appears even if loading
            ' fails.
            CargarCabeceraInfo()
            ' A postback restores pAux from Session, while a first request loads the rule named by
            ' the "id" query string. In both cases Regla2Web(False) and then AplicarIdioma run
            ' next. Rebuilding the dynamic controls at this point is what lets their Click events
            ' fire afterwards.
            If IsPostBack Then
                ' FASE 01: RECUPERAMOS DEL POSTBACK
                RecuperarDatosDelPostback()
            Else
                'FASE 02: DAMOS INICIO A LA PAGINA
                InicializarRegla(Me.Request.QueryString("id"))
            End If
            'FASE 03: MOSTRAMOS RESULTADOS. Mostramos el formulario.
            Regla2Web(False)

            'y aplicamos el idioma
            AplicarIdioma()
        End If
    End Sub

    ''' <summary>
    ''' Unload runs after every event handler, so the rule, the selected version and any edits made
    ''' during the request are in Session for the next postback.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As System.EventArgs) Handles Me.Unload
        Me.Session("WFReglaEdicionform") = Me.pAux
        SalirDeLaPagina(Me.pAux.pb_Com, Session)
    End Sub

#End Region

    ''' <summary>
    ''' If the Session entry is gone, the rule is reloaded from the query string, and unsaved edits
    ''' from earlier postbacks are lost.
    ''' </summary>
    Protected Sub RecuperarDatosDelPostback()
        Dim pTmp As cWFReglasEdicionFormAux = CType(Session("WFReglaEdicionform"), cWFReglasEdicionFormAux)
        If pTmp Is Nothing Then
            InicializarRegla(Request.QueryString("id"))
        Else
            ' The restored object replaces the one built in Page_Load, including the pb_Com just
            ' prepared there. From this point MiCom refers to the Session copy's helper.
            pAux = pTmp
            ' The object came out of Session, so ReabrirBD_ runs on it before the rest of the
            ' request uses it.
            pAux.ReabrirBD_()
            pAux.vSesionName = "WFReglaEdicionform"
            ' The Traducir setting is taken from the current query string on each postback rather
            ' than kept from the earlier request.
            pAux.pb_Com.Traducir = Request.QueryString("traducir")
        End If
    End Sub
#Region "Cargar Aplicacion (Componentes Fijos)"

    Protected Sub CargarCabeceraInfo()
        ' The same translated text is used both as the browser title and as the visible header.
        Header.Title = MiCom.GetWord("¬Definicion de reglas", Nothing)
        WFReglaEdicionForm_Cabecera.InnerText = Header.Title
    End Sub
    ''' <summary>
    ''' Cargo los grid / dropdownlist / etc con los datos basicos por idioma
    ''' </summary>
    Protected Sub AplicarIdioma()
        Me.Title = MiCom.GetWord("¬Edición de regla", Nothing)
        lbReglaEstado.InnerText = MiCom.GetWord("¬Habilitada", Nothing)
        LbReglaNombre.InnerText = MiCom.GetWord("¬Nombre de la Regla", Nothing)
        lbReglaResultado.InnerText = MiCom.GetWord("¬Variable resultado", Nothing)
        lbReglaDictamen.InnerText = MiCom.GetWord("¬Variable dictamen", Nothing)
        lbReglaOrigenDeDatos.InnerText = MiCom.GetWord("¬Origen de datos", Nothing)
        lbReglaProceso.InnerText = MiCom.GetWord("¬Proceso", Nothing)
        lbReglaTipo.InnerText = MiCom.GetWord("¬Tipo de Regla", Nothing)
        lbReglaTipoEjec.InnerText = MiCom.GetWord("¬Momento de ejecución", Nothing)
        lbReglaDescripcion.InnerText = MiCom.GetWord("¬Descripción", Nothing)
        LiCondicionesTxt.InnerText = MiCom.GetWord("¬Condiciones", Nothing)
        LiReglatxt.InnerText = MiCom.GetWord("¬Bifurcaciones", Nothing)
        Button_AniadirCondicionTxt.InnerText = MiCom.GetWord("¬Añadir condición", Nothing)
        Button_AniadirCondicionImg.Src = cAppIco.UrlIcoXNombre("regla_add.gif", MiCom)

        ' A rule without an ID cannot hold conditions, so the add-condition text and the
        ' conditions tab are hidden until the first save.
        If EsNuevaRegla Then
            Button_AniadirCondicionTxt.Visible = False
            LiCondiciones.Style("display") = "none"
        End If


        ' The return button passes its warning text through CambiarCaracteresEspecialesHtmlAlert
        ' before it is embedded inside single quotes in the onclick script.
        Button_VolverCont.Attributes("onclick") = "javascript:iftocado('" & cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(MiCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing)) & "');"
        Button_VolverTxt.InnerText = MiCom.GetWord("¬Volver", Nothing)
        Button_GuardarTxt.InnerText = MiCom.GetWord("¬Guardar", Nothing)
        Button_NuevaReglaTxt.InnerText = MiCom.GetWord("¬Nueva regla", Nothing)


        ' For an unsaved rule, "new rule" posts back to Button_NuevaRegla_Click. For a saved rule
        ' it simply loads the page again without an id, which InicializarRegla turns into a blank
        ' rule. The handler is attached during Load, before postback events are raised.
        If EsNuevaRegla Then
            AddHandler Button_NuevaRegla.Click, AddressOf Button_NuevaRegla_Click
        Else
            Button_NuevaReglaCont.Attributes("onclick") = "javascript:location.href='./WFReglaEdicionForm.aspx'"
        End If

    End Sub

#End Region

#Region "Cargar Datos de la regla)"
    ''' <summary>
    ''' Aquí inicializariamos la regla a editar / visualizar
    ''' </summary>
    ''' <param name="IdRegla">Id de la regla que se va a editar</param>
    ''' <remarks></remarks>
    Protected Sub InicializarRegla(ByVal IdRegla As String)

        ' A fresh rule object is created first. A blank or non-numeric id leaves it as a new,
        ' unsaved rule: for example "abc" gives an empty form. A numeric id that LoadXId cannot
        ' load, for example "42" with no such rule, sets MiRegla to Nothing, and Regla2Web then
        ' draws nothing.
        MiRegla = New cRegla(MiCom)

        If cUtilCadena.IsNull(IdRegla) Or Not IsNumeric(IdRegla) Then
            '-----------------------------------------------------------------------------
            'nada, esta en blanco
            '-----------------------------------------------------------------------------

        Else
            If Not MiRegla.LoadXId(IdRegla) Then
                MiRegla = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Aqui añadimos al control web las variables de sitio que queremos cargar y editar
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Regla2Web(ByVal ForzarRefresco As Boolean)
        '-----------------------------------------------------------------------------
        'meto los datos de las variables de sitio al formulario
        '-----------------------------------------------------------------------------

        If MiRegla Is Nothing Then Exit Sub

        ' The ID label is written on every rendering; it is empty for a rule that has not been
        ' saved.
        WFReglasForm_Id.InnerText = MiRegla.ID
        WFReglasForm_Id.Attributes("class") = " PWTexto resaltado "

        ' Lists and fields are filled from the rule only on the first load. On postbacks they keep
        ' the user's posted values through view state, and the list loaders append items, so
        ' calling them again would duplicate entries. For the same reason a forced refresh after a
        ' save does not reset these fields.
        If Not IsPostBack Then
            Cargar_ListaDeCatalogProceso()
            Cargar_ListaDeTiposDeRegla()
            Cargar_ListaDeTiposDeEjecucion()
            ' The data-source list depends on the process, so it is filled for the rule's
            ' CatalogProcesoID. ReglaProceso_SelectedIndexChanged refills it when the process
            ' changes.
            Cargar_ListaDeOrigenesDeDatos(MiRegla.CatalogProcesoID)
            'carga de datos iniciales
            ReglaNombre.Value = MiRegla.Nombre
            ReglaEstado.Checked = MiRegla.Estado
            ReglaOrden.Value = MiRegla.Orden.ToString
            ' The stored data-source name is lowercased and trimmed to match the list values. The
            ' source type label is shown only when the rule has a data source.
            If Not cUtilCadena.IsNull(MiRegla.OrigenDeDatosNB) Then
                ReglaOrigenDeDatos.SelectedValue = MiRegla.OrigenDeDatosNB.ToLower.Trim()
                TipoOrigenDatos.InnerText = pTipoOrigenDeDatos2Str(MiRegla.OrigenDeDatos.Tipo)
            Else
                TipoOrigenDatos.InnerText = String.Empty
            End If

            ReglaProceso.SelectedValue = MiRegla.CatalogProcesoID
            ReglaTipo.SelectedValue = MiRegla.TipoRegla
            ReglaTipoEjec.SelectedValue = MiRegla.MomentoEjecucion
            ReglaDescripcion.Text = MiRegla.Descripcion
            ' Fills the result and verdict lists from the data source's fields and preselects the
            ' rule's stored choices.
            Cargar_ColumnasOrigenDeDatos_(MiRegla.OrigenDeDatosNB, MiRegla.ObjetoResultadoNB, MiRegla.ObjetoDictamenNB)

        End If

        ' Once a rule is saved, its process and data source can no longer be changed from this
        ' form.
        If Not EsNuevaRegla Then
            ReglaOrigenDeDatos.Enabled = False
            ReglaProceso.Enabled = False
        End If

        'Cargar tabla
        Cargar_Apliaciones(ForzarRefresco)
        ' A forced refresh (after a save, a delete or a schedule) reloads the version fields from
        ' what is stored, as the first load does.
        Cargar_Versiones(ForzarRefresco)
        ' Conditions are drawn last, after Cargar_Versiones has settled which version is being
        ' edited.
        Cargar_Condiciones(ForzarRefresco)
    End Sub

    ''' <summary>
    ''' Redraws only the version panel and the condition tree, for when the edited version changes.
    ''' The condition list is always refetched, because a different version has different
    ''' conditions.
    ''' </summary>
    Public Sub Version2Web(ByVal CambioDeVersion As Boolean)
        If MiRegla Is Nothing Then Exit Sub
        If VersionEnEdicion Is Nothing Then Exit Sub

        Cargar_Versiones(CambioDeVersion)
        Cargar_Condiciones(True)
    End Sub
    ''' <summary>
    ''' Any type other than Unico is shown as multiple.
    ''' </summary>
    Protected Function pTipoOrigenDeDatos2Str(ByVal T As cReglaOrigenDatos.eTipo) As String
        If T = cReglaOrigenDatos.eTipo.Unico Then
            Return MiCom.GetWord("¬Único", Nothing)
        Else
            Return MiCom.GetWord("¬Múltiple", Nothing)
        End If

    End Function
    ''' <summary>
    ''' Carga la lista con los procesos de tipos tarea
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_ListaDeCatalogProceso()
        ' The list starts with a placeholder whose value is String.Empty, so "no process chosen"
        ' reaches the rule as an empty string. Errors are logged and shown as an alert instead of
        ' stopping the page.
        Try
            Dim ListaTiposDeProceso As List(Of cUtilListItem) = cReglaOrigenesDeDatosAutorizados.CargarLista_TiposProcesoParaReglas(MiCom, True)
            Dim U As cUtilListItem
            ' The inner GetWord translates the phrase; the outer call is then made on the phrase
            ' with its dashes added.
            ReglaProceso.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("---- " & MiCom.GetWord("¬Seleccione un workflow", Nothing) & " ----", Nothing), String.Empty))

            For Each U In ListaTiposDeProceso
                ReglaProceso.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord(U.Nombre, Nothing), U.Id))
            Next
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_ListaDeCatalogProceso", Me, "MyBody")
        End Try
    End Sub
    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_ListaDeTiposDeRegla()
        Try
            ' Item values are the enum members' integer values as strings. Web2Regla converts
            ' SelectedValue back with CType to the same enum.
            ReglaTipo.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬Regla de asignación", Nothing), CInt(cRegla.eTipoRegla.asignacionDirecta).ToString))
            ReglaTipo.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬Regla de incremento", Nothing), CInt(cRegla.eTipoRegla.asignacionIncremental).ToString))
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_ListaDeTiposDeRegla", Me, "MyBody")
        End Try
    End Sub
    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_ListaDeTiposDeEjecucion()
        Try
            ' The five moments are listed in execution order. Moment 5 (Despues) is selected by
            ' default, and Regla2Web then overrides that with the rule's stored moment.
            ReglaTipoEjec.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬1. " & "Antes de Avanzar de fase", Nothing), CInt(cRegla.eMomentoDeEjecucion.Antes).ToString))
            ReglaTipoEjec.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬2. " & "Después de validar avance de fase", Nothing), CInt(cRegla.eMomentoDeEjecucion.Validar).ToString))
            ReglaTipoEjec.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬3. " & "Después de calcular fase destino", Nothing), CInt(cRegla.eMomentoDeEjecucion.Destino).ToString))
            ReglaTipoEjec.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬4. " & "Despues de definir roles siguiente fase", Nothing), CInt(cRegla.eMomentoDeEjecucion.RolesSiguienteFase).ToString))
            ReglaTipoEjec.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("¬5. " & "Despues de avanzar de fase", Nothing), CInt(cRegla.eMomentoDeEjecucion.Despues).ToString))
            ReglaTipoEjec.SelectedValue = CInt(cRegla.eMomentoDeEjecucion.Despues).ToString
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_ListaDeTiposDeEjecucion", Me, "MyBody")
        End Try
    End Sub
    ''' <summary>
    ''' carga la lista con los orígenes de datos
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_ListaDeOrigenesDeDatos(ByVal aIdProceso As String)
        Try
            ' Only the data sources returned for the given process id are offered, after an
            ' empty-valued placeholder.
            Dim ListaDeOrigenesDeDatos As List(Of cUtilListItemOrigeneDeDatos) = cReglaOrigenesDeDatosAutorizados.CargarLista_OrigenesDeDatos(MiCom, aIdProceso)
            Dim U As cUtilListItem
            ReglaOrigenDeDatos.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("---- " & MiCom.GetWord("¬Seleccione un origen de datos", Nothing) & " ----", Nothing), String.Empty))

            For Each U In ListaDeOrigenesDeDatos
                ReglaOrigenDeDatos.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord(U.Nombre, Nothing), U.Id))
            Next
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_ListaDeOrigenesDeDatos", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Carga las listas de Resultado y dictamen
    ''' </summary>
    ''' <param name="AuxOrigenDeDatosNB"></param>
    ''' <remarks></remarks>
    Protected Sub Cargar_ColumnasOrigenDeDatos_(ByVal AuxOrigenDeDatosNB As String, ByVal aItemResSeleccionado As String, ByVal aItemDicSeleccionado As String)
        ' The name is only checked for emptiness. The columns always come from
        ' MiRegla.OrigenDeDatos, and ReglaOrigenDeDatos_SelectedIndexChanged sets
        ' MiRegla.OrigenDeDatosNB just before calling here. An empty name leaves both lists
        ' exactly as they are.
        If cUtilCadena.IsNull(AuxOrigenDeDatosNB) Then
            Exit Sub
        End If
        Cargar_ColumnasOrigenDeDatos_(MiRegla.OrigenDeDatos, aItemResSeleccionado, aItemDicSeleccionado)

    End Sub
    ''' <summary>
    ''' </summary>
    ''' <param name="aOrigenDeDatos"></param>
    ''' <param name="aItemResSeleccionado"></param>
    ''' <param name="aItemDictSeleccionado"></param>
    ''' <remarks></remarks>
    Protected Sub Cargar_ColumnasOrigenDeDatos_(ByVal aOrigenDeDatos As cReglaOrigenDatos, ByVal aItemResSeleccionado As String, ByVal aItemDictSeleccionado As String)
        ' Both lists are cleared and given an empty-valued placeholder, so repeated calls do not
        ' accumulate items.
        ReglaResultado.Items.Clear()
        ReglaResultado.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("---- ¬Seleccione un campo ----", Nothing), String.Empty))
        ReglaDictamen.Items.Clear()
        ReglaDictamen.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord("---- ¬Seleccione un campo ----", Nothing), String.Empty))

        ' The type label is taken from the rule's data source, not from the aOrigenDeDatos
        ' argument.
        TipoOrigenDatos.InnerText = pTipoOrigenDeDatos2Str(MiRegla.OrigenDeDatos.Tipo)

        'Cargo la lista
        Dim ListaColumnasEnOrden As New SortedList
        Dim CampoDeDatos As cReglaDato
        For Each CampoDeDatos In aOrigenDeDatos.Listadatos
            ListaColumnasEnOrden.Add(CampoDeDatos.Nombre.ToLower.Trim(), CampoDeDatos)
        Next
        Dim d As DictionaryEntry
        Dim C1 As cReglaDato
        For Each d In ListaColumnasEnOrden
            C1 = d.Value
            ' The option text is the translated title, while the value is the lowercased, trimmed
            ' name. Stored result and verdict names are therefore matched in that form.
            ReglaResultado.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord(C1.Titulo, Nothing), C1.Nombre.ToLower.Trim()))
            ReglaDictamen.Items.Add(New System.Web.UI.WebControls.ListItem(MiCom.GetWord(C1.Titulo, Nothing), C1.Nombre.ToLower.Trim()))
        Next

        ' A stored selection is applied only if the list actually contains it; otherwise the
        ' placeholder stays selected.
        If Not ReglaResultado.Items.FindByValue(aItemResSeleccionado.ToLower.Trim()) Is Nothing Then
            ReglaResultado.SelectedValue = aItemResSeleccionado.ToLower.Trim()
        End If

        ' An empty or Nothing verdict skips the lookup and leaves the placeholder selected.
        If Not String.IsNullOrEmpty(aItemDictSeleccionado) Then
            If Not ReglaDictamen.Items.FindByValue(aItemDictSeleccionado.ToLower.Trim()) Is Nothing Then
                ReglaDictamen.SelectedValue = aItemDictSeleccionado.ToLower.Trim()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cargamos en el controltemplate DivTablaAplicaciones la lista de aplicaciones
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_Apliaciones(ByVal ForzarRefresco As Boolean)
        ' The whole table is rebuilt on each call, and pChkAplicaciones is reset a few lines
        ' below. Web2Regla therefore reads only the checkboxes of the latest rendering.
        Try
            DivTablaAplicaciones.Controls.Clear()
            Dim MiWebTabla As New WebControls.Table
            MiWebTabla.Style("width") = "100%"
            DivTablaAplicaciones.Controls.Add(MiWebTabla)
            Dim MiRow As New WebControls.TableRow
            Dim MiCell As New WebControls.TableCell
            MiRow.CssClass = " PWTableHeader "
            MiCell.CssClass = " PWTableCellHeader "
            MiCell.ColumnSpan = "2"
            MiCell.Text = MiCom.GetWord("¬Aplicaciones de la regla", Nothing)
            MiRow.Cells.Add(MiCell)
            MiWebTabla.Rows.Add(MiRow)
            Dim Alternativo As Boolean = False
            '---------------------------------------------------------
            'por cada N0 metemos una linea
            '---------------------------------------------------------
            pChkAplicaciones = New Collection
            Dim Mi1Aplic As cReglaAplicacion
            For Each Mi1Aplic In MiRegla.GetAplicaciones(ForzarRefresco)
                Dim MiChk As New WebControls.CheckBox
                Dim MiRow2 As New WebControls.TableRow
                ' Row classes alternate, starting with PWTableRow2 for the first application.
                MiRow2.CssClass = IIf(Alternativo, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ")
                Alternativo = Not Alternativo
                MiWebTabla.Rows.Add(MiRow2)
                ' The checkbox ID is derived from IdElemento, so it is the same on every request
                ' and the posted check state applies to the rebuilt control. Checked is first set
                ' from the stored selection.
                MiChk.ID = "Aplic" & Mi1Aplic.IdElemento
                MiChk.Checked = Mi1Aplic.Seleccionado
                ' Collection.Add throws on a duplicate key. Two applications with the same
                ' IdElemento would end the table at that point, through the Catch below.
                pChkAplicaciones.Add(MiChk, Mi1Aplic.IdElemento)
                Dim aux1 As New System.Web.UI.HtmlControls.HtmlGenericControl("span")

                ' The label reads "origin phase:element", with both parts translated.
                aux1.InnerText = MiCom.GetWord(Mi1Aplic.FaseOrigenNB, Nothing) & ":" & MiCom.GetWord(Mi1Aplic.ElementoNb, Nothing)
                Dim MiCelda As New WebControls.TableCell
                MiCelda.CssClass = " PWTableCell "
                MiCelda.Style("max-width") = "30px"
                MiCelda.Style("width") = "30px"
                MiCelda.Controls.Add(MiChk)
                MiRow2.Cells.Add(MiCelda)

                MiCelda = New WebControls.TableCell
                MiCelda.HorizontalAlign = WebControls.HorizontalAlign.Left
                MiCelda.CssClass = " PWTableCell "
                MiCelda.Controls.Add(aux1)
                MiRow2.Cells.Add(MiCelda)

            Next
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_Apliaciones", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the version panel only for saved rules. Existing versions can be selected, created,
    ''' deleted and scheduled here, and the Click handlers for those buttons are attached or removed
    ''' to match whether the version is editable.
    ''' </summary>
    Protected Sub Cargar_Versiones(ByVal CambiaVersion As Boolean)

        'Cargamos la seleccion de version (si hay más de una version en la regla)
        If EsNuevaRegla Then
            'no se pueden añadir versiones en nuevas reglas
            Exit Sub
        End If

        ' The name and start-date fields are overwritten from the stored version only on the first
        ' load or when the caller forces it. On ordinary postbacks the user's typed values are
        ' kept.
        Dim RecargandoVersionesPorCambio As Boolean = ((Not IsPostBack) Or CambiaVersion)

        ' With versioning disabled, the version panel is emptied and the add-condition button is
        ' wired directly, with no version controls.
        If Not pAux.pb_Com.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_VERSIONADO") Then
            ''AHORA MANTENEMOS BLOQUEADO EL BOTON ANIADIR CONDICION HASTA GUARDAR.....
            Cargar_BotonAniadircondicion_SinVersionado()
            DivControlVersiones.Controls.Clear()
            Exit Sub
        End If

        'Cargamos textos
        DivControlVersiones_Label.InnerText = pAux.pb_Com.GetWord("¬Versión de la regla", Nothing)
        ' Button and label texts are set on every call, so they follow the current language.
        DivControlVersiones_CrearNuevaVersion.Text = pAux.pb_Com.GetWord("¬Nueva versión", Nothing)
        DivControlVersiones_CopiarYCrearNuevaVersion.Text = pAux.pb_Com.GetWord("¬Copiar y crear nueva versión", Nothing)
        DivControlVersiones_BorrarVersion.InnerText = pAux.pb_Com.GetWord("¬Eliminar versión", Nothing)
        DivControlVersiones_ActivarVersion.Text = pAux.pb_Com.GetWord("¬Planificar versión", Nothing)

        DivControlVersiones_LabelNombre.InnerText = pAux.pb_Com.GetWord("¬Nombre versión", Nothing)
        DivControlVersiones_LabelFdesde.InnerText = pAux.pb_Com.GetWord("¬Válido desde", Nothing)
        DivControlVersiones_LabelFHasta.InnerText = pAux.pb_Com.GetWord("¬Válido hasta", Nothing)

        ' Only the name field is refreshed here. The start date follows under the same condition a
        ' few lines below.
        If RecargandoVersionesPorCambio AndAlso Not VersionEnEdicion Is Nothing Then
            DivControlVersiones_NombreVersion.Text = VersionEnEdicion.NombreVersion
        End If

        If Not VersionEnEdicion Is Nothing Then
            ' Pins the resolved version's id, so later postbacks keep editing the same version
            ' even if VersionActual changes.
            pAux.pIdVersion = VersionEnEdicion.Id

            If RecargandoVersionesPorCambio Then

                ' An empty start date clears both the date and the hour fields. Otherwise they are
                ' filled using the user's own date and hour formats.
                If VersionEnEdicion.FechaIniVersion.IsNothing Then
                    DivControlVersiones_Fdesde.Value = String.Empty
                    DivControlVersiones_Hdesde.Value = String.Empty
                Else
                    DivControlVersiones_Fdesde.Value = VersionEnEdicion.FechaIniVersion.ToString(pAux.pb_Com.FormatoFecha)
                    DivControlVersiones_Hdesde.Value = VersionEnEdicion.FechaIniVersion.ToString(pAux.pb_Com.FormatoHora)
                End If

            End If
            VersionEnEdicion.FechaIniVersion.ToString(pAux.pb_Com.FormatoFechaHora)


            ' The "valid until" label text was set a few lines above on this same call, so
            ' appending the end date or "… Indefinido" here does not build up across postbacks.
            If VersionEnEdicion.FechaFinVersion.IsNothing Then
                DivControlVersiones_LabelFHasta.InnerText = DivControlVersiones_LabelFHasta.InnerText & "... " & pAux.pb_Com.GetWord("¬Indefinido", Nothing)
            Else
                DivControlVersiones_LabelFHasta.InnerText = DivControlVersiones_LabelFHasta.InnerText & VersionEnEdicion.FechaFinVersion.ToString(pAux.pb_Com.FormatoFechaHora)
            End If

            ' Non-editable versions become read-only. The name and date inputs are locked, and the
            ' add-condition, delete and schedule buttons are hidden with their Click handlers
            ' removed. A postback from those buttons then has nothing to run.
            If Not VersionEnEdicion.Editable Then
                '----------------------------------------------------------------------------------------
                ' No se pueden modificar:
                '   - Si la versión es la activa (En Uso o fecha menor a hoy)
                '   - Si la versión ya se guardó en la BD Historica
                '----------------------------------------------------------------------------------------

                '----------------------------------------------
                'Los nombres del tab
                DivControlVersiones_Label.InnerText = pAux.pb_Com.GetWord("¬Versión", Nothing) & pAux.pb_Com.GetWord("¬Actual", Nothing)
                '----------------------------------------------

                DivControlVersiones_NombreVersion.Attributes("readonly") = True
                ' Setting both readonly and Disabled prevents editing on the client side; the hour
                ' dropdown also loses its toggle attribute.
                DivControlVersiones_Fdesde.Attributes("readonly") = True
                DivControlVersiones_Hdesde.Attributes("readonly") = True

                DivControlVersiones_Fdesde.Disabled = True
                DivControlVersiones_Hdesde.Disabled = True

                DivControlVersiones_Hdesde.Attributes("Data-toggle") = String.Empty

                DivControlVersiones_Fdesde.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
                DivControlVersiones_HdesdeCont.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
                DivControlVersiones_NombreVersion.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
                DivControlVersiones_Fdesde.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "


                'Añadir Condicion
                Button_AniadirCondicionTxt.Style("display") = "none"
                ' The visible add-condition container loses its onclick, so it can no longer
                ' trigger the hidden server button.
                Button_AniadirCondicionCont.Style("display") = "none"
                Button_AniadirCondicionCont.Attributes.Remove("onclick")

                Button_AniadirCondicion.Visible = False
                Button_AniadirCondicion.Enabled = False
                Button_AniadirCondicion.Style("display") = "none"
                RemoveHandler Button_AniadirCondicion.Click, AddressOf Button_AniadirCondicion_Click


                'Borrar Version
                DivControlVersiones_BorrarVersion.Attributes.Remove("onclick")
                ' Delete and schedule are hidden together, and each one's server handler is
                ' detached.
                DivControlVersiones_BorrarVersion.Style("display") = "none"
                RemoveHandler ButtonBorrarVersion.Click, AddressOf Button_BorrarVersion_Click

                'Activar Version
                DivControlVersiones_ActivarVersion.Style("display") = "none"
                RemoveHandler DivControlVersiones_ActivarVersion.Click, AddressOf ActivarVersion_Click
            Else
                '----------------------------------------------------------------------------------------
                'El nombre de la versión y la fecha desde son obligatorios para poder editar / crear condiciones
                '----------------------------------------------------------------------------------------
                DivControlVersiones_NombreVersion.Attributes.Remove("readonly")
                ' For editable versions the name and start date are required. These lines
                ' re-enable the inputs, attach a datepicker to the date field and a '00:00' mask
                ' to the hour field, and fill the hour dropdown from a template whose
                ' [SUSTITUIRXCONTROL] marker is replaced by the hour control's ID.
                DivControlVersiones_Fdesde.Attributes.Remove("readonly")
                DivControlVersiones_Hdesde.Attributes.Remove("readonly")

                DivControlVersiones_Fdesde.Disabled = False
                DivControlVersiones_Hdesde.Disabled = False

                DivControlVersiones_HdesdeCont.Attributes("Data-toggle") = "dropdown"

                Me.Controls.Add(cUtilMisc.fAux_Script(cUtilMisc.Script_Para_ActivarDatepicker(MiCom, DivControlVersiones_Fdesde.ID)))
                cUtilMisc.faux_AddMaskLibrary(Me)
                Me.Controls.Add(cUtilMisc.fAux_Script(" $('#" & DivControlVersiones_Hdesde.ID & "').mask('00:00');"))

                DivControlVersiones_Fdesde.Attributes("class") = " form-control PWTextBox "
                DivControlVersiones_HdesdeCont.Attributes("class") = " form-control PWTextBox "


                Dim aux As String = cUtilMisc.Util_HorarioList(MiCom)
                DivControlVersiones_HdesdeDD.InnerHtml = aux.Replace("[SUSTITUIRXCONTROL]", DivControlVersiones_Hdesde.ID)

                DivControlVersiones_NombreVersion.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "
                DivControlVersiones_Fdesde.Attributes("class") = " form-control PWTextBox "


                'Añadir Condicion
                Button_AniadirCondicionTxt.Style("display") = "inline"
                Button_AniadirCondicionCont.Style("display") = "inline"
                ' The visible container clicks the hidden server button by its element id
                ' 'Button_AniadirCondicion'. This only works while that control's client ID equals
                ' its server ID.
                Button_AniadirCondicionCont.Attributes("onclick") = "document.getElementById('Button_AniadirCondicion').click();"

                Button_AniadirCondicion.Visible = True
                Button_AniadirCondicion.Enabled = True
                Button_AniadirCondicion.Style("display") = "none"
                ' Removing the handler before adding it keeps exactly one subscription. That
                ' matters when Cargar_Versiones runs twice in one request, for example in
                ' Page_Load and again after a version change.
                RemoveHandler Button_AniadirCondicion.Click, AddressOf Button_AniadirCondicion_Click
                AddHandler Button_AniadirCondicion.Click, AddressOf Button_AniadirCondicion_Click


                'Borrar Version
                DivControlVersiones_BorrarVersion.Style("display") = "inline"
                ' The delete link only opens a confirmation built from translated texts. It is
                ' given ButtonBorrarVersion's ID, and that button's server Click runs
                ' Button_BorrarVersion_Click.
                DivControlVersiones_BorrarVersion.Attributes("onclick") = "confirmAndGoXId(" & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Se va a eliminar la versión. Esta operación no podra deshacerse.", Nothing)) & ",null," & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Aceptar", Nothing)) & "," & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Cancelar", Nothing)) & ",null," & cUtilCadena.Str2JavascriptParametro(ButtonBorrarVersion.ID) & ",null) "

                RemoveHandler ButtonBorrarVersion.Click, AddressOf Button_BorrarVersion_Click
                AddHandler ButtonBorrarVersion.Click, AddressOf Button_BorrarVersion_Click

                'Activar Version
                DivControlVersiones_ActivarVersion.Style("display") = "inline"
                ' Schedule is wired with the same remove-then-add pattern to avoid double
                ' subscriptions.
                RemoveHandler DivControlVersiones_ActivarVersion.Click, AddressOf ActivarVersion_Click
                AddHandler DivControlVersiones_ActivarVersion.Click, AddressOf ActivarVersion_Click

            End If
        End If

        ' The version dropdown is cleared and refilled on each call from the rule's version
        ' collection.
        Dim ListaDeVersiones As Collection = pAux.pRegla.TodasLasVersiones
        DivControlVersiones_DDVersion.Items.Clear()
        DivControlVersiones_DDVersion.EnableViewState = True
        DivControlVersiones_DDVersion.Attributes("class") = " form-control PWTextBox "

        ' With more than one version, choosing one copies its id into the hidden
        ' INFO_VERSIONVISIBLE field and clicks ButtonChangeVersion, whose handler is
        ' CbuttonchangeVersion_Click.
        If ListaDeVersiones.Count > 1 Then
            'la version a cambiar esta en el hidden INFO_VERSION
            'y disparamos el servercontrol 'ButtonChangeVersion'
            DivControlVersiones_DDVersion.Attributes("onchange") = "$('#INFO_VERSIONVISIBLE').val(this.value); $('#ButtonChangeVersion').click();"

            RemoveHandler ButtonChangeVersion.Click, AddressOf CbuttonchangeVersion_Click
            AddHandler ButtonChangeVersion.Click, AddressOf CbuttonchangeVersion_Click
        Else
            'no pondremos onchange
            DivControlVersiones_DDVersion.Attributes.Remove("onchange")
            ' With a single version there is nothing to switch to, so both the onchange script and
            ' the server handler are removed.
            RemoveHandler ButtonChangeVersion.Click, AddressOf CbuttonchangeVersion_Click
        End If

        ' The selection is reset before the loop, so it is set only if a listed version matches.
        DivControlVersiones_DDVersion.Value = ""

        Dim Mi1Version As cReglaVersion
        For Each Mi1Version In ListaDeVersiones
            DivControlVersiones_DDVersion.Items.Add(New System.Web.UI.WebControls.ListItem(Mi1Version.NombreVersionCompleto, Mi1Version.Id))
            ' The version being edited is selected. If none matches, the check just after the loop
            ' falls back to the rule's current version.
            If Not VersionEnEdicion Is Nothing Then
                If VersionEnEdicion.Id = Mi1Version.Id Then DivControlVersiones_DDVersion.Value = Mi1Version.Id
            End If
        Next

        If cUtilCadena.IsNull(DivControlVersiones_DDVersion.Value) AndAlso Not MiRegla.VersionActual Is Nothing Then
            DivControlVersiones_DDVersion.Value = MiRegla.VersionActual.Id
        End If

        'Crear nueva version
        AddHandler DivControlVersiones_CrearNuevaVersion.Click, AddressOf CrearNuevaVersionVacia_Click
        ' Both creation buttons are wired only on this path, that is, for saved rules with
        ' versioning enabled.
        AddHandler DivControlVersiones_CopiarYCrearNuevaVersion.Click, AddressOf CopiarYCrearNuevaVersion_Click

    End Sub


    ''' <summary>
    ''' Does nothing when versioning is enabled, because Cargar_Versiones then wires the button
    ''' according to the version's editability.
    ''' </summary>
    Protected Sub Cargar_BotonAniadircondicion_SinVersionado()

        'Añadir Condicion
        'Botones: preparamos El boton “Añadir Condición”. Como FALTA DEFINIR UNA VERSIÓN actual, manejamos la posibilidad de crearlo y ofrecer 2 botones para editar.
        ' el menu de la version no lo tendremos a disposicion......
        If pAux.pb_Com.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_VERSIONADO") Then
            Exit Sub
        End If

        Button_AniadirCondicionTxt.Style("display") = "inline"
        Button_AniadirCondicionCont.Style("display") = "inline"
        Button_AniadirCondicionCont.Attributes("onclick") = "document.getElementById('Button_AniadirCondicion').click();"

        Button_AniadirCondicion.Visible = True
        Button_AniadirCondicion.Enabled = True
        Button_AniadirCondicion.Style("display") = "none"

        RemoveHandler Button_AniadirCondicion.Click, AddressOf Button_AniadirCondicion_Click
        ' The same remove-then-add pattern keeps a single Click subscription.
        AddHandler Button_AniadirCondicion.Click, AddressOf Button_AniadirCondicion_Click

    End Sub

    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Cargar_Condiciones(ByVal ForzarRefresco As Boolean)
        'tabla Html a meter en la capa
        Try
            ' Clearing before the new-rule check leaves unsaved rules with an empty table.
            TablaCondiciones.Rows.Clear()
            If EsNuevaRegla Then Exit Sub

            TablaCondiciones.Attributes("class") = " PWReglasCondicion_Tabla "
            TablaCondiciones.CellPadding = 0
            TablaCondiciones.CellSpacing = 0

            ' The header row has two cells. After the second is created, Mi1Cell refers to
            ' "Resultados", and that cell later gets the ColSpan.
            Dim Mi1Row As New System.Web.UI.HtmlControls.HtmlTableRow
            Dim Mi1Cell As New System.Web.UI.HtmlControls.HtmlTableCell
            Mi1Row.Attributes("class") = " PWTableHeader "
            Mi1Cell.Attributes("class") = " PWTableCellHeader "
            Mi1Cell.InnerText = MiCom.GetWord("¬Condiciones", Nothing)
            Mi1Row.Cells.Add(Mi1Cell)

            Mi1Cell = New System.Web.UI.HtmlControls.HtmlTableCell
            Mi1Cell.Attributes("class") = " PWTableCellHeader "
            Mi1Cell.InnerText = MiCom.GetWord("¬Resultados", Nothing)
            Mi1Row.Cells.Add(Mi1Cell)

            TablaCondiciones.Rows.Add(Mi1Row)

            'cargo la columna de condiciones
            'cargamos la lista de condioniones
            If VersionEnEdicion Is Nothing Then Exit Sub

            ' ForzarRefresco is passed to GetCondiciones. Handlers that have just changed the tree
            ' pass False, and version changes pass True.
            Dim C As Collection = VersionEnEdicion.GetCondiciones(ForzarRefresco)
            If C Is Nothing Then Exit Sub

            Dim Alternativo As Boolean = False
            ' The results header spans as many columns as the version reports levels of
            ' conditions.
            Dim NumCols As Integer = VersionEnEdicion.Condiciones_NumNiveles
            Mi1Cell.ColSpan = NumCols
            ' Conditions of a non-editable version are drawn without edit buttons and with their
            ' editors in read-only mode.
            Dim SoloLectura As Boolean = False
            If Not VersionEnEdicion Is Nothing Then
                SoloLectura = Not VersionEnEdicion.Editable
            End If

            ' Drawing starts at level 1 on the page's own table; nested levels get their own
            ' tables.
            Cargar_CondicionesRec(TablaCondiciones, 1, C, SoloLectura)


        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Cargar_Condiciones", Me, "MyBody")
        End Try

    End Sub
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="T"></param>
    ''' <param name="Nivel"></param>
    ''' <param name="ListaCondiciones"></param>
    ''' <remarks></remarks>
    Protected Sub Cargar_CondicionesRec(ByRef T As System.Web.UI.HtmlControls.HtmlTable, ByVal Nivel As Integer, ByVal ListaCondiciones As Collection, ByVal SoloLectura As Boolean)
        ' Draws one row per condition: the left cell holds a "level.position" label, the edit
        ' buttons and the condition editor; the right cell holds either the final result or a
        ' nested table. The nested table is built by calling this method again at Nivel + 1.
        ' Labels use only the level and the position in the current list, so two branches can both
        ' show, for example, "2.1".
        If ListaCondiciones Is Nothing Then Exit Sub

        Dim Alternativo As Boolean = False
        '----------------------------------------------------------------------------------------------------------------------
        ' montamos la tabla con el html de la condicion al lado del de la tabla del resultado. Y recursivamente hacemos lo mismo
        ' con la segunda celda si esta no solo hay un resultado, pues recibiremos una lista de condiciones de nuevo
        '---------------------------------------------------------------------------------------------------------------------
        Dim TmpCell1 As New System.Web.UI.HtmlControls.HtmlTableCell
        ' The cells are created up front so that the last-row marking after the loop always has
        ' cells to work on. With an empty list, that marking goes to these detached cells and has
        ' no visible effect.
        Dim TmpCell2 As New System.Web.UI.HtmlControls.HtmlTableCell
        Dim NumCondicion As Integer = 0


        Dim TmpControl As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim MyReglaCondicionControl As cControlReglaCondicion


        Dim TmpTr As System.Web.UI.HtmlControls.HtmlTableRow
        Dim Tmpimg As System.Web.UI.WebControls.ImageButton
        Dim element As cReglaCondicion


        'iteramos la lista de condiciones
        For Each element In ListaCondiciones
            ' Each condition has its own Try, so one failing condition is logged and the remaining
            ' ones are still drawn.
            Try
                NumCondicion += 1
                'nuevo row para la condicion
                TmpTr = New System.Web.UI.HtmlControls.HtmlTableRow
                ' The row ID and every button ID end with the condition's ID, and the Click
                ' handlers recover it by removing the prefix. Condition IDs therefore need to be
                ' unique across the whole tree.
                TmpTr.ID = "TRowCond" & element.ID
                TmpTr.Attributes("class") = " PWReglasCondicion_Row  " & IIf(Alternativo, " PWReglasCondicion_Row1 ", " PWReglasCondicion_Row2 ")

                Alternativo = Not Alternativo
                T.Rows.Add(TmpTr)

                'cell con la condicion.....
                TmpCell1 = New System.Web.UI.HtmlControls.HtmlTableCell
                TmpCell1.Attributes("class") = " PWReglasCondicion_Cell "

                ' Builds the editor control suited to the condition. INFO_TOCADO is passed in, and
                ' SoloLectura decides whether the editor is read-only.
                MyReglaCondicionControl = cControlReglaCondicion.GetApropiateReglaCondicion(element, Me, INFO_TOCADO, SoloLectura)
                If Not pControlesCondiciones.Contains(element.ID) Then pControlesCondiciones.Add(MyReglaCondicionControl, element.ID)

                TmpControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                TmpControl.Style("float") = "left"
                TmpControl.Style("padding") = "2px"
                TmpControl.Attributes("class") = " PWTexto "
                TmpControl.InnerText = Nivel.ToString & "." & NumCondicion.ToString
                TmpCell1.Controls.Add(TmpControl)

                If Not SoloLectura Then
                    Dim DivContenedorDeBotones As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    DivContenedorDeBotones.Style("float") = "right"
                    DivContenedorDeBotones.Style("padding") = "2px"
                    TmpCell1.Controls.Add(DivContenedorDeBotones)

                    DivContenedorDeBotones.Attributes("class") = " PWButtonGroup "

                    'Borrar Condicion (Si esta en modo modificar)
                    Dim DivCondicionsinborrar As Integer = 0
                    ' A delete button is offered only for conditions that have no following
                    ' conditions, that is, for leaves of the tree.
                    If element.CondicionesSiguientes.Count = 0 Then
                        TmpControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                        Tmpimg = New System.Web.UI.WebControls.ImageButton
                        Tmpimg.ImageUrl = cAppIco.UrlIcoXNombre("reglacondicion_borrar.gif", MiCom)
                        Tmpimg.ID = "DelCnd" & element.ID
                        TmpControl.Attributes("class") = " btn btn-default PWButton "
                        TmpControl.Style("min-width") = "5px"
                        TmpControl.Style("border-width") = "0px"
                        DivCondicionsinborrar += 1
                        ' The delete image asks for confirmation in the browser; returning false
                        ' cancels the postback.
                        Tmpimg.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Se va borrar la condición.", Nothing) & " " & MiCom.GetWord("¬Esta operación no podrá deshacerse", Nothing), "'") & ")"
                        TmpControl.Attributes("title") = MiCom.GetWord("¬Borrar condición", Nothing)
                        AddHandler Tmpimg.Click, AddressOf Button_BorrarCondicion_Click
                        TmpControl.Controls.Add(Tmpimg)

                        DivContenedorDeBotones.Controls.Add(TmpControl)
                    End If

                    ''Si la condicion es mayor que 1.....damos la opcion de subir condiciones.....las primeras no pueden subir mientras que las ultima........
                    If NumCondicion > 1 Then
                        ' The up button goes to every condition but the first, and the down button
                        ' to every one but the last. In a list of three, the first gets only down,
                        ' the second gets both, and the third gets only up.
                        TmpControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                        Tmpimg = New System.Web.UI.WebControls.ImageButton
                        Tmpimg.ImageUrl = cAppIco.UrlIcoXNombre("reglacondicion_up.gif", MiCom)
                        Tmpimg.ID = "UpCnd" & element.ID
                        TmpControl.Attributes("class") = " btn btn-default PWButton "
                        TmpControl.Style("min-width") = "5px"
                        TmpControl.Style("border-width") = "0px"

                        DivCondicionsinborrar += 1
                        TmpControl.Attributes("title") = MiCom.GetWord("¬Subir condición", Nothing)
                        AddHandler Tmpimg.Click, AddressOf Button_SubirCondicion_Click
                        TmpControl.Controls.Add(Tmpimg)

                        DivContenedorDeBotones.Controls.Add(TmpControl)
                    End If
                    If NumCondicion < ListaCondiciones.Count Then
                        TmpControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                        Tmpimg = New System.Web.UI.WebControls.ImageButton
                        Tmpimg.ImageUrl = cAppIco.UrlIcoXNombre("reglacondicion_down.gif", MiCom)
                        Tmpimg.ID = "DwCnd" & element.ID
                        TmpControl.Attributes("class") = " btn btn-default PWButton "
                        TmpControl.Style("min-width") = "5px"
                        TmpControl.Style("border-width") = "0px"

                        DivCondicionsinborrar += 1
                        TmpControl.Attributes("title") = MiCom.GetWord("¬Bajar condición", Nothing)
                        AddHandler Tmpimg.Click, AddressOf Button_BajarCondicion_Click
                        TmpControl.Controls.Add(Tmpimg)

                        DivContenedorDeBotones.Controls.Add(TmpControl)
                    End If


                    'Añadir Condicion
                    TmpControl = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    ' Every editable condition gets an add-child button, whose handler is
                    ' Button_AniadirCondicionSiguiente_Click.
                    Tmpimg = New System.Web.UI.WebControls.ImageButton
                    Tmpimg.ImageUrl = cAppIco.UrlIcoXNombre("reglaCondicion_add.gif", MiCom)
                    Tmpimg.ID = "AddSigCnd" & element.ID
                    TmpControl.Attributes("class") = " btn btn-default PWButton "
                    TmpControl.Style("min-width") = "5px"
                    TmpControl.Style("border-width") = "0px"

                    TmpControl.Attributes("title") = MiCom.GetWord("¬Añadir condición", Nothing)
                    AddHandler Tmpimg.Click, AddressOf Button_AniadirCondicionSiguiente_Click
                    TmpControl.Controls.Add(Tmpimg)

                    DivContenedorDeBotones.Controls.Add(TmpControl)

                    ' When the condition's result is not "go on to the next condition", adding a
                    ' child first asks for confirmation, because the current result will be
                    ' removed.
                    If (element.TipoResultado <> cReglaCondicion.eTipoReglaResultado.Expresion_Siguiente_Condicion) Then
                        Tmpimg.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Para Añadir nuevas condiciones se borrará el resultado actual ¿Quiere continuar?", Nothing), "'") & ");"
                    End If


                End If


                'Pintamos la condicion
                MyReglaCondicionControl.Condicion2Controls(MiCom, TmpCell1)

                'el resultado de la condicion va a la segunda columna...... Nivel sera el numero de condiciones que hay abajo, si es 1 o inferior no habra condiciones siguientes
                TmpCell2 = New System.Web.UI.HtmlControls.HtmlTableCell
                ' The number label and the button group are already in TmpCell1;
                ' Condicion2Controls adds the condition editor after them.
                TmpCell2.Attributes("class") = " PWReglasCondicion_Cell "
                TmpCell2.Align = "right"
                TmpCell2.Style("margin-left") = "3px"

                TmpTr.Cells.Add(TmpCell1)
                TmpTr.Cells.Add(TmpCell2)

                'PintarCeldasResultado
                If element.TipoResultado = cReglaCondicion.eTipoReglaResultado.No_Hay Then
                    ' No_Hay draws the editor's result in a final cell. Any other result type
                    ' nests the following conditions instead.
                    TmpCell2.Attributes("class") = " PWReglasCondicion_Cell PWReglasCondicion_Cell_Final "
                    MyReglaCondicionControl.Resultado2Controls(MiCom, TmpCell2)

                Else

                    ' Nested tables are built without borders or spacing so that levels line up
                    ' inside the result column.
                    Dim TmpTable As System.Web.UI.HtmlControls.HtmlTable = New System.Web.UI.HtmlControls.HtmlTable()
                    TmpTable.Style("width") = "100%"
                    TmpTable.Attributes("class") = " PWReglasCondicion_Tabla "
                    TmpTable.CellPadding = 0
                    TmpTable.CellSpacing = 0
                    TmpTable.Border = 0

                    ' Recursion depth equals the depth of the condition tree, and each level
                    ' numbers its conditions from 1.
                    Cargar_CondicionesRec(TmpTable, Nivel + 1, element.CondicionesSiguientes, SoloLectura)
                    TmpCell2.Controls.Add(TmpTable)

                End If
            Catch ex As Exception
                ''ErrCNT: Parar Añadir las reglas de las condiciones a lapagina
                LogExcepcionYAlert(Me, ex, MiCom, "Cargar_CondicionesRec", Me, "MyBody")
            End Try
        Next

        ' After the loop, TmpCell1 and TmpCell2 are the cells of the last row. Only at the top
        ' level do they get the "last row" class.
        If (Nivel = 1 And Not TmpCell1 Is Nothing And Not TmpCell2 Is Nothing) Then
            TmpCell1.Attributes("class") &= "  PWReglasCondicion_RowUltimo "
            TmpCell2.Attributes("class") &= "  PWReglasCondicion_RowUltimo "
        End If

    End Sub

    ''' <summary>
    ''' Copies the posted form into the rule, its applications, the edited version and every
    ''' condition editor. Each handler calls this before changing anything, so typed edits survive
    ''' the redraw that follows. If an exception occurs, the assignments already made are kept and
    ''' the error is shown as an alert.
    ''' </summary>
    Public Sub Web2Regla()
        '-----------------------------------------------------------------------------
        'meto los datos del formulario a las variables de sitio
        '-----------------------------------------------------------------------------
        Try
            MiRegla.Nombre = ReglaNombre.Value
            ' SelectedValue holds the enum's integer as a string, as filled by the list loaders.
            MiRegla.TipoRegla = CType(ReglaTipo.SelectedValue, cRegla.eTipoRegla)
            MiRegla.MomentoEjecucion = CType(ReglaTipoEjec.SelectedValue, cRegla.eMomentoDeEjecucion)
            MiRegla.CatalogProcesoID = ReglaProceso.SelectedValue
            MiRegla.OrigenDeDatosNB = ReglaOrigenDeDatos.SelectedValue
            MiRegla.ObjetoResultadoNB = ReglaResultado.SelectedValue
            MiRegla.ObjetoDictamenNB = ReglaDictamen.SelectedValue
            MiRegla.Descripcion = ReglaDescripcion.Text
            ' A non-numeric order keeps the previous value, and that value is written back into
            ' the field. For example, typing "abc" over an order of 3 shows 3 again.
            If IsNumeric(ReglaOrden.Value) Then
                MiRegla.Orden = CInt(ReglaOrden.Value)
            End If
            ReglaOrden.Value = MiRegla.Orden 'metemos valor a cabecera
            MiRegla.Estado = ReglaEstado.Checked


            ' Every application is reset to unselected, then set from its checkbox if one was
            ' rendered. Applications without a checkbox end up unselected.
            Dim Mi1Aplic As cReglaAplicacion
            For Each Mi1Aplic In MiRegla.GetAplicaciones(False)
                Mi1Aplic.Seleccionado = False
                If pChkAplicaciones.Contains(Mi1Aplic.IdElemento) Then
                    Mi1Aplic.Seleccionado = CType(pChkAplicaciones(Mi1Aplic.IdElemento), WebControls.CheckBox).Checked
                End If
            Next
            'Version
            If Not VersionEnEdicion Is Nothing Then
                ' The version name is accepted only while the version is editable; otherwise the
                ' typed text is ignored.
                If VersionEnEdicion.Editable Then
                    VersionEnEdicion.NombreVersion = DivControlVersiones_NombreVersion.Text
                End If
            End If


            ' Each registered condition editor writes its own inputs back into its condition.
            Dim Tmp As cControlReglaCondicion
            For Each Tmp In pControlesCondiciones
                Tmp.Web2Reglacondicion()
            Next

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Web2Regla", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Crea una nueva version copiando (o no copiando) una existente
    ''' </summary>
    ''' <param name="VersionACopiar">La version que se copiar. Si es Nothing, la nueva version se quedará vacia</param>
    ''' <remarks></remarks>
    Public Sub pCrearNuevaVersion(ByVal VersionACopiar As cReglaVersion)
        ' Creates and saves a new version, optionally copying conditions from another, and makes
        ' it the edited one. The name is "Version." followed by the count plus one: with two
        ' versions the new one is "Version.3". It starts unused, with the database's current time
        ' as its creation date and empty start and end dates.
        Try
            If MiRegla Is Nothing Then Exit Sub
            Dim NuevaVersion As New cReglaVersion(MiCom)
            NuevaVersion.MiRegla = MiRegla
            NuevaVersion.NombreVersion = "Version." & (MiRegla.TodasLasVersiones.Count + 1).ToString
            NuevaVersion.EnUso = False
            NuevaVersion.FechaCreacionVersion = New cCIBFecha(MiCom.BaseDatos.Now())
            NuevaVersion.FechaIniVersion = New cCIBFecha()
            NuevaVersion.FechaFinVersion = New cCIBFecha()
            Dim ErrMsg As String = String.Empty
            ' A failed Save is logged and the version is neither added to the list nor selected.
            If Not NuevaVersion.Save(ErrMsg) Then LogErrorYAlert(Me, ErrMsg, MiCom, "pCrearNuevaVersion", Me, "MyBody") : Exit Sub
            ' The version is added only after Save, because its Id is the collection key and is
            ' used for selection.
            MiRegla.TodasLasVersiones.Add(NuevaVersion, NuevaVersion.Id)
            MiRegla.ReordenarVersiones(True)

            'la guardo por defecto en la version en edicion....(esto queda un poco incongruente pero funciona)
            pAux.pIdVersion = NuevaVersion.Id

            ' Copying happens after the new version has been saved and selected. A Nothing
            ' argument leaves it without conditions.
            NuevaVersion.Copiarcondiciones(VersionACopiar)

            ' Forcing the refresh loads the new version's name and dates into the fields instead
            ' of keeping the previous version's values.
            Version2Web(True)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "pCrearNuevaVersion", Me, "MyBody")
        End Try

    End Sub

    '-----------------------------------------------
    'EVENTOS control
    '-----------------------------------------------
    Protected Sub Button_Guardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Guardar.Click
        '-----------------------------------------------------------------------------
        ' Este boton los que hace es pasar del formulario web al objeto, luego del objeto a la BBDD
        ' y luego me vuelve a crear un objeto (para que los IDs sean los buenos) y me lo pasa de nuevo al formualrio web,
        ' de esta manera me limpio los campos del formulario (toca)

        '-----------------------------------------------------------------------------
        Try

            ' Saves the form, then reloads the rule from storage by ID and redraws with a forced
            ' refresh, so the form shows stored IDs and values. The edited version is passed along
            ' to Save.
            Web2Regla()

            Dim msgError As String = String.Empty

            ' A failed save keeps the in-memory rule with the user's changes and only shows
            ' msgError.
            If MiRegla.Save(True, msgError, VersionEnEdicion) Then
                'Para regla nueva:
                '   - Mostramos condiciones y boton crear condicion
                If Not EsNuevaRegla Then
                    ' After a first save the rule has an ID, so EsNuevaRegla is False here and the
                    ' conditions tab is made visible.
                    Button_AniadirCondicionTxt.Visible = True
                    LiCondiciones.Style.Remove("display")
                End If

                InicializarRegla(MiRegla.ID)
                Regla2Web(True)

                ' INFO_TOCADO is cleared after a successful save; the change handlers set it to
                ' "1".
                INFO_TOCADO.Value = String.Empty
            Else
                LogErrorYAlert(Me, msgError, MiCom, "Button_Guardar_Click", Me, "MyBody")

            End If

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_Guardar_Click", Me, "MyBody")
        End Try
    End Sub

    Protected Sub Button_NuevaRegla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Acts only while the current rule is unsaved. Saved rules use the client-side
            ' navigation set in AplicarIdioma instead.
            If EsNuevaRegla Then
                ' The Session copy is dropped and the rule is reset. Page_Unload then stores the
                ' fresh pAux under the same key.
                Session.Remove("WFReglaEdicionform")
                pAux.pRegla = Nothing
                InicializarRegla(String.Empty)
                Regla2Web(False)
                ' The blank form is marked as changed.
                INFO_TOCADO.Value = "1"
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_NuevaRegla_Click", Me, "MyBody")
        End Try
    End Sub

    Protected Sub ReglaOrigenDeDatos_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ReglaOrigenDeDatos.SelectedIndexChanged
        'Cuando cambiamos de origen de datos primero comprobamos que no se trataba del mismo valor. Si es así dejamos lo que haya.
        '
        'En caso de que efectivamente si que cambiara, obligamos a elegir de nuevo dictamen y resultado
        '
        Dim AuxSolucionAhoraMismoAlaBBDD As String = MiRegla.OrigenDeDatosNB
        ' The rule's stored name is compared with the posted one. INFO_TOCADO is set either way,
        ' but the lists are rebuilt only when the value really differs.
        Dim AuxSolucionDesdeElformulario As String = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedValue

        INFO_TOCADO.Value = 1

        If AuxSolucionAhoraMismoAlaBBDD <> AuxSolucionDesdeElformulario Then
            'si cambiaste el valor actualizamos el origen y vaciamos las listas
            MiRegla.OrigenDeDatosNB = AuxSolucionDesdeElformulario

            ' The result list is emptied. If the placeholder (empty value) was chosen, the string
            ' overload returns at once, so the result list stays empty and the verdict list keeps
            ' its items.
            ReglaResultado.SelectedValue = String.Empty
            ReglaResultado.Items.Clear()

            'Recalculamos las columnas del origen de datos para elegir dictamen y resultado
            Cargar_ColumnasOrigenDeDatos_(AuxSolucionDesdeElformulario, String.Empty, String.Empty)
        End If

    End Sub

    ''' <summary>
    ''' A new process makes the data source, result and verdict choices invalid. All three lists are
    ''' emptied, the data sources are reloaded for the new process, and the applications are
    ''' rebuilt.
    ''' </summary>
    Protected Sub ReglaProceso_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ReglaProceso.SelectedIndexChanged
        Dim AuxSolucionAhoraMismoAlaBBDD As String = MiRegla.CatalogProcesoID
        Dim AuxSolucionDesdeElformulario As String = CType(sender, System.Web.UI.WebControls.DropDownList).SelectedValue
        INFO_TOCADO.Value = "1"

        If AuxSolucionAhoraMismoAlaBBDD <> AuxSolucionDesdeElformulario Then
            'si cambiaste el valor actualizamos el origen y vaciamos las listas

            'Limpiamos origenes de datos
            ReglaOrigenDeDatos.SelectedValue = String.Empty
            ' The source type label is cleared with the list, because no data source is selected
            ' anymore.
            ReglaOrigenDeDatos.Items.Clear()
            TipoOrigenDatos.InnerText = String.Empty

            MiRegla.CatalogProcesoID = AuxSolucionDesdeElformulario

            ReglaResultado.SelectedValue = String.Empty
            ReglaResultado.Items.Clear()
            ReglaDictamen.SelectedValue = String.Empty
            ReglaDictamen.Items.Clear()
            'Recalculamos los origenes de datos
            Cargar_ListaDeOrigenesDeDatos(AuxSolucionDesdeElformulario)

            ' Applications are refetched with a forced refresh after the rule's process has
            ' changed.
            Cargar_Apliaciones(True)

        End If
    End Sub

    Protected Sub Button_AniadirCondicion_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        '------------------------------------------------------------------------------------------------------
        ' Añadimos la condicion a la regla-Version en Edicion
        '------------------------------------------------------------------------------------------------------
        Dim msg As String = String.Empty
        Try
            ' The form is copied into the rule first, so that redrawing the tree from the rule
            ' does not discard typed values.
            Web2Regla()

            If Not VersionEnEdicion Is Nothing Then
                ' Passing Nothing adds a top-level condition; the returned message is not shown.
                VersionEnEdicion.AniadirCondicionSiguiente(Nothing, msg)
            End If

            Cargar_Condiciones(False)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_AniadirCondicion_Click", Me, "MyBody")
        End Try
    End Sub

    Protected Sub Button_BorrarCondicion_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            '----------------------------------------------------------------------------------
            'metemos los datos en la regla
            '----------------------------------------------------------------------------------
            Web2Regla()

            ' The condition ID is the button's ID with the "DelCnd" prefix removed.
            Dim IdRuleACondicion As String = (CType(sender, System.Web.UI.WebControls.ImageButton).ID).Replace("DelCnd", "")

            '----------------------------------------------------------------------------------
            'borramos "fisicamente" la rule condition
            '----------------------------------------------------------------------------------
            If Not VersionEnEdicion Is Nothing Then
                Dim msg As String = String.Empty
                ' On failure the tree is not redrawn and the message is shown.
                If Not VersionEnEdicion.BorrarCondicion(IdRuleACondicion, False, msg) Then
                    LogErrorYAlert(sender, msg, MiCom, "Button_BorrarCondicion_Click", Me, "MyBody")
                    Exit Sub
                End If
            End If

            'recargo los datos
            Cargar_Condiciones(False)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_BorrarCondicion_Click", Me, "MyBody")
        End Try
    End Sub
    ''' <summary>
    ''' Deleting a version requires that it exists, is not in use, is editable, and is not the
    ''' rule's only version. A single remaining version is kept without any message.
    ''' </summary>
    Protected Sub Button_BorrarVersion_Click(sender As Object, e As System.EventArgs)

        Try
            If VersionEnEdicion Is Nothing Then Exit Sub

            If VersionEnEdicion.EnUso Then
                LogErrorYAlert(Me, MiCom.GetWord("¬La versión está en uso", Nothing), MiCom, "Button_BorrarVersion_Click", Me, "MyBody")
                Exit Sub
            End If

            '----------------------------------------------------------------------------------
            'borramos "fisicamente" la version
            '----------------------------------------------------------------------------------
            If Not VersionEnEdicion.Editable Then Exit Sub

            If MiRegla.TodasLasVersiones.Count <= 1 Then
                Exit Sub
            End If
            Dim msg As String = String.Empty
            If Not MiRegla.BorrarVersion(VersionEnEdicion, msg) Then
                LogErrorYAlert(Me, MiCom.GetWord(msg, Nothing), MiCom, "Button_BorrarVersion_Click", Me, "MyBody")
                Exit Sub
            End If
            ' After deletion the editor moves to the current version, or to none if there is no
            ' current version.
            pAux.pIdVersion = String.Empty
            If Not MiRegla.VersionActual Is Nothing Then pAux.pIdVersion = MiRegla.VersionActual.Id

            'recargo los datos 
            Regla2Web(True)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_BorrarVersion_Click", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Schedules the edited version to start at the date and hour typed by the user. The date is
    ''' parsed with the user's exact format and culture; an empty hour counts as "00:00", so the
    ''' version starts at midnight. The value is converted from the user's time zone to the system's
    ''' time zone before ActivarVersion is called.
    ''' </summary>
    Protected Sub ActivarVersion_Click(sender As Object, e As System.EventArgs)
        Try

            If VersionEnEdicion Is Nothing Then Exit Sub

            If VersionEnEdicion.EnUso Then
                LogErrorYAlert(Me, MiCom.GetWord("¬La versión está en uso", Nothing), MiCom, "ActivarVersion_Click", Me, "MyBody")
                Exit Sub
            End If

            'Compruebo que es editable
            If Not VersionEnEdicion.Editable Then Exit Sub

            'Compruebo la fecha
            Dim fecha As Date
            Dim msg As String = String.Empty
            Dim F As String = DivControlVersiones_Fdesde.Value
            Dim H As String = DivControlVersiones_Hdesde.Value
            Dim T0 As Date

            Dim FechaHoraDesdeFormulario As New cCIBFechaHora

            ' TryParseExact rejects anything that does not match the user's date format exactly,
            ' including an empty field.
            If Not Date.TryParseExact(F, MiCom.FormatoFecha, MiCom.Cultura, System.Globalization.DateTimeStyles.None, fecha) Then
                LogErrorYAlert(Me, MiCom.GetWord("¬Para activar la versión se requiere una fecha de  inicio válida", Nothing), MiCom, "ActivarVersion_Click", Me, "MyBody")
                Exit Sub
            End If
            Dim FDesde As New cCIBFecha(fecha)
            ' A date that parses but is still empty as a cCIBFecha is rejected with the same
            ' message.
            If FDesde.IsNothing Then
                LogErrorYAlert(Me, MiCom.GetWord("¬Para activar la versión se requiere una fecha de  inicio válida", Nothing), MiCom, "ActivarVersion_Click", Me, "MyBody")
                Exit Sub
            End If

            FechaHoraDesdeFormulario = New cCIBFechaHora(FDesde)

            If cUtilCadena.IsNull(H) Then H = "00:00"
            ' The hour is validated separately, and only its hours and minutes are used.
            If Not cControlCampoFechaBase.MyTyparse_Hora(MiCom, H, T0) Then
                LogErrorYAlert(Me, MiCom.GetWord("¬Error: La hora no es válida", Nothing), MiCom, "ActivarVersion_Click", Me, "MyBody")
                Exit Sub
            End If
            FechaHoraDesdeFormulario.Hora = T0.Hour
            FechaHoraDesdeFormulario.Minuto = T0.Minute


            'convertimos de la zona del usuario a la zona del sistema
            Dim FechaHoraSistema As cCIBFechaHora = cUtilMisc.TimeZoneUsuario_A_TimezoneSistema(FechaHoraDesdeFormulario, MiCom)

            ' Seconds are set to 0, so the scheduled start is exact to the minute in system time.
            Dim FechaSistema As New cCIBFecha(FechaHoraSistema.Anio, FechaHoraSistema.Mes, FechaHoraSistema.Dia, FechaHoraSistema.Hora, FechaHoraSistema.Minuto, 0)


            ' Any refusal from ActivarVersion comes back as a message key, which is translated
            ' before it is shown.
            If Not MiRegla.ActivarVersion(VersionEnEdicion, FechaSistema, msg) Then
                LogErrorYAlert(Me, MiCom.GetWord(msg, Nothing), MiCom, "ActivarVersion_Click", Me, "MyBody")
                Exit Sub
            End If

            'recargo los datos 
            Regla2Web(True)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "ActivarVersion_Click", Me, "MyBody")
        End Try

    End Sub
    ''' <summary>
    ''' Sube la condicion pulsada
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Button_SubirCondicion_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Up moves the condition by -1 and down by +1 within its own list.
        Dim IdRuleACondicion As String = (CType(sender, System.Web.UI.WebControls.ImageButton).ID).Replace("UpCnd", "")
        pButton_MoverCondicion(IdRuleACondicion, -1)
    End Sub

    ''' <summary>
    ''' Baja la condicion pulsada
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Button_BajarCondicion_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim IdRuleACondicion As String = (CType(sender, System.Web.UI.WebControls.ImageButton).ID).Replace("DwCnd", "")
        pButton_MoverCondicion(IdRuleACondicion, 1)
    End Sub

    ''' <summary>
    ''' Sube o baja una condicion de orden
    ''' </summary>
    ''' <param name="Idcondicion"></param>
    ''' <remarks></remarks>
    Protected Sub pButton_MoverCondicion(ByVal Idcondicion As String, ByVal Incremento As Integer)
        ' The form is copied into the rule before reordering, so that values typed into other
        ' conditions are not lost in the redraw.
        Web2Regla()
        If Not VersionEnEdicion Is Nothing Then
            Dim msg As String = String.Empty
            ' On failure the tree is left as drawn and the message is shown.
            If Not VersionEnEdicion.ReordenarCondicion(Idcondicion, Incremento, msg) Then
                LogErrorYAlert(Me, msg, MiCom, "pButton_MoverCondicion", Me, "MyBody")
                Exit Sub
            End If
        End If
        Cargar_Condiciones(False)

    End Sub


    Protected Sub Button_AniadirCondicionSiguiente_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim msg As String = String.Empty
        Try

            Web2Regla()

            ' The clicked condition's ID is its button ID without the "AddSigCnd" prefix. The new
            ' condition is added under it.
            Dim IdRuleACondicion As String = (CType(sender, System.Web.UI.WebControls.ImageButton).ID).Replace("AddSigCnd", "")
            'el padre es la primera condicion, iba a utilizar el de esta regla para buscarlo pero no hace falta porque el dominio ya sacará si fuese el mismo
            If Not VersionEnEdicion Is Nothing Then
                ' Nothing means the child could not be added, and msg explains why.
                Dim pc As cReglaCondicion = VersionEnEdicion.AniadirCondicionSiguienteXId(IdRuleACondicion, msg)
                If pc Is Nothing Then
                    LogErrorYAlert(sender, msg, MiCom, "Button_BorrarCondicion_Click", Me, "MyBody")
                    Exit Sub
                End If
            End If
            Cargar_Condiciones(False)


        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, MiCom, "Button_BorrarCondicion_Click", Me, "MyBody")
        End Try

    End Sub
    ''' <summary>
    ''' Copies the conditions of the version currently being edited into the new one.
    ''' </summary>
    Protected Sub CopiarYCrearNuevaVersion_Click(sender As Object, e As System.EventArgs)
        pCrearNuevaVersion(Me.VersionEnEdicion)

    End Sub
    ''' <summary>
    ''' Creates a version with no conditions.
    ''' </summary>
    Protected Sub CrearNuevaVersionVacia_Click(sender As Object, e As System.EventArgs)
        pCrearNuevaVersion(Nothing)

    End Sub


    Protected Sub CbuttonchangeVersion_Click(sender As Object, e As System.EventArgs)
        Dim IDV As String = Me.INFO_VERSIONVISIBLE.Value

        ' The id from the hidden field is accepted only if the rule has that version; otherwise
        ' the current selection stays. Version2Web(True) then reloads the fields and the
        ' conditions.
        If MiRegla.TodasLasVersiones.Contains(IDV) Then pAux.pIdVersion = IDV
        Version2Web(True)

    End Sub


#End Region

End Class
