' Serves a paged, sortable list of activities that is filled either from a tree node's stored SQL
' fragments or from a date-based agenda query, and lets the user filter by activity type, select
' rows, mark them read or followed, print them or export them to Excel. Page_Load reads the query
' string, restores the saved state object from session through RecuperarDatos, picks an operating
' mode from Identif and NodeTag, and routes loading through CargaActividades into Carga, which
' builds or reuses the table and renders it with its pagination menu. Everything that must survive
' between requests lives in pAux. Page_Unload writes pAux to session under "WFListaActividades_"
' plus Identif, and RecuperarDatos reads and removes it on the next request. Most action buttons
' change data and then call Refrescar, which redirects to the same URL so the next GET reloads
' from that saved state.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Apunte
Imports _Comunes

Partial Class WFListaActividades
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Estructuras y Clases de trabajo"
    ''' <summary>
    ''' State that outlives a single request: Page_Unload stores the whole instance in session, and
    ''' RecuperarDatos copies its fields back into the fresh pAux of the next request.
    ''' </summary>
    <Serializable()>
    Protected Class cWFListaActividadesAux_
        Inherits cAuxPage_

        ''' <summary>
        ''' Node whose SQL fragments fed the current list. It is Nothing in agenda-by-date mode,
        ''' because CargaActividades(String, String) clears it, and it is the node that
        ''' pImprimirSeleccionados copies when printing.
        ''' </summary>
        Public pNodeElement As _Apunte.cPrimerVistazoAtributo = Nothing

        ''' <summary>
        ''' Date digits and mode ("FECH" or any other value) taken from the DT and MD query
        ''' parameters for the agenda query; CargaActividades for a node resets both to empty.
        ''' </summary>
        Public m_FiltroFecha As String = String.Empty
        Public m_FiltroFechaModo As String = String.Empty
        ''' <summary>
        ''' The list table with its SQL parts, paging and selected row. Carga creates it lazily and
        ''' reuses it across requests for as long as RecuperarDatos restores it.
        ''' </summary>
        Public m_TablaListaActividades As cTablaListaActividades = Nothing
        ''' <summary>
        ''' Keyed by each button's Nombre and filled once with six defaults by GenerarBotonesFiltro;
        ''' each cBotonFiltro keeps its Filtrado flag between requests.
        ''' </summary>
        Public m_BotonesFiltro As New Collection                            'Es la tabla de los botones que actuan sobre la lista de seleccionables
        ''' <summary>
        ''' Each entry is a SQL condition keyed by the button Nombre, or by the identifier given to
        ''' pAuxAniadirCondicionDeFiltrado; Carga ANDs all of them onto the query.
        ''' </summary>
        Public pCondicionesDeFiltrado As New Collection                   ' Usamos la misma colección para saber que Filtros hay aplicados.

        ''' <summary>
        ''' URL of the request the state was saved for; RecuperarDatos compares it with the current
        ''' URL to tell a history reload from a fresh load.
        ''' </summary>
        Public pUrl As String = String.Empty


    End Class
#End Region

    ''' <summary>
    ''' A new object for every request; RecuperarDatos replaces its contents from session before any
    ''' loading happens.
    ''' </summary>
    Private pAux As New cWFListaActividadesAux_


    ''' <summary>
    ''' Chosen in Page_Load from NodeTag and Identif. It decides print rendering, paging and which
    ''' buttons are built, and it is copied to two hidden fields.
    ''' </summary>
    Private pModofuncionamiento As cAuxListaActividades.eModoFuncionamiento = 0
    ''' <summary>
    ''' Identif query value. It suffixes the session key for pAux, so lists opened with different
    ''' Identif values keep separate state.
    ''' </summary>
    Private pIdentif As String = String.Empty
    Private pTipoProceso As String = String.Empty
    Private pIdCliente As String = String.Empty
    Protected pIFRRedim As String = String.Empty
    Protected pIdRep As String = String.Empty
    ''' <summary>
    ''' True when NodeTag starts with "WFListaActividades_Busqueda" or a BF parameter is present;
    ''' written to WFListaActividadesBusqueda as "1" or "0".
    ''' </summary>
    Protected pEsToyEnUnaPaginaDeBusqueda As Boolean = False
    Protected pOrderDirection As String = String.Empty
    Protected pOrderBy As String = String.Empty

    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

#Region "Columnas que carga por defecto"
    Private Const M_def_ColSoloAsunto = True

    Private Const M_def_ColObjetivo = True
    Private Const M_def_ColCliente = True
    Private Const M_def_ColCreador = True
    Private Const M_def_ColEstadoWF = True
    Private Const M_def_ColEsperandorespuesta = True
    Private Const M_def_ColClaves = True

    Private Const M_def_ColFAct = True
    Private Const M_def_ColTiempo = True
    Private Const M_def_ColNbTipoTarea = False
    Private Const M_def_AgendaPersonal = False
#End Region

    Private pColMarca As Boolean = True
    Private pColFecha As Boolean = True
    Private pColAsunto As Boolean = True
    Private pColCreador As Boolean = True


    Private pColObjetivo As Boolean = True
    Private pColCliente As Boolean = True
    Private pColEstadoWF As Boolean = True
    Private pColEsperandorespuesta As Boolean = True
    Private pColClaves As Boolean = True


    Private pColFAct As Boolean = True
    Private pColTiempo As Boolean = True

    Private pColNbTipoTarea As Boolean = False

    Private pColSoloAsunto As Boolean = True

    Private pAgendaPersonal As Boolean = False


    Private pMenuContextualLista As cMenuContextual = Nothing

#Region "Controles ASP.NET"


    ''' <summary>
    ''' Cache for ConCheckboxSeleccion: -1 means not yet computed, 0 no, 1 yes. It is not part of
    ''' pAux, so it is computed again once per request.
    ''' </summary>
    Private pConCheckSeleccion As Integer = -1


#Region "Paginacion"
    Private Const LINKBUTTON_PAGINACION = "LINKBUTTON_PAGINACION_"
    Private Const LINKBUTTON_PAGINACION_PRIMERO = "LINKBUTTON_PAGINACION_PRIMERO"
    Private Const LINKBUTTON_PAGINACION_ULTIMO = "LINKBUTTON_PAGINACION_ULTIMO"
    Private Const LINKBUTTON_PAGINACION_ANTERIOR = "LINKBUTTON_PAGINACION_ANTERIOR"
    Private Const LINKBUTTON_PAGINACION_POSTERIOR = "LINKBUTTON_PAGINACION_POSTERIOR"
    Private Const LINKBUTTON_PAGINACION_SWITCH = "LINKBUTTON_PAGINACION_SWITCH"
#End Region

#End Region

    Public pUrlExportarAExcel As String = String.Empty

    ''' <summary>
    ''' Shared area returned by PrepararPagina_ at the start of Page_Load; before that call it is
    ''' Nothing, and AplicarIdioma exits in that case.
    ''' </summary>
    Protected ReadOnly Property cCom() As _Apunte.cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    ''' <summary>
    ''' Full SQL of the current table, or an empty string before any table exists.
    ''' </summary>
    Private ReadOnly Property m_LastSQL() As String
        Get
            If pAux.m_TablaListaActividades Is Nothing Then
                Return String.Empty
            Else
                Return pAux.m_TablaListaActividades.SqlCompleta
            End If
        End Get
    End Property

    ''' <summary>
    ''' Indica si la lista lleva checkbox de selección (solo cuando hay alguna opción de impresión visible).
    ''' </summary>
    Private ReadOnly Property ConCheckboxSeleccion() As Boolean
        Get
            ' Computed on first read. If any one of the three print or export options is visible,
            ' rows get selection checkboxes, and the marking and select-all buttons also become
            ' available.
            If pConCheckSeleccion < 0 Then
                If cCom.EsVisible("LISTAACTIVIDADES_IMPRESIONXACTIVIDAD") Or cCom.EsVisible("LISTAACTIVIDADES_IMPRESION2EXCEL") Or cCom.EsVisible("LISTAACTIVIDADES_IMPRESIONLISTA") Then
                    pConCheckSeleccion = 1
                Else
                    pConCheckSeleccion = 0
                End If
            End If
            Return pConCheckSeleccion = 1
        End Get
    End Property


#Region "CargarOpciones"

    Public Sub CargarOpciones()

    End Sub
#End Region

    ''' <summary>
    ''' Habilitamos esta propiedad para saber si toy en modo excel. Tambien habría que lanzar esta propiedad True cuando toy imprimiendo (al abrir)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property ModoExcel() As Boolean
        Get
            ' True only when Exc is exactly "1"; an absent parameter compares as an empty string
            ' and gives False.
            ModoExcel = "1" = Request.QueryString("Exc")
        End Get
    End Property

    ''' <summary>
    ''' Recuperar los datos de la session en caso de que estemos en un PostBack
    ''' Es un PostBack cuando: pasa por aquí alguna vez y "quizás también \r\n es postBack".
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RecuperarDatos()
        Try
            Dim TipoRecargaPagina As EnumTipoRecargaPagina
            ' State saved by the previous request's Page_Unload. When none exists, as on the first
            ' visit for this Identif, nothing is restored and pAux keeps the values Page_Load just
            ' set.
            Dim aux = DirectCast(Session("WFListaActividades_" & pIdentif), cWFListaActividadesAux_)

            If aux Is Nothing Then Exit Sub

            pAux.pb_Com = aux.pb_Com
            ' ReabrirBD_ is called on the restored shared area right after it is taken from
            ' session and before any loading runs.
            pAux.ReabrirBD_()
            pAux.vSesionName = "WFListaActividades_" & pIdentif

            ' The traducir parameter is read again on each request instead of being taken from the
            ' saved area.
            pAux.pb_Com.Traducir = Request.QueryString.Item("traducir")

            ' Lo dejamos por defecto a 'BuscarEnSesion'.
            TipoRecargaPagina = EnumTipoRecargaPagina.BuscarEnSesion
            ' Only on a first GET is the reload type decided. Postbacks always keep
            ' BuscarEnSesion. pAux.pUrl has already been set from Request.Url in Page_Load before
            ' this call, so the current request is compared with the one the state was kept for.
            If Not IsPostBack Then
                ' Case and surrounding blanks are ignored, so a URL that differs only in letter
                ' case still counts as the same page and restores the table.
                If pAux.pUrl.Trim.ToLower = aux.pUrl.Trim.ToLower Then
                    TipoRecargaPagina = EnumTipoRecargaPagina.ReCargarDesdeHistory
                Else
                    TipoRecargaPagina = EnumTipoRecargaPagina.ReCargarDesdeCero
                End If
            End If

            ' Veremos si hacemos un reload desde 0 o lo cogemos de la sesión.
            If TipoRecargaPagina = EnumTipoRecargaPagina.BuscarEnSesion _
                  Or TipoRecargaPagina = EnumTipoRecargaPagina.ReCargarDesdeHistory Then
                ' Only in these two modes are the node, date filters and table reused. On
                ' ReCargarDesdeCero they keep what Page_Load set, the table stays Nothing, and
                ' Carga rebuilds it from scratch.
                pAux.pNodeElement = aux.pNodeElement
                pAux.m_FiltroFecha = aux.m_FiltroFecha
                pAux.m_FiltroFechaModo = aux.m_FiltroFechaModo
                pAux.m_TablaListaActividades = aux.m_TablaListaActividades

            End If


            ' Filter buttons and active conditions are carried over whenever saved state exists,
            ' so type filters persist even when a different URL forces the list to be rebuilt.
            pAux.m_BotonesFiltro = aux.m_BotonesFiltro
            pAux.pCondicionesDeFiltrado = aux.pCondicionesDeFiltrado

            ' Removed once read; Page_Unload writes it back at the end of the request, so only one
            ' copy per Identif sits in session.
            Session.Remove("WFListaActividades_" & pIdentif)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "WFListaActividades.RecuperarDatos", Me, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' Cargar de los botones de filtro por cada tipo de proceso.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GenerarBotonesFiltro()
        Try

            ' With the option hidden, the filter bar and its cell are hidden and emptied, so no
            ' type filter buttons are rendered.
            If Not cCom.EsVisible("LISTAACTIVIDADES_FILTROXTIPOACTIVIDAD") Then
                UlBotonera.Style("display") = "none"
                TDTabButtonFiltro.Style("display") = "none"

                'Debemos limpiar todos los controles que hayamos metido dinamicamente
                TDTabButtonFiltro.Controls.Clear()

                Exit Sub
            Else
                TDTabButtonFiltro.Style("display") = "inline"
            End If

            faux_set_tooltip(Me, TabButtonFiltro, cCom.GetWord("¬Filtro", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            ' Each rule is appended to DynamicStyles, so the filter icon and its hover icon come
            ' from ID-based CSS rules rather than from image URLs on the controls.
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                             & "#" & TabButtonFiltro.ID & " { background:url('" _
                             & cAppIco.UrlIcoXNombre("listaactiv_filter.gif", cCom) _
                             & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonFiltro.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("listaactiv_filter_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            TabButtonFiltroImg.Attributes("class") = " btn btn-plan navbar-btn "


            'Debemos regenerar los controles a partir de la info "blanda" de la clase
            'pAux.pBotonesFiltro


            If pAux.m_BotonesFiltro.Count = 0 Then
                ' The six defaults are created only when the collection is empty, that is, the
                ' first time state exists for this Identif; afterwards the saved buttons and their
                ' Filtrado states are reused. Each condition is "TIPO <>" plus the numeric value
                ' of the type, so an active button excludes rows of that type.
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Actividades", Nothing), "Actividades", cAppIco.UrlIcoXNombre("listaactiv_tipo_actividad.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Agenda).ToString, False, _Apunte.eCatalogAgenda.Agenda), "Actividades")
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Envios", Nothing), "Envios", cAppIco.UrlIcoXNombre("listaactiv_tipo_envio.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Envio).ToString, False, _Apunte.eCatalogAgenda.Envio), "Envios")
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Reuniones", Nothing), "Reuniones", cAppIco.UrlIcoXNombre("listaactiv_tipo_reunion.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Reunion).ToString, False, _Apunte.eCatalogAgenda.Reunion), "Reuniones")
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Llamadas", Nothing), "Llamadas", cAppIco.UrlIcoXNombre("listaactiv_tipo_llamada.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Llamada).ToString, False, _Apunte.eCatalogAgenda.Llamada), "Llamadas")
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Visitas", Nothing), "Visitas", cAppIco.UrlIcoXNombre("listaactiv_tipo_visita.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Visita).ToString, False, _Apunte.eCatalogAgenda.Visita), "Visitas")
                pAux.m_BotonesFiltro.Add(New cBotonFiltro(cCom.GetWord("¬Procesos", Nothing), "Procesos", cAppIco.UrlIcoXNombre("listaactiv_tipo_proceso.gif", cCom), "TIPO <>" & CInt(_Apunte.eCatalogAgenda.Proceso).ToString, False, _Apunte.eCatalogAgenda.Proceso), "Procesos")
            End If


            ' Buttons are recreated on every request with the same ID, "ImageButton" plus Nombre.
            ' A postback click therefore finds its control and reaches ImageButton_Click, which
            ' strips the prefix again to find the button.
            For Each aItem As cBotonFiltro In pAux.m_BotonesFiltro
                Dim ContenidoLi As New System.Web.UI.HtmlControls.HtmlGenericControl("li")
                Dim b As New LinkButton
                'image-menu-on pw-Button pw-ButtonFull ImgTarOn pw-Hand pw-Inbline
                Dim aIcoUrl As String = String.Empty
                Dim aTxtWord As String = String.Empty

                ' Grupo_Icono_Idioma fills aIcoUrl and aTxtWord from the button text; only the
                ' translated text is used for the link.
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, aItem.Texto, aIcoUrl, aTxtWord)

                ContenidoLi.Controls.Add(b)

                b.Text = aTxtWord

                b.ID = "ImageButton" & aItem.Nombre

                ' The active class mirrors the saved Filtrado flag, so after a refresh the bar
                ' shows which types are filtered out.
                If aItem.Filtrado Then
                    b.CssClass += " active "
                Else
                    b.CssClass = b.CssClass.Replace("active", String.Empty).Replace("  ", String.Empty)
                End If

                ' PantallaEnEspera runs in the browser before the postback is sent.
                b.OnClientClick = "javascript:PantallaEnEspera('');"
                AddHandler b.Click, AddressOf Me.ImageButton_Click

                UlBotonera.Controls.Add(ContenidoLi)
            Next

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "GenerarBotonesFiltro", Me, "MyBody")
        End Try

    End Sub


    ''' <summary>
    ''' La carga de la pagina se va a hacer en varias partes.
    ''' Esta es la primera.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The order here matters. PrepararPagina_ must come first because cCom comes from it.
        ' Query values, including pAux.pUrl, must be read before RecuperarDatos compares URLs. The
        ' restore must come before mode selection, because a restored pNodeElement stops the node
        ' from being read from session again.
        Try


            pAux.pb_Com = PrepararPagina_(Me, PreferenciasDeUsuario, False, "./JsLibs/Paginas/JSListaActividades.js", True, ModoExcel, False, 0, True)


            MyBody.Attributes("onload") = "javascript:RedimensionaPaginaPadre();"


            ' Every query parameter falls back to an empty string when absent.
            Dim Id As String = CStr(IIf(Request.QueryString("Id") Is Nothing, "", Request.QueryString("Id")))
            Dim NodeTag As String = CStr(IIf(Request.QueryString("NodeTag") Is Nothing, "", Request.QueryString("NodeTag")))
            ' Set from the URL here, but RecuperarDatos overwrites it whenever the saved state is
            ' reused.
            pAux.m_FiltroFecha = CStr(IIf(Request.QueryString("DT") Is Nothing, "", Request.QueryString("DT")))    ' El Modo FECH u otro. si es el mismo ENTONCES CAMBIAR MENU 
            pAux.m_FiltroFechaModo = CStr(IIf(Request.QueryString("MD") Is Nothing, "", Request.QueryString("MD")))    ' El Modo 
            pIdentif = CStr(IIf(Request.QueryString("Identif") Is Nothing, "", Request.QueryString("Identif")))
            pAux.vSesionName = String.Concat("WFListaActividades_", pIdentif)
            pAux.pUrl = Request.Url.ToString
            pTipoProceso = CStr(IIf(Request.QueryString("TIPPROC") Is Nothing, "", Request.QueryString("TIPPROC")))
            pIdCliente = Str2StrNum(CStr(IIf(Request.QueryString("IDCLI") Is Nothing, "", Request.QueryString("IDCLI"))), "")
            pIFRRedim = CStr(IIf(Request.QueryString("IFRRedim") Is Nothing, "", Request.QueryString("IFRRedim")))
            pIdRep = Str2StrNum(CStr(IIf(Request.QueryString("IdRep") Is Nothing, "", Request.QueryString("IdRep"))), "")

            ' An IndexOf result of 0 means NodeTag starts with the search prefix; Or evaluates
            ' both sides.
            pEsToyEnUnaPaginaDeBusqueda = (NodeTag.IndexOf("WFListaActividades_Busqueda") = 0 Or Not Request.QueryString("BF") Is Nothing)

            pOrderBy = CStr(IIf(Request.QueryString("orderby") Is Nothing, "", Request.QueryString("orderby")))
            pOrderDirection = CStr(IIf(Request.QueryString("orderdirection") Is Nothing, "", Request.QueryString("orderdirection")))

            RecuperarDatos()

            '¿Que modo de carga de actividades vamos a utilizar?
            'Debo chequear si viene con marcas.


            If cCom.EsVisible("LISTAACTIVIDADES_VER_COLUMNA_MARCA") Then
            End If

            'Ahora.... si es un primer vistazo Node.Tag lo tendremos que incluir en los menus contextuales
            'de las personas  no en profundidad

            If IsNull(NodeTag) Then
                ' With no NodeTag, the page is either a date agenda (no Id) or shows a node picked
                ' by Id from the tree collection kept in session under "paux.ArbolCollection" plus
                ' IdRep.
                pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenPorDefecto
                Dim aArbol = DirectCast(Session("paux.ArbolCollection" & pIdRep), Collection)
                ' A node Id without the tree in session is not found: the status is set to 404
                ' and the Id lookup below is skipped.
                If aArbol Is Nothing And IsNotNull(Id) Then
                    Response.StatusCode = 404
                End If
                If IsNull(Id) Then
                    'Tendriamos que coger los datos de pAuxProcesos.pNodeElement
                    CargaActividades(pAux.m_FiltroFecha, pAux.m_FiltroFechaModo)
                Else
                    'Buscaremos la Id (si el aArbol está restrigido, no lo encontraremos)
                    If aArbol IsNot Nothing AndAlso aArbol.Contains(Id) Then
                        CargaActividades(CType(aArbol(Id), _Apunte.cPrimerVistazoAtributo))
                    End If
                End If

            Else
                ' BusquedaPre and PrintPre take the node from Session(NodeTag) when nothing was
                ' restored or when a new one is waiting there, and remove it so it is used once.
                ' The print flow in pImprimirSeleccionados stores its node under
                ' WFListaActividades_Print for the PrintPre branch.
                If pIdentif = "BusquedaPre" Then
                    pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenBusquedaPre
                    If pAux.pNodeElement Is Nothing Or Not Session(NodeTag) Is Nothing Then
                        pAux.pNodeElement = DirectCast(Session(NodeTag), _Apunte.cPrimerVistazoAtributo)
                        Session.Remove(NodeTag)
                    End If

                ElseIf pIdentif = "PrintPre" Then
                    pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenImpresionPre
                    If pAux.pNodeElement Is Nothing Or Not Session(NodeTag) Is Nothing Then
                        pAux.pNodeElement = DirectCast(Session(NodeTag), _Apunte.cPrimerVistazoAtributo)
                        Session.Remove(NodeTag)
                    End If

                    If ModoExcel Then
                        HiddenExportarAExcel.Value = "1"
                    End If

                Else
                    ' For any other Identif with a NodeTag, the session node is read only if
                    ' nothing was restored, so a history reload keeps the saved node even if
                    ' Session(NodeTag) has been replaced.
                    pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenPorDefectoMultiple
                    If pAux.pNodeElement Is Nothing Then
                        pAux.pNodeElement = DirectCast(Session(NodeTag), _Apunte.cPrimerVistazoAtributo)
                        Session.Remove(NodeTag)

                    End If


                End If
                ' When no node was found, nothing is loaded and the list area stays empty.
                If Not pAux.pNodeElement Is Nothing Then
                    'Lanzamos la carga del Node de busqueda (en función del modo)
                    CargaActividades(pAux.pNodeElement)
                End If
            End If


            ' Print mode hides the button bars instead of building them; every other mode builds
            ' the filter, print and selection buttons.
            If pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenImpresionPre Then
                PonerEnModoImpresion()
            Else
                'Hay que hacer el load de todos los botones
                'Debemos regenerar los controles a partir de la info "blanda" de la clase
                'pAux.pBotonesFiltro
                GenerarBotonesFiltro()
                CrearControlesDeImpresionYSeleccion()
            End If


            HiddenModofuncionamiento.Value = CInt(pModofuncionamiento).ToString

            HiddenNombreIFRameContenedorDeEstaPagina.Value = pIFRRedim

            'actualizando el src del iFrameExportarAexcel para que no aparezca la alerta de "PreviousPage 'WFProcesoPrint' contained a POST request."
            iframeExportarAExcel.Attributes("src") = "./WFVacia.aspx"

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after view state is saved, so changes made here appear in the rendered HTML without
    ''' being stored in view state. It reapplies texts and icons, checks again the boxes listed in
    ''' HiddenLISTAACTIVTABLE_SELECCIONADOS, and writes the mode and search flags to hidden fields.
    ''' </summary>
    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete
        Dim AuxArray() As String
        AplicarIdioma()

        'Recupera el estado de las checks "seleccionadas" en los checkbox
        If HiddenLISTAACTIVTABLE_SELECCIONADOS.Value <> "" Then
            Dim LISTAACTIVTABLE_SELECCIONADOS As String = HiddenLISTAACTIVTABLE_SELECCIONADOS.Value
            ' Bracketed IDs become a comma list: "[A][B]" turns into "[A,B]" after the first
            ' Replace and into "A,B" after the other two.
            LISTAACTIVTABLE_SELECCIONADOS = LISTAACTIVTABLE_SELECCIONADOS.Replace("][", ",").Replace("[", "").Replace("]", "")
            AuxArray = LISTAACTIVTABLE_SELECCIONADOS.Split(","c)
            Dim aChk As HtmlControls.HtmlInputCheckBox
            For x As Integer = 0 To AuxArray.Length - 1
                aChk = Nothing
                Try
                    ' IDs with no matching control give Nothing and are skipped; a control of
                    ' another type makes the cast throw, and the exception is swallowed.
                    aChk = DirectCast(Me.FindControl(AuxArray(x)), HtmlControls.HtmlInputCheckBox)
                Catch
                End Try
                If Not aChk Is Nothing Then
                    aChk.Checked = True
                End If
            Next
        End If

        WFListaActividadesModo.Value = CInt(pModofuncionamiento).ToString

        WFListaActividadesBusqueda.Value = IIf(pEsToyEnUnaPaginaDeBusqueda, "1", "0")

    End Sub

    ''' <summary>
    ''' Sets the localized text, tooltip and icon CSS for the refresh button and the scroll image.
    ''' </summary>
    Public Sub AplicarIdioma()
        If cCom Is Nothing Then
            Exit Sub
        End If
        ''Refrescar
        ImageButtonRefrescar.AlternateText = cCom.GetWord("¬Refrescar", Nothing)

        ' Establecemos el tooltip para el botón.
        faux_set_tooltip(Me, ImageButtonRefrescar, ImageButtonRefrescar.AlternateText, cUtilMisc.TooltipPosition.Bottom, "")

        ''AÑADIENDO LOS ESTILOS DE TRADUCCION DEL BOTON REFRESCAR
        DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & ImageButtonRefrescar.ID & " { background:url('" _
                                 & cAppIco.UrlIcoXNombre("ListaActiv_refresh.gif", cCom) _
                                 & "') no-repeat scroll center center; } "


        DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & ImageButtonRefrescar.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("ListaActiv_refresh_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

        ImageButtonRefrescar.CssClass = " btn btn-plan navbar-btn "

        'Debemos pasar todos los tooltips a controles de la master page
        WFListaActividades_arrowmap.Src = cAppIco.UrlIcoXNombre("listaactiv_arrowmap.gif", cCom)
        WFListaActividades_arrowmap.Alt = cCom.GetWord("¬Scroll", Nothing)

        faux_set_tooltip(Me, WFListaActividades_arrowmap, WFListaActividades_arrowmap.Alt, cUtilMisc.TooltipPosition.Bottom, "")

    End Sub


    ''' <summary>
    ''' Runs at the end of every request, including after the non-ending redirect in Refrescar, so
    ''' pAux is saved back each time.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Debemos persistir nuestros datos para sobrevivir al "PostBack".
        Session("WFListaActividades_" & pIdentif) = GuardarDatosParaPostback()

        Session("VariablesGlobales") = pAux.pb_Com
        SalirDeLaPagina(pAux.pb_Com, Session)
    End Sub

    ''' <summary>
    ''' Returns the pAux reference itself, so session holds the same object this page worked on.
    ''' </summary>
    Protected Function GuardarDatosParaPostback() As cWFListaActividadesAux_
        Return pAux
    End Function


    ''' <summary>
    ''' Carga de las actividades de un nodo.
    ''' </summary>
    ''' <param name="aNodeTag">La etiqueta del proceso Root que queremos cargar.</param>
    ''' <remarks></remarks>
    Public Sub CargaActividades(ByVal aNodeTag As _Apunte.cPrimerVistazoAtributo)


        ' Switches to node mode. Date filters are cleared, the node is stored so that it is saved
        ' with pAux, and a Nothing node stops before any query. Each of the six SQL fragments
        ' passes through SustituirVariables with the same settings before Carga, and the form
        ' designer name goes both as Nombre and as CatalogFormDesigner.
        Try
            pAux.m_FiltroFecha = String.Empty
            pAux.m_FiltroFechaModo = String.Empty
            pAux.pNodeElement = aNodeTag
            If pAux.pNodeElement Is Nothing Then Exit Sub

            ' Añadimos los filtros restantes en caso de que tengamos IFs y otros
            Carga(cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqL4Select, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqlCond, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqlOrden, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqlGroup, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqlFromGroup, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  cUtilSustituirVariables.SustituirVariables(pAux.pb_Com, pAux.pNodeElement.SqlVariables, Nothing, "", Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Sql, True, True, True, 0), _
                  pAux.pNodeElement.CatalogFormularioDesigner, pAux.pNodeElement.CatalogFormularioDesigner)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargaActividades", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Carga de Agenda de Trabajo.
    ''' </summary>
    ''' <param name="aFech"></param>
    ''' <param name="aMd"></param>
    ''' <remarks></remarks>
    Public Sub CargaActividades(ByVal aFech As String, ByVal aMd As String)


        Try
            ' Agenda mode clears the node so that pAux no longer carries one, then builds a fixed
            ' select over Vw_Tarea_Trabajo_Corta.
            pAux.pNodeElement = Nothing

            Dim vSelect As String
            ' Quitando campos del Listado

            vSelect = " SELECT ID, FECHA, HORA, ASUNTO, TIPO,  NBPROYECTO, NBCLIENTE,  " & _
              " CREADOR, NBCREADOR, APELLCREADOR, FACT, MODO, MARCA, VISTO,NBACTIVIDAD " & _
            " FROM Vw_Tarea_Trabajo_Corta"

            ' La fecha solo puede llevar digitos.
            If aFech IsNot Nothing Then aFech = New String(aFech.Where(Function(ch) Char.IsDigit(ch)).ToArray())

            Dim AddSqlCondSinceFech As String = ""
            ' With MD = "FECH", rows must match FECHA exactly. Any other mode matches FULTACC as a
            ' text range: for aFech "123" the bounds are '1230000' and '1239999'. Both forms limit
            ' rows to cCom.MiContratoId. An aFech of Nothing stays Nothing and concatenates as
            ' empty.
            If aMd = "FECH" Then
                AddSqlCondSinceFech = AddSqlCondSinceFech & " WHERE CONTRATO=" & cCom.MiContratoId.ToString & " AND FECHA=" & aFech
            Else
                'La búsqueda personalizada desde una "fecha" (No dia)
                AddSqlCondSinceFech = AddSqlCondSinceFech & " WHERE CONTRATO=" & cCom.MiContratoId.ToString & " AND FULTACC BETWEEN '" & aFech & "0000' AND '" & aFech & "9999'"
            End If

            ' Order is fixed to ID, with no group, from-group or variables and an empty form name.
            Carga(vSelect, AddSqlCondSinceFech, "Order By ID", "", "", "", "", "")

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargaActividades", Me, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' si el catalogFormdesigner esta vacio utiliza los columnas por defecto de _Apunte.cTablaComunListaActividades 
    ''' </summary>
    ''' <param name="TxtSelect"></param>
    ''' <param name="TxtWhere"></param>
    ''' <param name="TxtOrder"></param>
    ''' <param name="Nombre"></param>
    ''' <remarks></remarks>
    Public Sub Carga(ByVal TxtSelect As String, ByVal TxtWhere As String, ByVal TxtOrder As String, ByVal TxtSqlGroup As String, ByVal TxtSqlFromGroup As String, ByVal TxtSqlVariables As String, ByVal Nombre As String, ByVal CatalogFormDesigner As String)
        ' Active type filters become one suffix. Two conditions C1 and C2 give " AND (C1) AND
        ' (C2)", and no conditions give an empty string.
        Dim SqlAdd4Filtrar As String = String.Empty
        For Each aSqlCond As String In pAux.pCondicionesDeFiltrado
            SqlAdd4Filtrar &= " AND (" & aSqlCond & ")"
        Next

        ' First build: the table is configured and queried here, and its columns are loaded only
        ' when ActualizarDatos reports success.
        If pAux.m_TablaListaActividades Is Nothing Then
            pAux.m_TablaListaActividades = New cTablaListaActividades(cCom, Me)
            pAux.m_TablaListaActividades.Id = "MyGridView"
            pAux.m_TablaListaActividades.SqlSelect = TxtSelect
            pAux.m_TablaListaActividades.SqlWhere = TxtWhere
            pAux.m_TablaListaActividades.SqlGroup = TxtSqlGroup
            pAux.m_TablaListaActividades.SqlFromGroup = TxtSqlFromGroup
            pAux.m_TablaListaActividades.SqlVariables = TxtSqlVariables

            pAux.m_TablaListaActividades.NombreForm = CatalogFormDesigner
            pAux.m_TablaListaActividades.SqlAdicionalcond = SqlAdd4Filtrar


            pAux.m_TablaListaActividades.SqlOrder = TxtOrder


            ' Print mode adds the print class to the header row.
            pAux.m_TablaListaActividades.CSSHead = IIf(pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenImpresionPre, " PWTableHeader print ", " PWTableHeader ")
            pAux.m_TablaListaActividades.CSSRow1 = " PWTableRow PWTableRow1 "
            pAux.m_TablaListaActividades.CSSRow2 = " PWTableRow PWTableRow2 "
            pAux.m_TablaListaActividades.CSSRowSelected = " active "


            If (pAux.m_TablaListaActividades.ActualizarDatos(Nothing)) Then
                pAux.m_TablaListaActividades.CargarColumnas(ModoExcel)
            End If
        End If

        ' Set again on every call, because the page object is new on each request while the table
        ' comes back from session.
        pAux.m_TablaListaActividades.m_Menucontextual = pMenuContextualLista

        ' Si del INI.Tag no tiene la misma estructura (o se ha cambiado la find con las preferencias), disparamos la recarga de columnas. 
        If Not (pAux.m_TablaListaActividades.SqlSelect = TxtSelect) _
            Or Not (pAux.m_TablaListaActividades.SqlAdicionalcond = SqlAdd4Filtrar) _
            Or Not (pAux.m_TablaListaActividades.SqlWhere = TxtWhere) _
            Or Not (pAux.m_TablaListaActividades.SqlOrder = TxtOrder) Then
            'Aqui tenemmos que verificar que las columnas son las mismas.
            'Luego verificaremos si añadimos o quitamos una columna. por ahora, simplemeente la cambiamos
            'Cambiamos el select del campo, y recajculamos

            pAux.m_TablaListaActividades.SqlSelect = TxtSelect
            ' Reached only when a restored table's select, filter suffix, where or order differs
            ' from the new texts. A table just built above matches, so it is not loaded twice.
            ' Toggling a type filter changes the suffix and so forces this reload; the listed
            ' parts and form name are reassigned before querying again.
            pAux.m_TablaListaActividades.SqlWhere = TxtWhere
            pAux.m_TablaListaActividades.SqlAdicionalcond = SqlAdd4Filtrar
            pAux.m_TablaListaActividades.SqlGroup = TxtSqlGroup
            pAux.m_TablaListaActividades.SqlFromGroup = TxtSqlFromGroup
            pAux.m_TablaListaActividades.SqlVariables = TxtSqlVariables

            pAux.m_TablaListaActividades.NombreForm = CatalogFormDesigner
            If (pAux.m_TablaListaActividades.ActualizarDatos(Nothing)) Then
                pAux.m_TablaListaActividades.CargarColumnas(ModoExcel)
            End If
        End If

        ' Sort clicks go to LinkButton_Click, and open-in-new-window clicks go to
        ' ImageButton_AbrirEnNuevaVentana of this page instance.
        pAux.m_TablaListaActividades.EventoOrdenar = AddressOf LinkButton_Click
        pAux.m_TablaListaActividades.EventoSeleccionarAbrirNuevaVentana = AddressOf Me.ImageButton_AbrirEnNuevaVentana

        DivListaActividades.Controls.Clear()


        ' The list area is emptied first so the table is inserted only once. Print mode uses the
        ' printable layout; other modes include selection checkboxes when ConCheckboxSeleccion
        ' allows them.
        If pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenImpresionPre Then
            pAux.m_TablaListaActividades.InsertarTablaParaImprimir(DivListaActividades)
        Else
            pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)
        End If

        CargarMenuDePaginacion()

    End Sub

    ''' <summary>
    ''' Sorts by the clicked column ID. The table and paging menu are redrawn only when
    ''' OrdenaPorColumna reports a change; otherwise the current HTML stays as it is.
    ''' </summary>
    Public Sub Reordenar(ByVal IdColumn As String)
        Try

            If pAux.m_TablaListaActividades.OrdenaPorColumna(IdColumn) Then
                ' Eliminamos la tabla existente en el HTML y regeneramos las columnas.
                ' LIMPIAMOS LA LISTA DE ACTIVIDADES
                DivListaActividades.Controls.Clear()
                ' METEMOS LA TABLA EN SIMPLEHTML
                pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, True)
                CargarMenuDePaginacion()
            Else
                ' No mete ni saca nada. Dejamos el HTML como estaba antede entrar en esta función.
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Reordenar", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the list by redirecting to the current URL. The next GET sees the same URL and
    ''' restores the table and filters from session as a history reload, and changed filter
    ''' conditions make Carga query again.
    ''' </summary>
    Public Sub Refrescar()
        Try

            ' Si podemos, guardamos la posicion actual del nodo.
            If pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenPorDefectoMultiple Then
                ' In multiple-node mode the node is put back under its NodeTag session key, so the
                ' OrigenPorDefectoMultiple branch of Page_Load can find it when nothing is
                ' restored.
                Dim MonitorFindName As String = CStr(IIf(Request.QueryString("NodeTag") Is Nothing, String.Empty, Request.QueryString("NodeTag")))

                If Not IsNull(MonitorFindName) Then
                    ' Recuperamos el elemento.
                    Session(MonitorFindName) = pAux.pNodeElement
                End If
            End If

            'Se cambia el Response.Redirect para que el metodo Page_Unload no pierda el control y no pueda recuperar el WFListaActividades_ de la session
            Response.Redirect(Request.Url.ToString, False)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Refrescar", Me, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' Clicking the selected row again clears the selection: if a TDVistaPrevia cell exists it is
    ''' only hidden, otherwise the table is redrawn. Clicking any other row selects it and redraws
    ''' the table.
    ''' </summary>
    Public Sub Seleccionar(ByVal IdRow As String)

        Try
            If pAux.m_TablaListaActividades.SelectedRowId = IdRow Then
                pAux.m_TablaListaActividades.SelectedRowId = String.Empty

                'si existe un elemento TDVistaPrevia, lo dejamos dentro de la tabla y ocultamos; No regeneramos toda la tabla de nuevo
                Dim tdVistaPrevia As WebControls.TableCell = DirectCast(Me.FindControl("TDVistaPrevia"), WebControls.TableCell)
                If tdVistaPrevia IsNot Nothing Then
                    tdVistaPrevia.Style.Add("display", "none")
                Else 'caso normal
                    DivListaActividades.Controls.Clear()
                    pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)
                End If

            Else
                pAux.m_TablaListaActividades.SelectedRowId = IdRow
                ' LIMPIAMOS LA LISTA DE ACTIVIDADES
                DivListaActividades.Controls.Clear()

                ' METEMOS LA TABLA EN SIMPLEHTML
                pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)
            End If


        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "Seleccionar", Me, "MyBody")
        End Try
    End Sub

#Region "Modo impresión"


    ''' <summary>
    ''' Configurar la presentación de la pagina para la impresión.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PonerEnModoImpresion()
        ' Print layout: the button bar, refresh button and reload layer are removed, and the
        ' header switches to its print class.
        DivBotonera.Style("display") = "none"
        DivBotonera.Controls.Clear()

        ImageButtonRefrescar.Style("display") = "none"
        DivCabecera.Attributes("class") = " PWCabeceraPrint "

        DivCapaRecarga.InnerHtml = ""
        DivCapaRecarga.Style("display") = "none"

        ' For Excel, the stylesheet and header are dropped, the list is pinned to the top-left
        ' corner, and the response is sent as an Excel attachment named data.xls, so the browser
        ' downloads the rendered table.
        If ModoExcel Then
            MyStylesheet.Attributes("href") = ""
            DivCabecera.Rows.Clear()
            DivCabecera.Style("display") = "none"
            DivBotonesOcultos.InnerHtml = ""
            DivListaActividades.Style("top") = "0px"
            DivListaActividades.Style("left") = "0px"
            DivListaActividades.Style("position") = "absolute"
            Response.Buffer = True
            Response.Charset = "UTF-8"
            Response.ContentEncoding = System.Text.Encoding.Default
            Response.ContentType = "application/vnd.ms-excel"
            Response.AddHeader("Content-Type", "application/vnd.ms-excel")

            Response.AddHeader("Content-Disposition", "attachment;filename=data.xls")

        End If

    End Sub
#End Region


    ''' <summary>
    ''' Permitirá crear los botones y checkbox de seleccion de las recoordinaciones.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CrearControlesDeImpresionYSeleccion()
        Dim MuestraTextoIconos As Boolean
        ' Each button below is shown and wired only when its option is visible; otherwise its cell
        ' is hidden and emptied. The read-mark, follow-mark and select-all buttons also need
        ' ConCheckboxSeleccion, because they act on checked rows.
        MuestraTextoIconos = cCom.Habilitado("CONFIG_MOSTRAR_TEXTO_ICONOS")

        ' ImpresionXActividad
        If cCom.EsVisible("LISTAACTIVIDADES_IMPRESIONXACTIVIDAD") Then
            TDTabButtonPrintSelDocs.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonPrintSelDocs, cCom.GetWord("¬Impresión detallada", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                        & "#" & TabButtonPrintSelDocs.ID & " { background:url('" _
                                        & cAppIco.UrlIcoXNombre("print_preview.gif", cCom) _
                                        & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonPrintSelDocs.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("print_preview_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            ' Handlers are attached during Page_Load, which runs before postback events are
            ' raised, so the click from the previous render is still delivered here.
            AddHandler TabButtonPrintSelDocs.Click, AddressOf Me.ImageButtonImprimirDocs_Click
            TabButtonPrintSelDocs.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonPrintSelDocs.Style("display") = "none"
            TDTabButtonPrintSelDocs.Controls.Clear()
        End If

        ' ImprimirLista
        If cCom.EsVisible("LISTAACTIVIDADES_IMPRESIONLISTA") Then
            TDTabButtonPrintSel.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonPrintSel, cCom.GetWord("¬Imprimir lista", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                     & "#" & TabButtonPrintSel.ID & " { background:url('" _
                                     & cAppIco.UrlIcoXNombre("Print.gif", cCom) _
                                     & "') no-repeat scroll center center; } "


            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonPrintSel.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("Print_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            AddHandler TabButtonPrintSel.Click, AddressOf Me.ImageButtonImprimir_Click
            TabButtonPrintSel.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonPrintSel.Style("display") = "none"
            TDTabButtonPrintSel.Controls.Clear()
        End If

        ' Export runs through ImageButton2Excel_Click and pImprimirSeleccionados(True), which
        ' needs at least one checked row.
        If cCom.EsVisible("LISTAACTIVIDADES_IMPRESION2EXCEL") Then
            TDTabButtonPrintExcel.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonPrintExcel, cCom.GetWord("¬Exportar a Excel", Nothing), cUtilMisc.TooltipPosition.Bottom, "")

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonPrintExcel.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("excel.gif", cCom) _
                                    & "') no-repeat scroll center center; } "


            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonPrintExcel.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("excel_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            AddHandler TabButtonPrintExcel.Click, AddressOf Me.ImageButton2Excel_Click
            TabButtonPrintExcel.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonPrintExcel.Style("display") = "none"
            TDTabButtonPrintExcel.Controls.Clear()
        End If


        ' MarcarComoLeidos/NoLeidos      
        If cCom.EsVisible("LISTAACTIVIDADES_MARCARCOMOLEIDO") And ConCheckboxSeleccion Then
            TDTabButtonMarcarComoLeidos.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonMarcarComoLeidos, cCom.GetWord("¬Marcar como leido", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonMarcarComoLeidos.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("visto.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonMarcarComoLeidos.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("visto_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            ' After the update, the handler calls Refrescar so the list is queried again.
            AddHandler TabButtonMarcarComoLeidos.Click, AddressOf Me.ImageButton2MarcarComoLeido_Click
            TabButtonMarcarComoLeidos.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonMarcarComoLeidos.Style("display") = "none"
            TDTabButtonMarcarComoLeidos.Controls.Clear()
        End If
        If cCom.EsVisible("LISTAACTIVIDADES_MARCARCOMONOLEIDO") And ConCheckboxSeleccion Then
            TDTabButtonMarcarComoNoLeidos.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonMarcarComoNoLeidos, cCom.GetWord("¬Marcar como no leido", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonMarcarComoNoLeidos.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("novisto.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonMarcarComoNoLeidos.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("novisto_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            AddHandler TabButtonMarcarComoNoLeidos.Click, AddressOf Me.ImageButton2MarcarComoNoLeido_Click
            TabButtonMarcarComoNoLeidos.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonMarcarComoNoLeidos.Style("display") = "none"
            TDTabButtonMarcarComoNoLeidos.Controls.Clear()
        End If

        ' MARCAR/DESMARCAR SEGUIMIENTO      
        If cCom.EsVisible("LISTAACTIVIDADES_MARCASEGUIMIENTO") And ConCheckboxSeleccion Then
            TDTabButtonMarcarSeguimiento.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonMarcarSeguimiento, cCom.GetWord("¬Añadir marca de seguimiento", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonMarcarSeguimiento.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("desmarcarseguimiento.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonMarcarSeguimiento.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("desmarcarseguimiento_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            AddHandler TabButtonMarcarSeguimiento.Click, AddressOf Me.ImageButton2Marcarseguimiento_Click
            TabButtonMarcarSeguimiento.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonMarcarSeguimiento.Style("display") = "none"
            TDTabButtonMarcarSeguimiento.Controls.Clear()
        End If
        If cCom.EsVisible("LISTAACTIVIDADES_DESMARCASEGUIMIENTO") And ConCheckboxSeleccion Then
            TDTabButtonDesmarcarSeguimiento.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonDesMarcarSeguimiento, cCom.GetWord("¬Quitar marca de seguimiento", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonDesMarcarSeguimiento.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("marcarseguimiento.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonDesMarcarSeguimiento.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("marcarseguimiento_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "

            AddHandler TabButtonDesMarcarSeguimiento.Click, AddressOf Me.ImageButton2Desmarcarseguimiento_Click
            TabButtonDesMarcarSeguimiento.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonDesmarcarSeguimiento.Style("display") = "none"
            TDTabButtonDesmarcarSeguimiento.Controls.Clear()
        End If

        If ConCheckboxSeleccion Then
            TDTabButtonSelAll.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonSelAll, cCom.GetWord("¬Seleccionar todos", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonSelAll.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("checkAll.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                 & "#" & TabButtonSelAll.ID & ":hover { background:url('" _
                                 & cAppIco.UrlIcoXNombre("checkAll_hover.gif", cCom) _
                                 & "') no-repeat scroll center center; } "
            ' Select-all and clear-all run only in the browser: ModificaSeleccion is followed by
            ' return false, so no postback happens.
            TabButtonSelAll.OnClientClick = "javascript:ModificaSeleccion(true); return false;"
            TabButtonSelAll.CssClass = " btn btn-plan navbar-btn "


            TDTabButtonUSelAll.Style("display") = "inline"
            faux_set_tooltip(Me, TabButtonUSelAll, cCom.GetWord("¬Deseleccionar todos", Nothing), cUtilMisc.TooltipPosition.Bottom, "")
            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                    & "#" & TabButtonUSelAll.ID & " { background:url('" _
                                    & cAppIco.UrlIcoXNombre("uncheckAll.gif", cCom) _
                                    & "') no-repeat scroll center center; } "

            DynamicStyles.innerhtml = DynamicStyles.innerhtml _
                                   & "#" & TabButtonUSelAll.ID & ":hover { background:url('" _
                                   & cAppIco.UrlIcoXNombre("uncheckAll_hover.gif", cCom) _
                                   & "') no-repeat scroll center center; } "

            TabButtonUSelAll.OnClientClick = "javascript:ModificaSeleccion(false); return false;"
            TabButtonUSelAll.CssClass = " btn btn-plan navbar-btn "
        Else
            TDTabButtonSelAll.Style("display") = "none"
            TDTabButtonSelAll.Controls.Clear()
            TDTabButtonUSelAll.Style("display") = "none"
            TDTabButtonUSelAll.Controls.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the row counter and paging links after each table render. It is skipped in print
    ''' mode, when paging is not enabled, or when no table exists, and the span is emptied before
    ''' those checks.
    ''' </summary>
    Protected Sub CargarMenuDePaginacion()
        Try
            Me.WFListaActividades_SpanPaginacion.Controls.Clear()

            If pModofuncionamiento = cAuxListaActividades.eModoFuncionamiento.OrigenImpresionPre Then Exit Sub

            If Not cCom.Habilitado("LISTAACTIVIDADES_PAGINAR_RESULTADOS") Then Exit Sub

            If pAux.m_TablaListaActividades Is Nothing Then Exit Sub


            ' The counter first shows "N Filas"; it becomes "N Filas de Total" only when the
            ' paginator produced links.
            Me.WFListaActividades_LabelContador.Text = pAux.m_TablaListaActividades.NumeroResultados & " " & cCom.GetWord("¬Filas", Nothing)


            Dim MenuDePaginacion As New CMenuDePaginacionPrimervistazo(cCom, "LISTAACTIVIDADES_")

            ' Page 0 is passed when paging is switched off locally, matching
            ' ImageButton2_IrAUnaPagina, where 0 toggles the whole-list view.
            Dim NumPagActual As Integer = pAux.m_TablaListaActividades.PaginaActual
            If pAux.m_TablaListaActividades.PaginacionDeshabilitadaLocalmente Then
                NumPagActual = 0
            End If

            MenuDePaginacion.ConstruirMenuDePaginacion(pAux.m_TablaListaActividades.Sel, NumPagActual, True, Me)
            ' Paging clicks come back to ImageButton2_IrAUnaPagina with the chosen page number.
            MenuDePaginacion.MetodoParaIrAUnaPagina = AddressOf ImageButton2_IrAUnaPagina


            If MenuDePaginacion.ListaPaginador.Controls.Count > 0 Then
                Me.WFListaActividades_SpanPaginacion.Controls.Add(MenuDePaginacion.ListaPaginador)

                Me.WFListaActividades_LabelContador.Text = pAux.m_TablaListaActividades.NumeroResultados & " " & cCom.GetWord("¬Filas de", Nothing) & " " & pAux.m_TablaListaActividades.TotalRegistros.ToString
            End If

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "CargarMenuDePaginacion", Me, "MyBody")
        End Try

    End Sub

#Region "Manejadores de Eventos Generales"
    ''' <summary>
    ''' Cuando hacemos click sobre el texto de las columnas que lanzan ordernar la columna.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub LinkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The ID of the clicked header link is the column ID that Reordenar sorts by.
            Dim aControl As LinkButton = CType(sender, LinkButton)
            Reordenar(aControl.ID)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "LinkButton_Click", Me, MyBody.ID)
        End Try

    End Sub
    Protected Sub ImageButtonRefrescar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButtonRefrescar.Click
        Try
            Refrescar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonRefrescar_Click", Me, MyBody.ID)
        End Try

    End Sub

    Protected Sub ImageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Recovers the button key from the control ID, so "ImageButtonEnvios" gives "Envios".
            ' The flag is flipped and the matching SQL condition is added under the same key or
            ' removed. Refrescar then redirects so Carga queries again with the new filter suffix.
            ' Unknown keys skip the toggle but still refresh.
            Dim aControl As LinkButton = CType(sender, LinkButton)
            Dim aBtnNm As String = aControl.ID.Replace("ImageButton", "")

            If pAux.m_BotonesFiltro.Contains(aBtnNm) Then

                Dim aBtn As cBotonFiltro = DirectCast(pAux.m_BotonesFiltro(aBtnNm), cBotonFiltro)
                aBtn.Filtrado = Not aBtn.Filtrado

                If aBtn.Filtrado Then
                    aControl.CssClass += " active "
                    'Y tenemos que añadir la condicion.

                    If Not pAux.pCondicionesDeFiltrado.Contains(aBtn.Nombre) Then
                        ' Keyed by Nombre so the same button can later remove exactly its own
                        ' condition.
                        pAux.pCondicionesDeFiltrado.Add(aBtn.SqlFiltro, aBtn.Nombre)
                    End If

                Else
                    aControl.CssClass = aControl.CssClass.Replace("active", String.Empty).Replace("  ", String.Empty)
                    'Y tenemos que quitar Condicion.
                    If pAux.pCondicionesDeFiltrado.Contains(aBtn.Nombre) Then
                        pAux.pCondicionesDeFiltrado.Remove(aBtn.Nombre)
                    End If
                End If
            End If

            ' Refrescamos el control.
            ' Ahora filtramos por lo que había en la propiedad.
            Refrescar()

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Usado para recuperar el botón del proceso, y descomponiendo el Id, abrir el proceso clickado.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ImageButton_AbrirEnNuevaVentana(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try

            Dim aControl As WebControls.WebControl = CType(sender, WebControls.WebControl)
            ' The row ID is the control ID without the BTNOPENNEWWINDOW_ prefix.
            Dim Id As String = aControl.ID.Replace("BTNOPENNEWWINDOW_", "")
            AbrirProcesoEnNuevaVentana(Id)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton_AbrirEnNuevaVentana", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub AbrirProcesoEnNuevaVentana(ByVal Id As String)


    End Sub


    Protected Sub ButtonMarca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMarca.Click
        Try
            ' The row ID and current state come from hidden fields. Option "1" sends 0 and
            ' anything else sends 1, which inverts the mark. A non-numeric ID makes CLng throw,
            ' and the exception is logged. The table is then inserted again.
            Dim aId As String = HiddenFieldId.Value
            Dim aOpcion As String = HiddenFieldOpcion.Value

            'dictamina si va en positivo o negativo
            cCom.CambiarMarcaEnPGS(CLng(aId), IIf(aOpcion = "1", 0, 1))

            'refresca la pantalla para mantener la coherencia entre la botonera y la lista.
            pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonMarca_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ButtonVisto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonVisto.Click
        Try
            ' Same inversion as ButtonMarca_Click, but applied to the seen flag through
            ' CambiarVistoEnPGS.
            Dim aId As String = HiddenFieldId.Value
            Dim aOpcion As String = HiddenFieldOpcion.Value

            'dictamina si va en positivo o negativo
            cCom.CambiarVistoEnPGS(CLng(aId), IIf(aOpcion = "1", 0, 1))

            ''refresca la pantalla para mantener la coherencia entre la botonera y la lista.
            pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonVisto_Click", Me, MyBody.ID)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Replaces the condition stored under aIdentif. Any old one is removed first, and an empty new
    ''' condition leaves the key absent. Carga picks up the result on its next call.
    ''' </summary>
    Private Sub pAuxAniadirCondicionDeFiltrado(ByVal aIdentif As String, ByVal aSQLCond As String)
        If pAux.pCondicionesDeFiltrado.Contains(aIdentif) Then
            pAux.pCondicionesDeFiltrado.Remove(aIdentif)
        End If

        If IsNotNull(aSQLCond) Then
            pAux.pCondicionesDeFiltrado.Add(aSQLCond, aIdentif)
        End If
    End Sub



#Region "Botones Petición Impresión Lista Procesos o Potencial Excel"

    ''' <summary>
    '''De NO darse la condicion: Que todas las columnas se encuentren cargadas, replantear la sql de busqueda.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ImageButtonImprimir_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            pImprimirSeleccionados(False)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonImprimir_Click", Me, MyBody.ID)
        End Try

    End Sub

    Protected Sub ImageButton2Excel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try

            pImprimirSeleccionados(True)

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2Excel_Click", Me, MyBody.ID)
        End Try

    End Sub

    Protected Sub ImageButton2MarcarComoLeido_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try

            ' The refresh after the update reloads the list, so the read state shown matches the
            ' stored one.
            pMarcarSeleccionadosComoLeidos(True)
            '----
            Refrescar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2MarcarComoLeido_Click", Me, MyBody.ID)
        End Try

    End Sub

    Protected Sub ImageButton2MarcarComoNoLeido_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            pMarcarSeleccionadosComoLeidos(False)
            '-----
            'Lanzamos un refresco de todas las actividades (así no nos queda una Visto en el BDD y un "no visto" en la lista.
            Refrescar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2MarcarComoNoLeido_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ImageButton2Marcarseguimiento_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            ' The refresh after the change reloads the list, so the follow marks shown match the
            ' stored ones.
            pMarcarSeguimiento(True)
            Refrescar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2MarcarComoLeido_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ImageButton2Desmarcarseguimiento_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            pMarcarSeguimiento(False)
            Refrescar()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2MarcarComoNoLeido_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a comma list from the IDs of checked row boxes, taking each ID after the
    ''' CHKSELECTEDROW_ prefix. Rows 12 and 40 give ",12,40", and dropping the first character
    ''' yields "12,40". Nothing checked gives an empty string. Box IDs come from the table's
    ''' ChecksBoxes, and missing controls are skipped.
    ''' </summary>
    Private Function pGetListaIdsAsString() As String
        Dim aListadoDeActividades As String = String.Empty

        Dim aChk As HtmlControls.HtmlInputCheckBox
        For Each aIdControl As String In (pAux.m_TablaListaActividades.ChecksBoxes)
            aChk = Nothing
            Try
                aChk = DirectCast(FindControl(aIdControl), HtmlControls.HtmlInputCheckBox)

            Catch
            End Try

            If Not aChk Is Nothing Then
                aListadoDeActividades = aListadoDeActividades & IIf(aChk.Checked, "," & aChk.ID.Replace("CHKSELECTEDROW_", ""), "")
            End If
        Next


        ' Borramos la primera coma.
        If IsNotNull(aListadoDeActividades) Then
            aListadoDeActividades = aListadoDeActividades.Substring(1, aListadoDeActividades.Length - 1)
        End If
        pGetListaIdsAsString = aListadoDeActividades
    End Function

    ''' <summary>
    ''' Same scan as pGetListaIdsAsString, but it returns a Collection keyed by ID, so each ID
    ''' appears only once.
    ''' </summary>
    Private Function pGetListaIdsAsCollection() As Collection
        Dim res As New Collection

        Dim aI As String = String.Empty
        Dim aChk As HtmlControls.HtmlInputCheckBox
        For Each aIdControl As String In (pAux.m_TablaListaActividades.ChecksBoxes)
            aChk = Nothing
            Try
                aChk = DirectCast(FindControl(aIdControl), HtmlControls.HtmlInputCheckBox)

            Catch
            End Try
            If Not aChk Is Nothing Then
                If aChk.Checked Then
                    aI = aChk.ID.Replace("CHKSELECTEDROW_", String.Empty)
                    If Not res.Contains(aI) Then
                        res.Add(aI, aI)
                    End If
                End If
            End If
        Next

        pGetListaIdsAsCollection = res
    End Function

    ''' <summary>
    ''' Shows an alert when nothing is checked. Otherwise it copies the current node with SqlCond
    ''' narrowed to the checked IDs and stores the copy in session. It then either redirects to the
    ''' XLS page or opens this page in PrintPre mode in a new window. Returns that URL, or an empty
    ''' string on the alert path.
    ''' </summary>
    Private Function pImprimirSeleccionados(ToExcel As Boolean) As String
        Dim url As String = String.Empty
        Dim aStrListadoDeActividades As String = pGetListaIdsAsString()

        If IsNull(aStrListadoDeActividades) Then
            Dim StrMsg As String = cCom.GetWord(IIf(ToExcel, "¬No Hay elementos seleccionados para Exportar a Excel", "¬No Hay elementos seleccionados para imprimir"), Nothing)
            sMensajeAlert(StrMsg, String.Empty, cApunteGen.eTiposDeAlert.Alerta, Me.Page, "MyBody")
        Else
            ' Vamos a crearle una condición de busqueda al nodo. 
            ' Recordar que pNodeElement solo es utilizado en el "PostBack"


            Dim aSqlCond As String = pAux.m_TablaListaActividades.SqlWhere & " AND Vw_Tarea_Trabajo_Corta.ID in ( " & aStrListadoDeActividades & ")"
            ' Example: a SqlWhere W with rows 12 and 40 checked gives "W AND
            ' Vw_Tarea_Trabajo_Corta.ID in ( 12,40)".
            Dim NodeTagDeListaDeActividades As _Apunte.cPrimerVistazoAtributo
            NodeTagDeListaDeActividades = New _Apunte.cPrimerVistazoAtributo(pAux.pNodeElement)
            NodeTagDeListaDeActividades.SqlCond = aSqlCond
            ' The list title becomes the node name and, for Excel, the base of the file name.
            NodeTagDeListaDeActividades.Nombre = LabelTitulo.Text

            LabelTitulo.Style("display") = "inline"

            ' The PrintPre branch of Page_Load reads this key through its NodeTag parameter and
            ' removes it after use.
            Session("WFListaActividades_Print") = NodeTagDeListaDeActividades

            If ToExcel Then
                Dim Titulofile As String = cUtilCadena.NormalizarCadenaParaNombreDeFichero_ElminandoacentosYSimilares(LabelTitulo.Text.Trim, True)
                ' Falls back to "datos" when the title normalizes to an empty name.
                If cUtilCadena.IsNull(Titulofile) Then Titulofile = "datos"

                url = String.Concat("./xls/WFListaActividadesXLS.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print&name=", Titulofile)

                Response.Redirect(url)

            Else
                url = "./WFListaActividades.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print"
                AbrirVentana_ConCredencial(cCom, Me, url, "", IIf(ToExcel, "", "toolbar=0,menubar=0,resizable=1,scrollbars=1,fullscreen=0,location=0,directories=0,status=1,width=1000,height=800"))
            End If

        End If

        pImprimirSeleccionados = url

    End Function


    ''' <summary>
    ''' Stores the export URL returned by pImprimirSeleccionados in pUrlExportarAExcel.
    ''' </summary>
    Private Sub pAuxExportarAExcel()
        pUrlExportarAExcel = pImprimirSeleccionados(True)
    End Sub

    Protected Sub pMarcarSeguimiento(Marcar As Boolean)
        Try

            Dim Ids As String = pGetListaIdsAsString()
            ' Nothing is sent when no row is checked.
            If IsNull(Ids) Then Exit Sub

            _Apunte.cAgendaTrabajo.MarcarSeguimientoMasivo(cCom, Marcar, pGetListaIdsAsString())

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "pMarcarSeguimiento", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub pMarcarSeleccionadosComoLeidos(Visto As Boolean)
        Try

            Dim aListadoDeActividades As String = pGetListaIdsAsString()
            ' Nothing is sent when no row is checked; the ID list is built again for the call
            ' below.
            If IsNull(aListadoDeActividades) Then Exit Sub

            _Apunte.cAgendaTrabajo.MarcarComoVistos(cCom, Visto, pGetListaIdsAsString())


            'Si estamos trabajando con el primer vistazo, varaiamos tambien la lista de "novistos"
            If cCom.Habilitado("PRIMERVISTAZO_AVISO_NUEVO_SINLEER") Then
                ' When the unread-alert option is enabled, the session list of unread IDs is kept
                ' in step. Marking 12 and 40 as read removes them, and marking them unread adds
                ' any that are missing. When the session list is absent, no IDs are changed.
                Dim aLista As Collection = DirectCast(Session("PRIMERVISTAZO_AVISO_NUEVO_SINLEER"), Collection)
                Dim aActVistas As Collection = pGetListaIdsAsCollection()
                If Not aLista Is Nothing And Not aActVistas Is Nothing Then
                    Dim aActId As String
                    For Each aActId In aActVistas
                        'si marco como visto y estaba en la colección la sacamos de ella
                        'si marco como no visto y NO estaba en la colección la añadimos
                        If Visto Then
                            If aLista.Contains(aActId) Then aLista.Remove(aActId)
                        Else
                            If Not aLista.Contains(aActId) Then aLista.Add(aActId, aActId)
                        End If
                    Next
                End If
                Session("PRIMERVISTAZO_AVISO_NUEVO_SINLEER") = aLista
            End If

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "pMarcarSeleccionadosComoLeidos", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Opens WFProcesoPrint with the checked IDs as the id parameter, for example
    ''' "?id=12,40&amp;print=1", or shows an alert when none are checked.
    ''' </summary>
    Protected Sub ImageButtonImprimirDocs_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            Dim aListadoDeActividades As String = pGetListaIdsAsString()

            If aListadoDeActividades = "" Then
                sMensajeAlert(cCom.GetWord("¬No Hay elementos seleccionados para imprimir", Nothing), String.Empty, cApunteGen.eTiposDeAlert.Alerta, Me.Page, "MyBody")
            Else
                Dim url As String = "./WFProcesoPrint.aspx?id=" & aListadoDeActividades & "&print=1"
                AbrirVentana_ConCredencial(cCom, Me, url, "", "toolbar=0,menubar=0,resizable=1,scrollbars=1,fullscreen=0,location=0,directories=0,status=1,width=1000,height=800")

            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonImprimirDocs_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' P = 0 switches the whole-list view on or off; any other P leaves that view and goes to page
    ''' P. The table and paging menu are then redrawn so the current page shows as selected.
    ''' </summary>
    Protected Sub ImageButton2_IrAUnaPagina(ByVal P As Integer)
        Try

            If P = 0 Then
                'Marcamos la paginacion como deshabilitada, o la reponemos.
                pAux.m_TablaListaActividades.PaginacionDeshabilitadaLocalmente = Not pAux.m_TablaListaActividades.PaginacionDeshabilitadaLocalmente
            Else
                'Saliendo en cualquier caso de la ver entera la lista
                pAux.m_TablaListaActividades.PaginacionDeshabilitadaLocalmente = False
                pAux.m_TablaListaActividades.PaginaActual = P
            End If
            'Vaciamos la lista y la rehacemos
            DivListaActividades.Controls.Clear()
            pAux.m_TablaListaActividades.InsertarTabla(DivListaActividades, ConCheckboxSeleccion, False)

            'Terminamos rehaciendo el menu de la paginación (para poder seleccionar la página ACTUAL)
            CargarMenuDePaginacion()
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButton2_IrAUnaPagina", Me, MyBody.ID)
        End Try
    End Sub

#End Region

End Class
