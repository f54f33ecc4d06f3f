' Builds the action buttons of the task page and runs the actions of custom buttons. Each button
' is a pair: a visible span or anchor and a hidden server button (display:none) that the visible
' element clicks through jQuery, after a confirmation prompt when the button has one.
' Acciones_Donde_XXX_TePongo decides the placement. ConstruirBotonBase puts the button in the
' header bar and adds its icons as CSS rules to DynamicStyles. ConstruirBotonBase_Lateral instead
' returns an li that the caller adds to pContenedorAccionesProcesoLateral. The four base builders
' check B.ComprobarAcceso first and return False or Nothing on denial, and the Construir* callers
' then exit before attaching any Click handler. Custom buttons post back to DynTabbuton_Click,
' which finds the button by ID in pDynamicTabButtons and runs EjecutarBotonPersonalizado; they can
' also call an asynchronous client function instead.
Option Explicit On
Imports _Apunte
Imports _Comunes
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class WFProceso
    Inherits System.Web.UI.Page


#Region "Construtir Boton"
    ''' <summary>
    ''' En la survey (WFRespuesta) un boton debe insertarse en el contenedor de los botones 
    ''' de la barra vertical lateral. En la pagina de tareas (WFProceso) debe insertarse en 
    ''' la barra de la cabecera. La función ConstruirBotonBase() es la parte del componente 
    ''' Boton que no cambia segun se meta en uno u otro sitio.
    ''' </summary>
    ''' <param name="NombreIcono">Icono por defecto</param>
    ''' <param name="NombreIconoHover">Icono por defecto Hover</param>
    ''' <returns>Si se construyo o no</returns>
    Protected Function ConstruirBotonBase(ByVal B As cCatalogProcesoBoton,
                                          ByRef aBotonVisible As Global.System.Web.UI.HtmlControls.HtmlGenericControl,
                                          ByRef aBotonHd As Global.System.Web.UI.Control,
                                          ByVal IdParaBoton As String,
                                          ByVal NombreIcono As String,
                                          ByVal NombreIconoHover As String) As Boolean

        Dim ElIcono As String, ElIconoHover As String, ElTextoTooltip_Bis_Descripcion As String
        Dim ElTitulo As String, ElTooltip As String, ElMensajeDeConfirmacion As String
        Dim ElPos As cUtilMisc.TooltipPosition

        ' Access is checked before any control is touched, so a denied button leaves the page
        ' unchanged and the caller gets False.
        If Not B.ComprobarAcceso(Agenda) Then Return False

        '---Montar Esqueleto del boton---
        aBotonVisible.TagName = "span"

        '------Boton Oculto----
        'El boton O es simulado el lo del click a un asp:Button ya existente y que esta oculto
        'Puesto que el ASP:Button siempre necesita una accion server sin postback....
        aBotonHd.ID = IdParaBoton
        ' Only a WebControls.Button or an HtmlInputButton is hidden here; a hidden control of any
        ' other type would render visibly.
        If TypeOf (aBotonHd) Is WebControls.Button Then
            CType(aBotonHd, WebControls.Button).Style("display") = "none"
        ElseIf TypeOf (aBotonHd) Is HtmlControls.HtmlInputButton Then
            CType(aBotonHd, HtmlControls.HtmlInputButton).Style("display") = "none"
        End If
        '------Boton Visible----
        aBotonVisible.ID = IdParaBoton & "V"

        '------Boton Icono,Tooltip,Msg confirmacion-----
        ElTitulo = B.Obtener_Titulo(Me.Agenda)

        ' The outputs are reset to empty before the call, so an icon or tooltip that the call does
        ' not fill reads as empty in the checks below.
        ElTooltip = String.Empty : ElTextoTooltip_Bis_Descripcion = String.Empty
        ElMensajeDeConfirmacion = String.Empty : ElIcono = String.Empty : ElIconoHover = String.Empty

        Call _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma_Hover(Me.cCom, ElTitulo, ElIcono, ElIconoHover, ElTooltip)

        ElTextoTooltip_Bis_Descripcion = Me.cCom.GetWord(B.Obtener_Tooltip(Me.Agenda), Nothing)
        ' If the translated tooltip of B is empty, the tooltip falls back to the one found with
        ' the title. IIf evaluates both branches either way.
        ElTextoTooltip_Bis_Descripcion = IIf(cUtilCadena.IsNull(ElTextoTooltip_Bis_Descripcion), ElTooltip, ElTextoTooltip_Bis_Descripcion)

        ' A page opened in a new window shows the tooltip to the right; otherwise it shows below
        ' the button.
        ElPos = IIf(pAbiertoEnNuevaVentana, cUtilMisc.TooltipPosition.Right, cUtilMisc.TooltipPosition.Bottom)

        ' An icon found with the title takes priority, looked up by id; otherwise the default icon
        ' name is used, looked up by name. If both are empty, no CSS rule is written. For example,
        ' with IdParaBoton "guardar" the rule targets "#BarraPrincipal_guardarV". The literal
        ' prefix matches the rendered id only while the bar's ID is BarraPrincipal.
        If cUtilCadena.IsNull(ElIcono) Then
            If Not cUtilCadena.IsNull(NombreIcono) Then
                DynamicStyles.InnerHtml = DynamicStyles.InnerHtml _
          & "#BarraPrincipal_" & aBotonVisible.ID _
          & " { background:url('" & cAppIco.UrlIcoXNombre(NombreIcono, Me.cCom) & "') no-repeat scroll center center; } "
            End If
        Else
            DynamicStyles.InnerHtml = DynamicStyles.InnerHtml _
          & "#BarraPrincipal_" & aBotonVisible.ID _
          & " { background:url('" & cAppIco.UrlIcoXId(ElIcono, Me.cCom) & "') no-repeat scroll center center; } "
        End If

        ' The hover rule follows the same priority: the hover icon from the title first, then
        ' NombreIconoHover, and no ":hover" rule when both are empty.
        If cUtilCadena.IsNull(ElIconoHover) Then
            If Not cUtilCadena.IsNull(NombreIconoHover) Then
                DynamicStyles.InnerHtml = DynamicStyles.InnerHtml _
          & "#BarraPrincipal_" & aBotonVisible.ID _
          & ":hover { background:url('" & cAppIco.UrlIcoXNombre(NombreIconoHover, Me.cCom) & "') no-repeat scroll center center; } "
            End If
        Else
            DynamicStyles.InnerHtml = DynamicStyles.InnerHtml _
          & "#BarraPrincipal_" & aBotonVisible.ID _
          & ":hover { background:url('" & cAppIco.UrlIcoXId(ElIconoHover, Me.cCom) & "') no-repeat scroll center center; } "
        End If

        cUtilMisc.faux_set_tooltip(Me, aBotonVisible, ElTextoTooltip_Bis_Descripcion, ElPos, Me.BarraPrincipal.ID)

        ' The visible element never posts back by itself. With no confirmation text its onclick
        ' just clicks the hidden button. With a confirmation text, ConfirmAnGoXId builds the
        ' prompt script and passes it the hidden button's ID.
        ElMensajeDeConfirmacion = Me.cCom.GetWord(B.Msjconfirm, Nothing)
        If cUtilCadena.IsNull(ElMensajeDeConfirmacion) Then
            aBotonVisible.Attributes.Add("onclick", "$('#" & aBotonHd.ID & "').click();")
        Else
            aBotonVisible.Attributes.Add("onclick", cUtilMisc.ConfirmAnGoXId(Me.cCom, ElMensajeDeConfirmacion, Nothing, B.MsjconfirmType, aBotonHd.ID, Nothing, True))
        End If
        ' This replaces any class already on the visible element rather than adding to it.
        aBotonVisible.Attributes.Add("class", " btn btn-plan navbar-btn ")
        ' Predefined buttons get their Click handler from the calling Construir* method. Only
        ' custom buttons are wired here, and only when the hidden control is a WebControls.Button.
        If Not B.EsbotonPredefinido And TypeOf aBotonHd Is Button Then EnlazarHiddenButtonConSuEvento_ParaBotonPersonalizado(CType(aBotonHd, Button), B)
        ' Because these controls are created dynamically, the page must rebuild them with the same
        ' IDs on postback for ASP.NET to raise the hidden button's Click.
        Me.BarraPrincipal.ContenedorParaBotonesAdicionales.Controls.Add(aBotonVisible)
        Me.DivControlesDinamicos.Controls.Add(aBotonHd)
        Return True
    End Function

    ''' <summary>
    ''' A button is asynchronous only when B.Asincrono is set and CONFIG_FORM_BOTONES_ASINCRONOS is
    ''' enabled. Its client click then calls cfdbuttonOnClickAsincrono with the button ID as a
    ''' JavaScript string and either GetForm plus the form control's name or null. It ends with
    ''' "return false", and UseSubmitBehavior is False, so no postback happens and no server handler
    ''' is attached.
    ''' </summary>
    Protected Sub EnlazarHiddenButtonConSuEvento_ParaBotonPersonalizado(ByVal aBotonHd As System.Web.UI.WebControls.Button, ByVal B As cCatalogProcesoBoton)
        If B.Asincrono AndAlso Me.cCom.Habilitado("CONFIG_FORM_BOTONES_ASINCRONOS") Then
            'Sera asincrono si B.Asincron es 1 y el sistema permite botones asincronos...
            Dim ElArroba As String = " cfdbuttonOnClickAsincrono(" & cUtilCadena.Str2JavascriptParametro(aBotonHd.ID, "'")
            If Not pControlFormulario Is Nothing Then
                ElArroba = ElArroba & ",GetForm" & pControlFormulario.NombreControl & ")"
            Else
                ElArroba = ElArroba & ",null)"
            End If
            aBotonHd.UseSubmitBehavior = False
            aBotonHd.OnClientClick = ElArroba & "; return false;"
        Else
            ' In the synchronous case the hidden button posts back and DynTabbuton_Click resolves
            ' the action from the button's ID.
            AddHandler aBotonHd.Click, AddressOf Me.DynTabbuton_Click
        End If
    End Sub
    ''' <summary>
    ''' Builds one section entry as an li and adds it to ControlPadre, with aId and onclick on the
    ''' li itself. In the vertical layout the anchor sits inside a span, toggles with
    ''' Visualizacion_Actividad_switch, and is followed by ControlIncrustadoParaHijos when given. In
    ''' other layouts the anchor goes straight into the li. Returns False without adding anything
    ''' when access is denied.
    ''' </summary>
    Protected Function ConstruirSeccionBase(ByVal B As cCatalogProcesoBoton,
                                      ByVal aId As String,
                                      ByVal onclick As String,
                                      ByVal Contador As Integer,
                                      ByVal ContadorSinLeer As Integer,
                                      ByVal ControlPadre As Global.System.Web.UI.Control,
            Optional ByVal ControlIncrustadoParaHijos As System.Web.UI.Control = Nothing) As Boolean

        If Not B.ComprobarAcceso(Agenda) Then Return False

        Dim ElTitulo As String, ElTooltip As String, ElIcono As String, ElTexto As String
        Dim Anchor As HtmlAnchor, Span As HtmlGenericControl, TextConContador As String

        ElTitulo = B.Obtener_Titulo(Me.Agenda)
        ElTexto = String.Empty
        ElTooltip = String.Empty : ElIcono = String.Empty

        Dim LCCTititulo As HtmlGenericControl, LCC As HtmlGenericControl

        ' ElTexto is reset to empty before this call; it becomes the anchor text, and the tooltip
        ' check below compares against it.
        Call _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Me.cCom, ElTitulo, ElIcono, ElTexto)

        ElTooltip = Me.cCom.GetWord(B.Obtener_Tooltip(Me.Agenda), Nothing)

        LCC = New HtmlGenericControl("li")
        Anchor = New HtmlAnchor
        If PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Vertical Then
            LCCTititulo = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
            LCC.Controls.Add(LCCTititulo)

            Anchor.Attributes("onclick") = "javascript:Visualizacion_Actividad_switch(this);"
            LCCTititulo.Controls.Add(Anchor)

            If (Not (ControlIncrustadoParaHijos Is Nothing)) Then
                LCCTititulo.Controls.Add(ControlIncrustadoParaHijos)
            End If
        Else
            LCC.Controls.Add(Anchor)
        End If
        Anchor.HRef = "#"

        Span = New HtmlGenericControl("span")
        Span.InnerText = ElTexto
        Anchor.Controls.Add(Span)

        TextConContador = String.Empty
        ' A zero or negative counter adds no counter span and no text to the tooltip. For example,
        ' Contador 5 and ContadorSinLeer 2 give a span "5" with classes " contador  sinleer " and
        ' a suffix " (5, 2 <translated phrase>)". Contador 5 with ContadorSinLeer 0 gives just "
        ' (5)".
        If Contador > 0 Then
            Dim LCCContador As HtmlGenericControl
            LCCContador = New HtmlGenericControl("span")
            LCCContador.InnerText = Contador.ToString
            LCCContador.Attributes("class") = " contador "
            Anchor.Controls.Add(LCCContador)

            TextConContador = " (" & Contador & If(ContadorSinLeer > 0, ", " & ContadorSinLeer & " " & Me.cCom.GetWord("¬más desde su último acceso", Nothing), String.Empty) & ")"
            If ContadorSinLeer > 0 Then LCCContador.Attributes("class") += " sinleer " 'Por defecto no marcarlo. Es lo normal
        End If
        ' The click script goes on the li, not on the anchor, whose href is only "#".
        LCC.Attributes("onclick") = onclick
        LCC.ID = aId
        ControlPadre.Controls.Add(LCC)

        '----Tooltip---
        ElTooltip = Me.cCom.GetWord(B.Obtener_Tooltip(Me.Agenda), Nothing) & TextConContador

        ' Because the counter suffix is appended, an entry with an empty tooltip but a positive
        ' counter still gets a tooltip such as " (5)". The tooltip is skipped when it equals the
        ' text, ignoring case and surrounding spaces.
        If Not cUtilCadena.IsNull(ElTooltip) Then
            'Meterle el tooltip solo si es distinto del texto---
            If Not ElTooltip.ToLower.Trim = ElTexto.ToLower.Trim Then cUtilMisc.faux_set_tooltip(Me, LCC, ElTooltip, cUtilMisc.TooltipPosition.Bottom, "")
        End If

        Return True
    End Function
    ''' <summary>
    ''' Builds an li holding an anchor and aButton, and returns it for the caller to place, or
    ''' Nothing when access is denied. The anchor's onclick uses aButton.ID, so the caller must set
    ''' that ID before this call.
    ''' </summary>
    Protected Function ConstruirBotonBifurcacionBase(ByVal B As cCatalogProcesoBoton, ByRef aButton As System.Web.UI.Control) As Global.System.Web.UI.HtmlControls.HtmlGenericControl
        If Not B.ComprobarAcceso(Agenda) Then Return Nothing

        Dim ElTitulo As String, ElTooltip As String, ElIcono As String, ElTexto As String
        Dim ElMsgConfirmar As String, Anchor As HtmlAnchor, LCC As HtmlGenericControl

        ElTitulo = B.Obtener_Titulo(Me.Agenda)
        ElTexto = String.Empty
        ElTooltip = String.Empty : ElIcono = String.Empty
        Dim BotonInvisible As System.Web.UI.HtmlControls.HtmlControl
        Dim ElButtonSsp As System.Web.UI.WebControls.Button


        Call _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Me.cCom, ElTitulo, ElIcono, ElTexto)

        ElTooltip = Me.cCom.GetWord(B.Obtener_Tooltip(Me.Agenda), Nothing)

        Anchor = New HtmlAnchor
        LCC = New HtmlGenericControl("li")
        LCC.Controls.Add(Anchor)
        LCC.Controls.Add(aButton)

        Anchor.HRef = "#"
        Anchor.InnerText = ElTexto

        If Not cUtilCadena.IsNull(ElTooltip) Then
            'Meterle el tooltip solo si es distinto del texto---
            If Not ElTooltip.ToLower.Trim = ElTexto.ToLower.Trim Then cUtilMisc.faux_set_tooltip(Me.Page, LCC, ElTooltip, cUtilMisc.TooltipPosition.Bottom, "")
        End If

        'Si la accion va asociada a un Button Recien creado....
        'o a un control  de impersonar a otro (recibe este apaño para eso (cerrar de pasada los adhoc, pq al impersonar se cierran) )
        ElMsgConfirmar = Me.cCom.GetWord(B.Msjconfirm, Nothing)
        If cUtilCadena.IsNull(ElMsgConfirmar) Then
            Anchor.Attributes.Add("onclick", "$('#" & aButton.ID & "').click();")
        Else
            Anchor.Attributes.Add("onclick", cUtilMisc.ConfirmAnGoXId(Me.cCom, ElMsgConfirmar, Nothing, B.MsjconfirmType, aButton.ID, Nothing, True))
        End If

        ' The HtmlControl test comes first, so an HTML control is only hidden and never gets a
        ' handler here. A WebControls.Button is not an HtmlControl, so it reaches the second
        ' branch, which is the only one that wires custom buttons.
        If TypeOf (aButton) Is System.Web.UI.HtmlControls.HtmlControl Then
            'Es un boton de impersonar
            BotonInvisible = CType(aButton, System.Web.UI.HtmlControls.HtmlControl)
            BotonInvisible.Style("display") = "none"
        ElseIf TypeOf (aButton) Is System.Web.UI.WebControls.Button Then
            'Es normal
            ElButtonSsp = CType(aButton, System.Web.UI.WebControls.Button)
            ElButtonSsp.Style("display") = "none"
            If Not B.EsbotonPredefinido Then
                EnlazarHiddenButtonConSuEvento_ParaBotonPersonalizado(ElButtonSsp, B)
            End If
        End If

        Return LCC
    End Function
    ''' <summary>
    ''' Side-list version of ConstruirBotonBase. It sets the same IDs and confirmation onclick, but
    ''' returns an li holding both the visible anchor and the hidden button, which the caller must
    ''' add. It writes no icon CSS; the anchor shows the text found with the title instead. Returns
    ''' Nothing when access is denied.
    ''' </summary>
    Protected Function ConstruirBotonBase_Lateral(ByVal B As cCatalogProcesoBoton,
                                                  ByRef aBotonVisible As Global.System.Web.UI.HtmlControls.HtmlGenericControl,
                                                  ByRef aBotonHD As Global.System.Web.UI.Control,
                                                  ByVal IdParaBoton As String) As Global.System.Web.UI.HtmlControls.HtmlGenericControl

        Dim ElIcono As String, ElTextoTooltip_Bis_Descripcion As String
        Dim ElTitulo As String, ElTooltip As String, ElMensajeDeConfirmacion As String
        Dim LCC As HtmlGenericControl

        If Not B.ComprobarAcceso(Agenda) Then Return Nothing

        '------Boton Oculto----
        aBotonHD.ID = IdParaBoton

        '------Boton Visible----
        aBotonVisible.ID = IdParaBoton & "V"

        '------Boton Icono,Tooltip,Msg confirmacion-----
        ElTitulo = B.Obtener_Titulo(Me.Agenda)

        ElTextoTooltip_Bis_Descripcion = String.Empty
        ElMensajeDeConfirmacion = String.Empty : ElIcono = String.Empty : ElTooltip = String.Empty

        Call _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(Me.cCom, ElTitulo, ElIcono, ElTextoTooltip_Bis_Descripcion)

        ElTooltip = Me.cCom.GetWord(B.Obtener_Tooltip(Me.Agenda), Nothing)

        ' The hidden button is hidden here too, but unlike the header case it stays inside the
        ' returned li rather than going to DivControlesDinamicos.
        If TypeOf (aBotonHD) Is WebControls.Button Then
            CType(aBotonHD, WebControls.Button).Style("display") = "none"
        ElseIf TypeOf (aBotonHD) Is HtmlControls.HtmlInputButton Then
            CType(aBotonHD, HtmlControls.HtmlInputButton).Style("display") = "none"
        End If

        ' The cast needs aBotonHD to be a WebControls.Button whenever B is not predefined; any
        ' other control type makes CType throw.
        If Not B.EsbotonPredefinido Then
            EnlazarHiddenButtonConSuEvento_ParaBotonPersonalizado(CType(aBotonHD, System.Web.UI.WebControls.Button), B)
        End If

        LCC = New HtmlGenericControl("li")
        LCC.Controls.Add(aBotonVisible)
        LCC.Controls.Add(aBotonHD)

        ' The generic control is turned into an anchor here, so the caller may pass one created
        ' with any tag.
        aBotonVisible.TagName = "a"
        aBotonVisible.Attributes("href") = "#"
        aBotonVisible.InnerText = ElTextoTooltip_Bis_Descripcion

        ' The tooltip goes to the right, next to the side list, and only when it differs from the
        ' anchor text, ignoring case and surrounding spaces.
        If Not cUtilCadena.IsNull(ElTooltip) Then
            If Not ElTooltip.ToLower.Trim = ElTextoTooltip_Bis_Descripcion.ToLower.Trim Then
                cUtilMisc.faux_set_tooltip(Me, aBotonVisible, ElTooltip, cUtilMisc.TooltipPosition.Right, "")
            End If
        End If

        ElMensajeDeConfirmacion = Me.cCom.GetWord(B.Msjconfirm, Nothing)
        If cUtilCadena.IsNull(ElMensajeDeConfirmacion) Then
            aBotonVisible.Attributes.Add("onclick", "$('#" & aBotonHD.ID & "').click();")
        Else
            aBotonVisible.Attributes.Add("onclick", cUtilMisc.ConfirmAnGoXId(Me.cCom, ElMensajeDeConfirmacion, Nothing, B.MsjconfirmType, aBotonHD.ID, Nothing, True))
        End If

        Return LCC
    End Function
#End Region

#Region "Botones de Guardar Si / No"


    ''' <summary>
    ''' Raised by the postback of the hidden button of a custom button built on the synchronous
    ''' path. A button ID that is not in pDynamicTabButtons is ignored. Errors returned by the
    ''' action are logged and alerted. Exceptions, including a sender that is not a Button, are
    ''' caught, logged and alerted, and not rethrown.
    ''' </summary>
    Protected Sub DynTabbuton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ElIDBotonCliq As String
            Dim ElFormulario As cCatalogFormulario
            Dim ElError As String

            ElIDBotonCliq = CType(sender, WebControls.Button).ID

            'Miramos si ese ID está en la lista de botones:

            If pDynamicTabButtons.Contains(ElIDBotonCliq) Then
                ElFormulario = Nothing
                ' With no form control on the page, the action runs with a Nothing form.
                If Not pControlFormulario Is Nothing Then ElFormulario = pControlFormulario.pFormulario
                ElError = EjecutarBotonPersonalizado(pAux, pDynamicTabButtons.Item(ElIDBotonCliq), ElFormulario, New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(pControlFormulario, Me))
                If Not cUtilCadena.IsNull(ElError) Then
                    cUtilMisc.LogErrorYAlert(sender, ElError, Me.cCom, "DynTabbuton_Click", Me, Me.MyBody.ID)
                End If
                ' The header was drawn before this click: it shows the state the action stored.
                SelDatosActiv_Estado.Value = cCom.GetWord(cAgenda.strXEstadoActividad(Agenda.EstadoActividad), Nothing)
                SelDatosActiv_Estado.Style("background-image") = cAppIco.CSSUrlIcoXId_html(cAgenda.IcoXEstadoActividad(Agenda.EstadoActividad), cCom)
            End If

        Catch x As Exception
            cUtilMisc.LogExcepcionYAlert(Me, x, Me.cCom, "DynTabbuton_Click", Me, Me.MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a custom button's action on the item and form given: for its click here and, without a
    ''' postback, for ws/ajxproceso.ashx (cfdbuttonOnClickAsincrono). Resul runs its result
    ''' functions. Answers the error to show, empty when none.
    ''' </summary>
    Friend Shared Function EjecutarBotonPersonalizado(ByVal Aux As cWFProcesoAux_, ByVal ElBotonSeccion As cCatalogProcesoBoton, ByVal ElFormulario As cCatalogFormulario, ByVal Resul As cEjecutorDeFuncionesResultado_ParaUsarEnFormularios) As String
        ' It is shared, so it runs without a page instance, and the order of steps is fixed. First
        ' it writes an audit entry for the selection. If ValidarAccion rejects the action, it
        ' writes a second entry with the reason and returns that error. Otherwise it evaluates and
        ' runs the action and then passes the calculation's result functions to Resul.
        Dim LCalculo As cCalculo_Botones
        'Confirmamos su seguridad y acceso:
        Dim ElError As String = String.Empty

        ' This first entry records Aux.Formulario, while the rejection entry below records the
        ' ElFormulario argument.
        Call cAuditoria.LogAudit_Proceso_(Aux.pb_Com, Aux.pAgenda.Proceso, cAuditoria.eAuditoriaAccion.Seleccionaunaopcion, Nothing, Aux.Formulario, ElBotonSeccion.IdTipo, Nothing)

        If Not ElBotonSeccion.ValidarAccion(Aux.pAgenda, ElFormulario, ElError) Then
            Call cAuditoria.LogAudit_Proceso_(Aux.pb_Com, Aux.pAgenda.Proceso, cAuditoria.eAuditoriaAccion.Seleccionaunaopcion, Nothing, ElFormulario, ElBotonSeccion.IdTipo, "Accion rechazada:" & ElError)
            Return ElError
        End If


        'Si la Accion la puede ejecutar un Calculo de botones ahora si se ejecuta..
        'Y puede leer tb bbdds, ligarse al control...
        LCalculo = ElBotonSeccion.EvaluarYEjecutaraccion(Aux.pAgenda, ElFormulario, ElError)
        ' When no calculation comes back, the error set by EvaluarYEjecutaraccion is returned as
        ' is, and it may be empty.
        If LCalculo Is Nothing Then Return ElError

        'Ejecutamos sus funciones resultado
        Call Resul.EjecutarFuncionesResultado(LCalculo.FuncionesResultadoCalculo, ElError)
        ' Any error set while running the result functions is what the caller shows; empty means
        ' success.
        Return ElError
    End Function


#End Region

    'La idea es mostrar ese boton si contesta a alguna pregunta o hay alguna respuesta añadida (¬autor y fecha) y si tiene acceso.
    Protected Function SeDebenPonerLosBotonesDeGuardar() As Boolean

        'Sin control de proceso, salvar parece que no tiene sentido. salvo que le pongas un passthrough para que actue como button-select
        If Not Me.cCom.Habilitado("CONFIG_PROCESO_GUARDAR_SOLO_CON_CONTROL_PROCESO") Then Return True

        ' Checks run in order and the first match returns True. With
        ' CONFIG_PROCESO_GUARDAR_SOLO_CON_CONTROL_PROCESO disabled, the save buttons always show.
        ' With it enabled, False comes only for an existing process item without process control
        ' where none of the section conditions below hold.
        If EsProceso AndAlso TengoControlDelProceso Then Return True
        'Las 4 condiciones de arriba son para posibilitar una guardada en bolsa "dura" desde la lista 

        If EsNuevo Then Return True

        'Marks
        If Me.cCom.EsVisible("AGENDA_DOCUMENTOS") And Not Me.cCom.Habilitado("CONFIG_AGENDA_GUARDAR_ARCHIVOS_AL_INCORPORAR") Then Return True
        If Me.cCom.EsVisible("AGENDA_RESPUESTAS") And Not Me.cCom.Habilitado("CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR") Then Return True

        'Participantes
        'Una mierda esto de respuestas, marcas y demamas. El usuario puede desordenar sus secciones poniendolas
        'a primera vista. Todos los elementos inicialmente son opcionales... Volvemos a la norma la norma de antes.. Si puede guardar que guarde.
        'Hay veces que el usuario entra en una actividad y solo da curso, ni siquiera quiere anotar nada, lo quiere hectotar sin responder nada, 
        'pues ok
        If Me.cCom.EsVisible("AGENDA_PARTICIPANTES") And Me.cCom.EsVisible("AGENDA_PARTICIPANTES_NUEVO") And Not Me.cCom.Habilitado("CONFIG_AGENDA_GUARDAR_PARTICIPANTES_AL_INCORPORAR") Then Return True

        ' An item that is not a process always gets the save buttons, so only processes reach
        ' False.
        If Not EsProceso Then Return True

        Return False
    End Function

#Region "Acciones del proceso dinamicas"
    ''' <summary>
    ''' The default position is the header bar (Workflow). Whatever the resolved position,
    ''' ImageButtonAceptar_Click is attached only after the builder succeeded.
    ''' </summary>
    Public Sub ConstruirBotonAceptar(ByVal B As cCatalogProcesoBoton)

        If Not Me.SeDebenPonerLosBotonesDeGuardar() Then Exit Sub

        Dim Button As System.Web.UI.WebControls.Button, Div As System.Web.UI.HtmlControls.HtmlGenericControl, LCC As System.Web.UI.HtmlControls.HtmlGenericControl
        Div = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Button = New System.Web.UI.WebControls.Button
        ' If the position resolves to Workflow, the button goes to the header bar. Any
        ' other position puts it in the side list.
        If Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow) = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
            If Not ConstruirBotonBase(B, Div, Button, "guardarSalir", "cabecera_boton_guardar_salir.png", "cabecera_boton_guardar_salir_hover.png") Then Exit Sub
        Else
            LCC = ConstruirBotonBase_Lateral(B, Div, Button, "guardarSalir")
            If LCC Is Nothing Then Exit Sub
            Me.pContenedorAccionesProcesoLateral.Controls.Add(LCC)
        End If
        AddHandler Button.Click, AddressOf ImageButtonAceptar_Click
        ' Outside a process, any client script on the button is cleared, so a click posts back
        ' straight away.
        If Not Me.EsProceso Then Button.OnClientClick = String.Empty
    End Sub

    ''' <summary>
    ''' Unlike Aceptar, the default position here is Acciones, so the button goes to the side list
    ''' unless the resolved position is Workflow.
    ''' </summary>
    Public Sub ConstruirBotonGuardar(ByVal B As cCatalogProcesoBoton)

        If Not Me.SeDebenPonerLosBotonesDeGuardar() Then Exit Sub

        Dim Button As System.Web.UI.WebControls.Button, Div As System.Web.UI.HtmlControls.HtmlGenericControl, LCC As System.Web.UI.HtmlControls.HtmlGenericControl
        Button = New System.Web.UI.WebControls.Button
        Div = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        If Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones) = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
            If Not ConstruirBotonBase(B, Div, Button, "guardar", "cabecera_boton_guardar.png", "cabecera_boton_guardar_hover.png") Then Exit Sub
        Else
            LCC = ConstruirBotonBase_Lateral(B, Div, Button, "guardar")
            If LCC Is Nothing Then Exit Sub
            Me.pContenedorAccionesProcesoLateral.Controls.Add(LCC)
        End If
        AddHandler Button.Click, AddressOf ButtonGuardar_Click
    End Sub

    Public Sub ConstruirBotonRefrescar(ByVal B As cCatalogProcesoBoton)

        If Not Me.cCom.EsVisible("AGENDA_REFRESCAR") Then Exit Sub

        Dim Button As System.Web.UI.WebControls.Button, Div As System.Web.UI.HtmlControls.HtmlGenericControl, LCC As System.Web.UI.HtmlControls.HtmlGenericControl
        Div = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Button = New System.Web.UI.WebControls.Button

        ' The confirmation text is written into B before building, so both base builders read it
        ' through B.Msjconfirm and the refresh always asks first. This changes the B object passed
        ' in.
        B.Msjconfirm = "¬Al refrescar los cambios que no ha guardado se perderán"

        If Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow) = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
            'Si es en la cabecera----
            If Not ConstruirBotonBase(B, Div, Button, "refrescar", "cabecera_boton_refrescar.png", "cabecera_boton_refrescar_hover.png") Then Exit Sub
        Else
            'Si Esta visible y se puede poner en este momento
            LCC = ConstruirBotonBase_Lateral(B, Div, Button, "refrescar")
            If LCC Is Nothing Then Exit Sub
            Me.pContenedorAccionesProcesoLateral.Controls.Add(LCC)
        End If
        AddHandler Button.Click, AddressOf ImageButtonRefrescar_Click
    End Sub
    ''' <summary>
    ''' The mark button uses an HtmlInputButton with no server Click; its onclick toggles the
    ''' follow-up mark by AJAX without a postback. When the item is already marked, the title,
    ''' tooltip and icon are switched to the unmark versions before building.
    ''' </summary>
    Public Sub ConstruirBotonMarca(ByVal B As cCatalogProcesoBoton)

        If Not Me.cCom.EsVisible("LISTAACTIVIDADES_MARCASEGUIMIENTO") Then Exit Sub

        Dim ButtonRefrescarVisible_ As System.Web.UI.HtmlControls.HtmlInputButton, LCC As System.Web.UI.HtmlControls.HtmlGenericControl, DivInputRefrescarVis As System.Web.UI.HtmlControls.HtmlGenericControl
        Dim Marca As String, MarcaHover As String, comandojs As String
        ButtonRefrescarVisible_ = New HtmlInputButton
        DivInputRefrescarVis = New System.Web.UI.HtmlControls.HtmlGenericControl("span")

        Marca = "marcarseguimiento.gif" : MarcaHover = String.Empty
        If Me.Agenda.Marca Then
            B.Titulo = Me.cCom.GetWord("¬Quitar marca de seguimiento", Nothing)
            B.Tooltip = Me.cCom.GetWord("¬Quitar marca de seguimiento", Nothing)
            Marca = "desmarcarseguimiento.gif" : MarcaHover = String.Empty
        End If
        comandojs = String.Empty
        If Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow) = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
            If Not ConstruirBotonBase(B, DivInputRefrescarVis, ButtonRefrescarVisible_, "marca", Marca, MarcaHover) Then Exit Sub
            ' In the header bar the visible element's client id is the bar's ID, an underscore and
            ' the element ID, for example BarraPrincipal_marcaV. On success the script swaps its
            ' background image to r[1] and rebuilds its tooltip from r[4].
            Dim elbotonvisible As String = BarraPrincipal.ID & "_" & DivInputRefrescarVis.ID
            comandojs = "$('#" & elbotonvisible & "').css('background-image', ""url('""+r[1]+""')""); $('#" & elbotonvisible & "').tooltip('destroy'); $('#" & elbotonvisible & "').attr('title',r[4]); $('#" & elbotonvisible & "').tooltip();"

        Else
            LCC = ConstruirBotonBase_Lateral(B, DivInputRefrescarVis, ButtonRefrescarVisible_, "marca")
            If LCC Is Nothing Then Exit Sub
            Me.pContenedorAccionesProcesoLateral.Controls.Add(LCC)

            ' In the side list the plain ID is used. On success the anchor text becomes r[3] and
            ' the tooltip is rebuilt from r[4].
            Dim IdDiv As String = DivInputRefrescarVis.ID
            comandojs = "$('#" & IdDiv & "').text(r[3]); $('#" & IdDiv & "').tooltip('destroy'); $('#" & IdDiv & "').attr('title',r[4]); $('#" & IdDiv & "').tooltip();"

        End If
        ' The POST sends the session name as identif and has a 10000 ms timeout. A non-empty r[0]
        ' is shown as an error and skips the update, and transport errors go to TrataErrAjax with
        ' code AJ006.
        ButtonRefrescarVisible_.Attributes.Add("onclick", _
         "$.ajax({type:'POST',url:cUtilUrlPathName+'/ws/ajxtool.asmx/agendaMarca',contentType:'application/json; charset=utf-8',dataType:'json', data:JSON.stringify({identif:" & cUtilCadena.Str2JavascriptParametro(Me.pAux.vSesionName, "'") & "}), success: function(r) { r=Resd(r); if(r[0]){ alert(r[0],'Error:','error'); } else {" & comandojs & "} ; } ,  error:function(xhr){TrataErrAjax('AJ006',xhr);}, timeout:10000,async:true});")
    End Sub

    ''' <summary>
    ''' Only shown when AGENDA_ELIMINAR is visible and the user is the creator or a super
    ''' administrator. The confirmation text is forced into B as in the refresh button, so deletion
    ''' always asks first.
    ''' </summary>
    Public Sub ConstruirBotonEliminar(ByVal B As cCatalogProcesoBoton)

        If Not Me.cCom.EsVisible("AGENDA_ELIMINAR") Then Exit Sub
        If Not (Me.SoyElCreador Or Me.cCom.SUPERADMINISTRADOR) Then Exit Sub

        Dim LCC As HtmlGenericControl, Button As WebControls.Button, Div As HtmlGenericControl
        Div = New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Button = New System.Web.UI.WebControls.Button
        B.Msjconfirm = "¬Se va a eliminar la actividad. Esta operación no podra deshacerse"
        If Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones) = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
            If Not ConstruirBotonBase(B, Div, Button, "suprimir", "cabecera_boton_eliminar.png", "cabecera_boton_eliminar_hover.png") Then Exit Sub
        Else
            Button.ID = "BotonSuprimir"
            LCC = ConstruirBotonBase_Lateral(B, Div, Button, "suprimir")
            If LCC Is Nothing Then Exit Sub
            Me.pContenedorAccionesProcesoLateral.Controls.Add(LCC)
        End If
        AddHandler Button.Click, AddressOf ImageButtonEliminar_Click
    End Sub
#End Region

End Class
