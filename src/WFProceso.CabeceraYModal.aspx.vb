' Builds the header and modal-layer parts of the WFProceso page: the "add next activity" button
' with its dialog form, the "open in new window" button, the tab bar and tree layout, and the
' overlay that shows one control as a modal. CargarCabeceraInfo paints the header bar, prunes the
' session lists of open processes down to the current agenda, and hands FormularioParaLanzadores
' to the bar for its modal elements. Page_SaveStateComplete runs after view state is saved. It
' reads a stack of control IDs from Hidden_IndicativoModal and moves the first control it finds
' into DivCapaModal through ExpandirControlModal, or resets every layer through
' ContraerControlModal. Because these changes come after view state is saved, they reach the
' rendered HTML but not the saved state.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports _Apunte
Imports _Comunes

Partial Class WFProceso
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The button goes in the section chosen by Acciones_Donde_XXX_TePongo, with Acciones passed as
    ''' the default. Workflow uses the image button base. Any other section gets a lateral button
    ''' added to pContenedorAccionesProcesoLateral. A False or Nothing result from either builder
    ''' aborts the method, so the modal form is then never built.
    ''' </summary>
    Public Sub ConstruirBotonAniadirSiguiente(ByVal B As cCatalogProcesoBoton)
        If Not cCom.EsVisible("AGENDA_ANIADIRPROXIMA") Then Exit Sub

        Dim DIVNuevaActividad As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim ImageButtonAniadirSiguiente As New System.Web.UI.HtmlControls.HtmlInputButton

        B.Tooltip = cCom.GetWord("¬Añadir próxima")
        Select Case Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not Me.ConstruirBotonBase(B, DIVNuevaActividad, ImageButtonAniadirSiguiente, "addsiguiente", "cabecera_boton_addsiguiente.png", "cabecera_boton_addsiguiente_hover.png") Then Exit Sub
            Case Else

                Dim ImageButton As HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, DIVNuevaActividad, ImageButtonAniadirSiguiente, "addsiguiente")
                If ImageButton Is Nothing Then Exit Sub
                Me.pContenedorAccionesProcesoLateral.Controls.Add(ImageButton)

        End Select

        ' In the same window, the outer span's onclick gets an unsaved-changes confirmation built
        ' from INFO_Tocado, the warning text and the inner button's ID. A page opened in its own
        ' window skips this step.
        If Not Me.pAbiertoEnNuevaVentana Then

            Dim msg As String = cCom.GetWord("¬Si cierra sin grabar los cambios se perderán")

            DIVNuevaActividad.Attributes("onclick") = cUtilMisc.ConfirmarCambiosAntesDeEjecutarXId(cCom, "INFO_Tocado", msg, , B.MsjconfirmType, ImageButtonAniadirSiguiente.ID)
        End If
        ' The inner button only opens the Bootstrap modal on the client. Nothing posts back until
        ' Accept is pressed.
        ImageButtonAniadirSiguiente.Attributes("onclick") = "$('#MdlActMdContentNewA').css('display','block'); $('#MdlActMdNewA').modal();"

        MdlActMdNewA_Tit.InnerText = cCom.GetWord("¬Añadir nueva actividad")

        ' The body is emptied first, so running this method again rebuilds the form instead of
        ' appending a second copy.
        MdlActMdNewA_Body.Controls.Clear()
        ' The default date is the next working day, keeping the database time of day. Friday plus
        ' one gives Saturday, plus two gives Monday. Saturday plus one gives Sunday, plus one
        ' gives Monday. The weekend check uses system time, before the conversion to the user's
        ' time zone.
        Dim FechaSiguiente As Date = Me.cCom.BaseDatos.Now.AddDays(1)
        If FechaSiguiente.DayOfWeek = DayOfWeek.Sunday Then
            FechaSiguiente = FechaSiguiente.AddDays(1)
        ElseIf FechaSiguiente.DayOfWeek = DayOfWeek.Saturday Then
            FechaSiguiente = FechaSiguiente.AddDays(2)
        End If
        Dim cCIBFFFechaSiguiente As cALVAVEXFechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(New cALVAVEXFecha(FechaSiguiente), Me.cCom)
        'Crear control tiempo estimado
        Dim DivLine2 As New HtmlGenericControl("div")
        DivLine2.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12 row"
        MdlActMdNewA_Body.Controls.Add(DivLine2)


        'fecha proxima
        Dim DivFChProx As New HtmlGenericControl("div")
        DivFChProx.Attributes("class") = "col-lg-3 col-md-4 col-sm-12 col-xs-12 "

        Dim DivFChProxTit As New HtmlGenericControl("div")
        DivFChProxTit.InnerText = cCom.GetWord("¬Fecha de la próxima actividad")

        Dim TextFecha As New HtmlInputText
        TextFecha.ID = "TextFechaProximaNA"
        TextFecha.Attributes("class") = " grupofecha form-control PWTextBox  PWTextBoxObligatorio "
        TextFecha.Style("width") = "90px"

        ' The date box and the hour control both take their text from the converted value,
        ' formatted with the user's date and hour formats.
        TextFecha.Value = cCIBFFFechaSiguiente.ToString(cCom.FormatoFecha)
        DivFChProx.Controls.Add(DivFChProxTit)
        DivFChProx.Controls.Add(TextFecha)
        DivLine2.Controls.Add(DivFChProx)

        cUtilMisc.Util_CrearTimeControl(DivFChProx, "THoraHMNA", cCIBFFFechaSiguiente.ToString(cCom.FormatoHora), Me, cCom)

        ' The scripts are added to the modal body after the fields they target, so the IDs
        ' TextFechaProximaNA and THoraHMNA exist when they run.
        MdlActMdNewA_Body.Controls.Add(cUtilMisc.fAux_Script(cUtilMisc.Script_Para_ActivarDatepicker(cCom, TextFecha.ID)))
        cUtilMisc.faux_AddMaskLibrary(Me)
        MdlActMdNewA_Body.Controls.Add(cUtilMisc.fAux_Script(" $('#THoraHMNA').mask('00:00');"))

        'duración

        Dim DivIniDurEst As New HtmlGenericControl("div")
        DivIniDurEst.Attributes("class") = "col-lg-2 col-md-3 col-sm-12 col-xs-12"

        Dim LabelDuracion As New HtmlGenericControl("div")
        LabelDuracion.InnerText = cCom.GetWord("¬Duración")
        DivIniDurEst.Controls.Add(LabelDuracion)


        ' The default duration comes from the predefined minutes for the current agenda type.
        ' TimeSpan carries the minutes over into hours, so 90 becomes 01:30. The hh format shows
        ' only the hours part, so 1500 minutes (one day and one hour) shows as 01:00.
        Dim D As TimeSpan = New TimeSpan(0, cCom.CatalogAgenda.MinutosPredefinidosXtipo(Me.Agenda.Tipo), 0)
        cUtilMisc.Util_CrearTimeControl(DivIniDurEst, "TDurEstimadaHMNA", D.ToString("hh\:mm"), Me, cCom)
        DivLine2.Controls.Add(DivIniDurEst)


        'Crear tipo actividad

        Dim DivLine1 As New HtmlGenericControl("div")
        DivLine1.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12"
        MdlActMdNewA_Body.Controls.Add(DivLine1)

        Dim LabelSelectTipoActividad As New HtmlGenericControl("div")
        LabelSelectTipoActividad.InnerText = cCom.GetWord("¬Tipo actividad")
        Dim SelectTipoActividad As New HtmlSelect
        SelectTipoActividad.ID = "SelectTipoActividadNA"
        SelectTipoActividad.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "

        DivLine1.Controls.Add(LabelSelectTipoActividad)
        DivLine1.Controls.Add(SelectTipoActividad)

        'Crear tipo proceso

        DivLine1 = New HtmlGenericControl("div")
        DivLine1.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12"
        MdlActMdNewA_Body.Controls.Add(DivLine1)

        LabelSelectTipoActividad = New HtmlGenericControl("div")
        LabelSelectTipoActividad.InnerText = cCom.GetWord("¬Tipo proceso")
        Dim SelectTipoProceso As New HtmlSelect
        SelectTipoProceso.ID = "SelectTipoProcesoNA"
        SelectTipoProceso.Attributes("class") = " form-control PWTextBox "
        SelectTipoProceso.Disabled = True

        ' The option lists are filled only on the first request. The onchange script and the
        ' layout are set on every build.
        If Not IsPostBack Then

            SelectTipoActividad.Controls.Clear()

            ' The placeholder has value -1, which the onchange script also restores in the process
            ' select.
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬--- Selecciona un tipo de actividad ---"), -1))
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Actividad"), eCatalogAgenda.Agenda))
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Envio"), eCatalogAgenda.Envio))
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Reunion"), eCatalogAgenda.Reunion))
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Llamada"), eCatalogAgenda.Llamada))
            SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Visita"), eCatalogAgenda.Visita))

            'lista de Procesos disponibles para crear avisos o procesos desde el principio
            Dim ListaProcesos As Collection = cProceso.ListaProcesos(Me.cCom)


            ' The "Proceso" option and the process list are offered only when at least
            ' one process exists.
            If ListaProcesos.Count > 0 Then
                SelectTipoProceso.Controls.Clear()
                SelectTipoActividad.Items.Add(New WebControls.ListItem(cCom.GetWord("¬Proceso"), eCatalogAgenda.Proceso))
                SelectTipoProceso.Items.Add(New WebControls.ListItem(cCom.GetWord("¬--- Selecciona un tipo de proceso ---"), -1))
                ' Each process name goes through GetWord for translation, and its Id becomes the
                ' option value.
                For Each Cuado As cProceso.cProcesoNano In ListaProcesos
                    SelectTipoProceso.Items.Add(New WebControls.ListItem(cCom.GetWord(Cuado.Nombre), Cuado.Id))
                Next
            End If

            ' The current agenda type is preselected. The process select is preset only when the
            ' page is showing a process.
            SelectTipoActividad.Value = Me.Agenda.Tipo
            If Me.EsProceso Then SelectTipoProceso.Value = Me.Proceso.CatalogProcesoId

        End If
        ' The process select starts disabled. On the client, choosing the type whose value is 5
        ' enables it. Any other choice disables it again and resets it to -1.
        SelectTipoActividad.Attributes("onchange") = "if(this.value==5){$('#SelectTipoProcesoNA').prop('disabled',false);} else {$('#SelectTipoProcesoNA').prop('disabled',true).val('-1');} "

        ' The label variable is reused here and now holds the "Tipo proceso" text created above.
        DivLine1.Controls.Add(LabelSelectTipoActividad)
        DivLine1.Controls.Add(SelectTipoProceso)


        'Crear asunto 
        DivLine1 = New HtmlGenericControl("div")
        DivLine1.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12"
        MdlActMdNewA_Body.Controls.Add(DivLine1)

        Dim LabelAsunto As New HtmlGenericControl("div")
        LabelAsunto.InnerText = cCom.GetWord("¬Asunto")

        Dim TextAsunto As New HtmlInputText
        TextAsunto.ID = "TextAsuntoNA"
        TextAsunto.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "
        TextAsunto.MaxLength = 200
        ' The subject defaults to the current subject with a ">> " prefix, so the new activity
        ' reads as a follow-up.
        TextAsunto.Value = ">> " & Me.Agenda.Asunto

        DivLine1.Controls.Add(LabelAsunto)
        DivLine1.Controls.Add(TextAsunto)

        'Crear check incluir participantes
        DivLine1 = New HtmlGenericControl("div")
        DivLine1.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12"
        MdlActMdNewA_Body.Controls.Add(DivLine1)

        Dim SpanParti As New HtmlGenericControl("span")
        SpanParti.InnerText = cCom.GetWord("¬Incluir a todos los participantes")
        Dim CheckboxcopiarParticipantes As New HtmlInputCheckBox
        CheckboxcopiarParticipantes.ID = "CheckboxcopiarParticipantesNA"
        ' Copying participants is on by default.
        CheckboxcopiarParticipantes.Checked = True
        CheckboxcopiarParticipantes.Style("margin") = "10px 10px 10px 0px"
        DivLine1.Controls.Add(CheckboxcopiarParticipantes)
        DivLine1.Controls.Add(SpanParti)

        'Crear Cancelar/Aceptar
        DivLine1 = New HtmlGenericControl("div")
        DivLine1.Attributes("class") = "col-lg-12 col-md-12 col-sm-12 col-xs-12"
        MdlActMdNewA_Body.Controls.Add(DivLine1)

        Dim DivCanceOK As New HtmlControls.HtmlGenericControl("span")
        DivCanceOK.Attributes("class") = " btn btn-default PWButton "
        DivCanceOK.Style("float") = "right"
        DivCanceOK.Style("margin") = "10px"

        ' Accept passes the session name, escaped as a JavaScript string, and the new-window flag
        ' as a literal true or false to NuevaActividadSiguiente.
        DivCanceOK.Attributes("onclick") = "NuevaActividadSiguiente(" & cUtilCadena.Str2JavascriptParametro(Me.pAux.vSesionName) & "," & IIf(Me.pAbiertoEnNuevaVentana, "true", "false") & ");"
        DivCanceOK.InnerText = cCom.GetWord("¬Aceptar")

        Dim DivCancel As New HtmlControls.HtmlGenericControl("span")
        DivCancel.Attributes("class") = " btn btn-default PWButton "
        DivCancel.Attributes("class") = " btn btn-default PWButton "
        DivCancel.Style("float") = "right"
        DivCancel.Style("margin") = "10px"

        DivCancel.Attributes("onclick") = "$('#MdlActMdNewA').modal('hide');"
        DivCancel.InnerText = cCom.GetWord("¬Cancelar")

        ' Both buttons float right, so Cancel, added first, sits on the far right and Accept sits
        ' to its left.
        DivLine1.Controls.Add(DivCancel)
        DivLine1.Controls.Add(DivCanceOK)

    End Sub

    ''' <summary>
    ''' Nothing is built when the page is already in its own window or the option is hidden. The
    ''' default section here is Workflow.
    ''' </summary>
    Public Sub ConstruirBotonAbrirEnNuevaVentana(ByVal B As cCatalogProcesoBoton)
        If Me.pAbiertoEnNuevaVentana Then Exit Sub
        If Not cCom.EsVisible("AGENDA_ABRIRENNUEVAVENTANA") Then Exit Sub

        Dim NuevaVentana As New HtmlControls.HtmlGenericControl("span")
        Dim ImageButtonAbrirEnNuevaVentana As New WebControls.Button

        Select Case Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not Me.ConstruirBotonBase(B, NuevaVentana, ImageButtonAbrirEnNuevaVentana, "nuevaVentana", "cabecera_boton_nueva_ventana.png", "cabecera_boton_nueva_ventana_hover.png") Then Exit Sub
            Case Else
                Dim ImageButton As HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, NuevaVentana, ImageButtonAbrirEnNuevaVentana, "nuevaVentana")
                If ImageButton Is Nothing Then Exit Sub
                Me.pContenedorAccionesProcesoLateral.Controls.Add(ImageButton)
        End Select

        ' The server handler is wired each time the button is built. A click therefore reaches
        ' ImageButtonAbrirEnNuevaVentana_Click only on a postback where this method runs again.
        AddHandler ImageButtonAbrirEnNuevaVentana.Click, AddressOf ImageButtonAbrirEnNuevaVentana_Click

    End Sub


    ''' <summary>
    ''' Returns at once; it has no effect.
    ''' </summary>
    Public Sub EnCadaRecarga()
        Return
    End Sub


    ''' <summary>
    ''' Paints the header bar in one of two modes, then lays out the tree according to the
    ''' configured section position.
    ''' </summary>
    Protected Sub CargarCabeceraInfo()

        Me.BarraPrincipal.InicializarCabecera(Me.cCom, Not Me.pAbiertoEnNuevaVentana)
        Me.DivCabecera1.Style("display") = "inline"

        ' In its own window, the first bars are hidden and emptied, and notices are off. The tabs
        ' still get the INFO_Tocado ID when save buttons apply, or an empty string otherwise.
        If Me.pAbiertoEnNuevaVentana Then
            Me.BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
            Me.BarraPrincipal.ContenedorBarraCero.Style("display") = "none"
            Me.BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()

            Me.BarraPrincipal.MostrarAvisos = False
            Me.BarraPrincipal.PintarTabs_(Me.pAbiertoEnNuevaVentana, IIf(Me.SeDebenPonerLosBotonesDeGuardar(), Me.INFO_Tocado.ID, String.Empty))
        Else
            Me.BarraPrincipal.MostrarAvisos = True
            ' In the main window, this agenda is registered as a process tab and selected.
            Me.BarraPrincipal.AddProceso_(Me.pParamIdAgenda, Me.pTituloPagina_, Me.pTituloPagina_)
            Me.BarraPrincipal.TabSeleccionado = Me.pParamIdAgenda
            Me.BarraPrincipal.PintarTabs_(Me.pAbiertoEnNuevaVentana, IIf(Me.SeDebenPonerLosBotonesDeGuardar(), Me.INFO_Tocado.ID, String.Empty))

            Dim URLParaComponerEnlace As String = pURLRelativa()
            ' Entries have the form "id|title|script". Pipes in the title become [%pipe%], so
            ' splitting on "|" always gives the id at index 0. Example: id 42 with title "A|B"
            ' gives "42|A[%pipe%]B|location.href='./WFProceso.aspx?...';".
            Dim Titulo As String = Me.pParamIdAgenda & "|" & Me.pTituloPagina_.Replace("|", "[%pipe%]") & "|" & "location.href='" & URLParaComponerEnlace & "';"
            Dim NuevaColeccion As New Collection
            NuevaColeccion.Add(Titulo, Me.pParamIdAgenda, , )

            ' Every other process in the previous list has its "WFProceso" + id session entry
            ' removed, so only the current agenda keeps page state in session.
            Dim Coleccion As Collection = Me.Session("COLECCION_DE_PROCESOS_ABIERTOS")

            If Not (Coleccion Is Nothing) Then
                For Each Campo As String In Coleccion
                    Dim MiArray As String() = Campo.Split("|".ToCharArray)
                    Dim index As String = MiArray(0)
                    If Not cUtilCadena.IsNull(index) And index <> Me.pParamIdAgenda Then
                        Session.Remove("WFProceso" & index)
                    End If
                Next
            End If

            ' The origin memory is cut down to this agenda's entry, or to an empty collection if
            ' it has none. It is rebuilt only when it already exists.
            Dim ColeccionOrigen As Collection = Me.Session("MEMORIA_DE_ORIGEN_DE_PROCESOS_ABIERTOS")
            If Not (ColeccionOrigen Is Nothing) Then
                Dim NuevaColeccionOrigen As New Collection
                If ColeccionOrigen.Contains(Me.pParamIdAgenda) Then
                    NuevaColeccionOrigen.Add(ColeccionOrigen(Me.pParamIdAgenda), Me.pParamIdAgenda, , )
                End If
                Session.Item("MEMORIA_DE_ORIGEN_DE_PROCESOS_ABIERTOS") = NuevaColeccionOrigen
                ColeccionOrigen = Nothing
            End If

            ' The open-process list is replaced by a list holding only the current entry.
            Me.Session.Item("COLECCION_DE_PROCESOS_ABIERTOS") = NuevaColeccion

        End If

        ' With sections on the left, the tree either gets a lateral show/hide bar or is hidden
        ' from that bar and shown in the header. The third toolbar is then removed. Otherwise the
        ' tree and expand cells are removed from the row.
        If cSysConfiguracionWeb.PosicionSecciones.Str2ePosicionSecciones(cCom.Get_ConfigValue2String("CONFIG_PROCESO_SECCIONES_POSICION", "top")) = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Left Then
            If cCom.Get_ConfigValue2String("CONFIG_VISTA_ARBOLES", "cabecera") = "lateral" Then
                TDBarraExpandir.Attributes("title") = cCom.GetWord("¬Mostrar/Ocultar Arbol")
            Else
                TDBarraExpandir.Style.Item("display") = "none"
                TDBarraExpandir.Attributes.Remove("onclick")
                Me.BarraPrincipal.ConArbol = True
                Me.BarraPrincipal.AniadirTitulo()
            End If

            SpanSimboloExpand.Attributes("class") = " PWArbolVisible "
            SpanSimboloExpand.Style("background-image") = "url('" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "')"
            ' These client functions return the icon URLs for the visible and hidden tree states,
            ' for use by ArbolSegunEstado and related scripts.
            Dim scriptValueRecuperacionIconos As String = "function f_proceso_get_icono_back() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_visible.gif", cCom) & "';} "
            Dim scriptValueRecuperacionIconos_Go As String = "function f_proceso_get_icono_go() { return '" & cAppIco.UrlIcoXNombre("arbol_solapa_oculto.gif", cCom) & "';} "
            Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(scriptValueRecuperacionIconos))
            Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(scriptValueRecuperacionIconos_Go))

            Me.Controls.Add(cUtilMisc.fAux_Script("ArbolSegunEstado();"))

            terceraBarra.Style("display") = "none"
            DivToolBar.Controls.Remove(terceraBarra)
        Else
            TDTreeView.Style("display") = "none"
            TDBarraExpandir.Style("display") = "none"
            WFProceso_Tr.Controls.Remove(TDTreeView)
            WFProceso_Tr.Controls.Remove(TDBarraExpandir)
        End If

        ' Modal elements of the header bar are attached to the same form control that this page
        ' exposes for launchers.
        Me.BarraPrincipal.CFParaElmentosModales = Me.FormularioParaLanzadores

    End Sub

    ''' <summary>
    ''' Returns the page's form control when one exists. Otherwise it creates a
    ''' cCatalogFormularioDePalo on the first request, or when none is stored, and builds a new form
    ''' control on each access.
    ''' </summary>
    Public ReadOnly Property FormularioParaLanzadores() As cControlFormulario
        Get
            If Not Me.pControlFormulario Is Nothing Then
                Return (Me.pControlFormulario)
            Else

                If Not IsPostBack Or pAux.Formulario Is Nothing Then
                    pAux.Formulario = New _Apunte.cCatalogFormularioDePalo(cCom)
                End If
                Return cUtilForm.CrearControlFormulario_(pAux.Formulario, Me.HiddenDIV_FormularioOculto, Me, False, "DIVControlFormulario", Me.INFO_Tocado)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Turns the request URL into a relative link from the page name on, keeping the original case.
    ''' For example, ".../App/WFProceso.aspx?x=1" becomes "./WFProceso.aspx?x=1". If the name is not
    ''' found, or sits at index 0, the URL is returned unchanged.
    ''' </summary>
    Protected Function pURLRelativa() As String
        Dim URLRelativa As String = Request.Url.ToString()
        Dim pos As Integer = URLRelativa.ToLower.IndexOf("wfproceso.aspx")
        If pos > 0 Then
            URLRelativa = "./" & URLRelativa.Substring(pos)
        End If
        Return (URLRelativa)
    End Function

    Protected Sub Page_SaveStateComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SaveStateComplete

        Me.HiddenCurrentValueFormXPage.Value = Me.pAux.vSesionName

        ' With no form control, the sizes are "0" and Dialogo is the rendering mode used for the
        ' modal.
        Dim tmpModoRenderizacion As cCatalogFormulario.eModoRenderizacion = cCatalogFormulario.eModoRenderizacion.Dialogo
        If Me.pControlFormulario Is Nothing Then
            INFO_FormHeight.Value = "0"
            INFO_FormWidth.Value = "0"
        Else
            INFO_FormHeight.Value = Me.pControlFormulario.Altoform_.ToString()
            INFO_FormWidth.Value = Me.pControlFormulario.Anchoform.ToString()
            tmpModoRenderizacion = Me.pControlFormulario.ModoRenderizacion
        End If

        ' The hidden field holds a stack of control IDs. IDs that resolve to no control are
        ' popped, and the field is rewritten each time. The first ID that resolves is expanded,
        ' and the method returns. The loop stops when the top value is empty.
        If Me.Hidden_IndicativoModal.Value <> "" Then
            Dim Stack As cStringStack
            Dim Control As HtmlControl

            Stack = New cStringStack(Me.Hidden_IndicativoModal.Value)
            While Stack.Peek.Value <> ""
                Control = Me.Form.FindControl(Stack.Peek.Value)
                If Control Is Nothing Then Control = cUtilMisc.MyFindControl(Me.Form, Stack.Peek.Value)
                If Control Is Nothing Then
                    Stack.Pop()
                    Me.Hidden_IndicativoModal.Value = Stack.ToString
                Else
                    Me.ExpandirControlModal(Control, tmpModoRenderizacion)

                    Exit Sub
                End If
            End While
        End If
        ' Reached when the stack is empty or none of its IDs resolve. Every layer is reset to
        ' hidden.
        Me.ContraerControlModal()
    End Sub


    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' After load, a concurrent change to the agenda triggers Refrescar with a message saying
        ' the data cannot be saved.
        Me.pSiEsModificacionconcurrente()
    End Sub

    Protected Sub pSiEsModificacionconcurrente()
        If Me.pAux.pAgenda IsNot Nothing Then
            If Me.pAux.pAgenda.EsModificacionConcurrente() Then
                Refrescar(cCom.GetWord("¬Los datos no pueden guardarse, han sido modificados simultáneamente por otro proceso con fecha más reciente"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' DivResponder is shown as itself. Any other control is hosted by DivCapaModal. Its original
    ''' parent is kept so that a failure can put it back.
    ''' </summary>
    Protected Sub ExpandirControlModal(ByRef C As System.Web.UI.HtmlControls.HtmlControl, ByVal ModoRenderizacion As cCatalogFormulario.eModoRenderizacion)
        Dim DivOculto As HtmlGenericControl
        If C.ID = Me.DivResponder.ID Then
            DivOculto = Me.DivResponder
        Else
            DivOculto = Me.DivCapaModal
            Dim Padre As System.Web.UI.Control = C.Parent
            Dim Nuevo As System.Web.UI.Control = C
            If C.ID = "DivFirma" Then
                DivFirma.Style("display") = "block"
            End If
            Try
                ' The employee selector iframe stays where it is. Only the layer is sized, at 80%
                ' on each axis where the iframe is 100%.
                If C.ID = "IFRAMESELECTOREMPLEADOS" Then
                    If C.Style("height") = "100%" Then
                        Me.DivCapaModal.Style("height") = "80%"
                    End If
                    If C.Style("width") = "100%" Then
                        Me.DivCapaModal.Style("width") = "80%"
                    End If
                Else
                    ' On the first expansion, the control moves into the emptied layer and gets
                    ' the PWpremodal class. In responsive mode it fills the layer. Otherwise the
                    ' layer takes the control's explicit size, so a width of 600px makes the layer
                    ' 600px wide and the control 100%.
                    If Not (C.Parent Is Me.DivCapaModal) Then
                        C.Parent.Controls.Remove(C)
                        Me.DivCapaModal.Controls.Clear()
                        Me.DivCapaModal.Controls.Add(C)
                        C.Attributes("class") &= " PWpremodal "
                        If ModoRenderizacion = cCatalogFormulario.eModoRenderizacion.Responsive_WorkFlow Then
                            Me.DivCapaModal.Attributes("responsive") = True
                            C.Style("width") = "100%"
                            C.Style("height") = "100%"
                        Else

                            If C.Style("width") <> "" Then
                                Me.DivCapaModal.Style("width") = C.Style("width")
                                C.Style("width") = "100%"
                            End If
                            If C.Style("height") <> "" Then
                                Me.DivCapaModal.Style("height") = C.Style("height")
                                C.Style("height") = "100%"
                            End If
                        End If
                    Else
                        ' The control is already inside the layer here, so a 100% size is turned
                        ' into an 80% layer.
                        If ModoRenderizacion = cCatalogFormulario.eModoRenderizacion.Responsive_WorkFlow Then
                            Me.DivCapaModal.Attributes("responsive") = True
                            C.Style("width") = "100%"
                            C.Style("height") = "100%"
                        Else
                            If C.Style("height") = "100%" Then
                                Me.DivCapaModal.Style("height") = "80%"
                            End If
                            If C.Style("width") = "100%" Then
                                Me.DivCapaModal.Style("width") = "80%"
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' On failure, the error is logged, the stack is cleared, the control is put back
                ' in its parent if it was removed, and all layers are reset.
                cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ExpandirControlModal", Me)
                Me.Hidden_IndicativoModal.Value = ""
                If Not Padre.Controls.Contains(Nuevo) Then
                    Padre.Controls.Add(Nuevo)
                End If
                Me.ContraerControlModal()
                Exit Sub
            End Try
        End If

        ' The overlay covers the page at z-index 200, with the modal above it at 300. The modal is
        ' laid out but rendered with visibility hidden.
        Me.DivCapaOpaca.Style("display") = "inline"
        Me.DivCapaOpaca.Style("width") = "100%"
        Me.DivCapaOpaca.Style("height") = "100%"
        Me.DivCapaOpaca.Style("z-index") = "200"
        DivOculto.Style("display") = "inline"
        DivOculto.Style("z-index") = "300"
        DivOculto.Style("visibility") = "hidden"
    End Sub

    ''' <summary>
    ''' Each z-index is set twice, and the last value, 201, is the one that renders.
    ''' </summary>
    Protected Sub ContraerControlModal()
        Me.DivCapaOpaca.Style.Item("display") = "none"
        Me.DivCapaOpaca.Style.Item("width") = "0px"
        Me.DivCapaOpaca.Style.Item("height") = "0px"
        Me.DivCapaOpaca.Style.Item("z-index") = "200"
        Me.DivCapaModal.Style.Item("display") = "none"
        Me.DivCapaModal.Style.Item("z-index") = "0"
        Me.DivCapaModal.Style.Item("z-index") = "201"
        Me.DivResponder.Style.Item("display") = "none"
        Me.DivResponder.Style.Item("z-index") = "0"
        Me.DivResponder.Style.Item("z-index") = "201"
        Me.DivFirma.Style.Item("display") = "none"
        Me.DivFirma.Style.Item("z-index") = "0"
        Me.DivFirma.Style.Item("z-index") = "201"


        Dim Control As System.Web.UI.Control
        ' Selects hidden so the modal layer could show are shown inline again. The list is then
        ' cleared, so each is restored only once.
        For Each ControlID As String In Me.pAux.pControlesOcultosParaVisualizarCapaModal
            Control = Me.Page.Form.FindControl(ControlID)
            If Control Is Nothing Then Continue For
            If TypeOf Control Is HtmlSelect Then
                TryCast(Control, HtmlSelect).Style.Item("display") = "inline"
            End If
            If TypeOf Control Is DropDownList Then
                TryCast(Control, DropDownList).Style.Item("display") = "inline"
            End If

        Next

        Me.pAux.pControlesOcultosParaVisualizarCapaModal.Clear()

    End Sub
End Class
