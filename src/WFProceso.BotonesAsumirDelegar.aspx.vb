' Places the assume, delegate, add-delegate and close buttons of a workflow phase on the page,
' following the user's layout settings. The layout properties read the branch and action position
' settings through cCom on every access. From these they decide whether a button goes into a
' lateral container, the top or bottom branch bar, or the workflow header. Each builder first
' checks permission through Proceso, then builds the control with the ConstruirBotonBase helpers
' and adds it to the chosen container. It then sets a flag recording that the bar holds a visible
' control and wires the click handling. Showing the top bar runs Chincheta, which reads the
' top-bar flag, so the pin reflects only buttons flagged before that call.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports _Apunte
Imports _Comunes

Partial Public Class WFProceso
    Inherits System.Web.UI.Page

    'Preferencias del usuario con respecto al proceso

    Public ReadOnly Property PosicionBifurcaciones As cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones
        Get
            ' Each read converts the configuration string again, with nothing cached, so
            ' properties such as Bifurcaciones_Top query the setting more than once per
            ' evaluation.
            Return cSysConfiguracionWeb.PosicionBifurcaciones.Str2ePosicionBifurcaciones(cCom.Get_ConfigValue2("CONFIG_PROCESO_BIFIRCACIONES_POSICION"))
        End Get
    End Property

    ''' <summary>
    ''' Like PosicionBifurcaciones, this is re-read from configuration on each access.
    ''' </summary>
    Public ReadOnly Property PosicionAcciones As cSysConfiguracionWeb.PosicionAcciones.PosicionAcciones
        Get
            Return cSysConfiguracionWeb.PosicionAcciones.Str2ePosicionAcciones(cCom.Get_ConfigValue2("CONFIG_PROCESO_ACCIONES_POSICION"))
        End Get
    End Property

    ''' <summary>
    ''' A left layout overrides this setting: when branch buttons go to the lateral container,
    ''' neither the top nor the bottom bar is used.
    ''' </summary>
    Public ReadOnly Property Bifurcaciones_Top As Boolean
        Get
            If Bifurcaciones_Left Then Return False
            ' Ambas enables both bars, so for Ambas both Bifurcaciones_Top and
            ' Bifurcaciones_Bottom are True. For Arriba only Top is True. The non-short-circuit Or
            ' evaluates both comparisons, and each one reads the setting.
            Return PosicionBifurcaciones = cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Ambas Or PosicionBifurcaciones = cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Arriba
        End Get
    End Property

    ''' <summary>
    ''' Mirrors Bifurcaciones_Top, with Abajo in place of Arriba.
    ''' </summary>
    Public ReadOnly Property Bifurcaciones_Bottom As Boolean
        Get
            If Bifurcaciones_Left Then Return False
            Return PosicionBifurcaciones = cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Ambas Or PosicionBifurcaciones = cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Abajo
        End Get
    End Property

    ''' <summary>
    ''' True only when PosicionMenu equals Izquierda; every other left-side decision in this file
    ''' depends on it.
    ''' </summary>
    Public ReadOnly Property Secciones_Left As Boolean
        Get
            Return PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Izquierda
        End Get
    End Property

    ''' <summary>
    ''' Branch buttons follow the section layout: they go to the lateral container exactly when the
    ''' sections are on the left.
    ''' </summary>
    Public ReadOnly Property Bifurcaciones_Left As Boolean
        Get
            Return Secciones_Left
        End Get
    End Property

    ''' <summary>
    ''' Actions go left only when both conditions hold: the sections are on the left and the action
    ''' position is Izquierda. With sections elsewhere, the action setting is ignored.
    ''' </summary>
    Public ReadOnly Property Acciones_Left As Boolean
        Get
            If Secciones_Left Then
                Return PosicionAcciones = cSysConfiguracionWeb.PosicionAcciones.PosicionAcciones.Izquierda
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Default two-argument property that picks the section for a button. With Acciones_Left False
    ''' the answer is always Workflow. If B.Seccion is Defecto, or any value other than the three
    ''' accepted sections, the caller's DefSection is used. For example, with actions on the left,
    ''' B.Seccion = Acciones and DefSection = Acciones_Asumir_Delegar, the result is Acciones.
    ''' </summary>
    Default Public ReadOnly Property Acciones_Donde_XXX_TePongo(ByVal B As cCatalogProcesoBoton, ByVal DefSection As cCatalogProcesoBoton.eBotonSeccion) As cCatalogProcesoBoton.eBotonSeccion
        Get
            If Not Acciones_Left Then Return cCatalogProcesoBoton.eBotonSeccion.Workflow
            If B.Seccion = cCatalogProcesoBoton.eBotonSeccion.Defecto Then Return DefSection
            If B.Seccion = cCatalogProcesoBoton.eBotonSeccion.Acciones_Asumir_Delegar Or B.Seccion = cCatalogProcesoBoton.eBotonSeccion.Acciones Or B.Seccion = cCatalogProcesoBoton.eBotonSeccion.Workflow Then Return B.Seccion
            Return DefSection
        End Get
    End Property

    ''' <summary>
    ''' Sets the pin icon, its CSS class and the branch switch from the user preference. The pin is
    ''' only shown fixed when the top bar also has visible controls.
    ''' </summary>
    Public Sub Chincheta()
        '{{ Init Chincheta

        Dim enabledbydefault As Boolean = PreferenciasDeUsuario.DesplegarBifurcaciones

        ' bifurcaciones
        If p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = False Then enabledbydefault = False
        ' The extra "fijo" class and the fixed icon mark the bar as pinned open; otherwise the
        ' plain class and icon are used.
        If enabledbydefault Then
            PWProceso_chincheta.Attributes("class") = " PWBifurcaciones_Chincheta fijo "
            PWProceso_chincheta.Style("background-image") = "url(" & cAppIco.UrlIcoXNombre("cabecera_chincheta_fijo.png", cCom) & ")"
        Else
            PWProceso_chincheta.Attributes("class") = " PWBifurcaciones_Chincheta "
            PWProceso_chincheta.Style("background-image") = "url(" & cAppIco.UrlIcoXNombre("cabecera_chincheta.png", cCom) & ")"
        End If

        ' The switch state mirrors the pin, so the client script starts from the same value.
        menu_proceso_bifurcaciones_onoffswitch.Checked = enabledbydefault
        ' The client toggle receives the switch ID and pParamIdAgenda, so it can flip the same
        ' checkbox the server just set.
        PWProceso_chincheta.Attributes("onclick") = "ChinchetaOnOff('" & menu_proceso_bifurcaciones_onoffswitch.ID & "'," & pParamIdAgenda & ");"
        '}} End Chincheta
    End Sub

#Region "Botones"

#Region "Asumir"

    ''' <summary>
    ''' The left and top placements share the BotonBifurcacionAsumir instance, since those two cases
    ''' never occur together. The bottom bar, which can appear together with the top one, uses the
    ''' separate _Bottom instance.
    ''' </summary>
    Public Sub ConstruirBotonBifurcacionAsumir(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeAsumir(B) = False Then Exit Sub
        ' The confirmation text is set on B before any base builder receives it.
        B.Msjconfirm = "¬¿Desea asumir el control de la fase?"
        ' The session name is escaped as a JavaScript argument before it is concatenated into the
        ' call.
        Dim sAccionJS = "AsumirActividad(" & cUtilCadena.Str2JavascriptParametro(Me.pAux.vSesionName) & ");"

        If Bifurcaciones_Left Then
            Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
            ' The ID is fixed before building so the rendered element always has the same
            ' identifier.
            BotonBifurcacionAsumir.ID = "BotonbifurcacionAsumir"
            Dim c2 = ConstruirBotonBase_Lateral(B, c, BotonBifurcacionAsumir, "aumir")
            ' Flags and onclick are set only when the builder returned a control; a Nothing result
            ' leaves the page unchanged.
            If c2 IsNot Nothing Then
                pContenedorAsumirDelegarLateral.Controls.Add(c2)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left = True
                BotonBifurcacionAsumir.Attributes("onclick") = sAccionJS
            End If
        Else
            ' Top and bottom are checked independently, so with Ambas the button is built in both
            ' bars.
            If Bifurcaciones_Top Then
                HacerVisible_La_Barra_De_Bifurcaciones()
                BotonBifurcacionAsumir.ID = "BotonbifurcacionAsumir"
                Dim c = ConstruirBotonBifurcacionBase(B, BotonBifurcacionAsumir)
                ' Returning here also skips the bottom placement below.
                If c Is Nothing Then Exit Sub
                menu_proceso_bifurcaciones.Controls.Add(c)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = True
                BotonBifurcacionAsumir.Attributes("onclick") = sAccionJS
            End If

            If Bifurcaciones_Bottom Then
                BotonBifurcacionAsumir_Bottom.ID = "BotonbifurcacionAsumir_bottom"
                Dim c = ConstruirBotonBifurcacionBase(B, BotonBifurcacionAsumir_Bottom)
                If c IsNot Nothing Then
                    menu_proceso_bifurcaciones_bottom.Controls.Add(c)
                    p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom = True
                    BotonBifurcacionAsumir_Bottom.Attributes("onclick") = sAccionJS
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The header-or-lateral version of the assume button, with Acciones_Asumir_Delegar as the
    ''' section used when the button names none.
    ''' </summary>
    Public Sub ConstruirBotonAsumir(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeAsumir(B) = False Then Exit Sub
        B.Msjconfirm = "¬¿Desea asumir el control de la fase?"
        Dim sAccionJS = "AsumirActividad(" & cUtilCadena.Str2JavascriptParametro(Me.pAux.vSesionName) & ");"
        Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonAsumir As New HtmlInputButton

        Select Case Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones_Asumir_Delegar)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                ' ConstruirBotonBase reports failure by returning False; leaving here means the
                ' onclick below is never assigned.
                If Not ConstruirBotonBase(B, c, BotonAsumir, "asumir", "cabecera_boton_asumir.png", "cabecera_boton_asumir_hover.png") Then Exit Sub
            Case Else
                Dim c2 As HtmlControls.HtmlGenericControl = ConstruirBotonBase_Lateral(B, c, BotonAsumir, "asumir")
                If c2 Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(c2)
        End Select
        ' The button is an HtmlInputButton, so the click is handled entirely by the client-side
        ' AsumirActividad call.
        BotonAsumir.Attributes("onclick") = sAccionJS
    End Sub

    ''' <summary>
    ''' Outside a process nothing is built; otherwise the answer comes from Proceso for this
    ''' particular button.
    ''' </summary>
    Protected Function pComprobarSiConstruirBotonDeAsumir(ByVal B As cCatalogProcesoBoton) As Boolean
        If EsProceso = False Then Return False
        pComprobarSiConstruirBotonDeAsumir = Proceso.ElUsuarioActualPuedeAsumir(B)
    End Function

#End Region

#Region "Delegar"


    ''' <summary>
    ''' Same layout logic as the assume branch button. Unlike that method, the left placement here
    ''' uses ConstruirBotonBifurcacionBase directly, and click handling is wired through the shared
    ''' helper in mode "D".
    ''' </summary>
    Protected Sub ConstruirBotonBifurcacionDelegar(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeDelegar(B) = False Then Exit Sub
        If Bifurcaciones_Left Then
            BotonBifurcacionDelegar.ID = "BotonBifurcacionDelegar"
            Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionDelegar)
            If c2 IsNot Nothing Then
                pContenedorAsumirDelegarLateral.Controls.Add(c2)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left = True
                ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionDelegar, "D")
            End If
        Else
            If Bifurcaciones_Top Then
                HacerVisible_La_Barra_De_Bifurcaciones()
                BotonBifurcacionDelegar.ID = "BotonBifurcacionDelegar"
                Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionDelegar)
                If c2 Is Nothing Then Exit Sub
                menu_proceso_bifurcaciones.Controls.Add(c2)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = True
                ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionDelegar, "D")
            End If

            If Bifurcaciones_Bottom Then
                BotonBifurcacionDelegar_Bottom.ID = "BotonBifurcacionDelegar_bottom"
                Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionDelegar_Bottom)
                If c2 IsNot Nothing Then
                    menu_proceso_bifurcaciones_bottom.Controls.Add(c2)
                    p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom = True
                    ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionDelegar_Bottom, "D")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Wires a delegate-type button in one of two ways, chosen by
    ''' CONFIG_SELECTOR_DE_EMPLEADOS_MODO, which defaults to "classic".
    ''' </summary>
    Protected Sub ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(ByVal B As cCatalogProcesoBoton, ByVal BotonDelegarHidden As System.Web.UI.WebControls.Button, modo As String)

        ' In "autocomplete" mode the click stays on the client. It shows the participant modal,
        ' stores modo in data-partmode, and fills the title and text from the localized Titulo and
        ' Tooltip. It focuses the input once the modal is shown and returns false so no postback
        ' occurs.
        If cCom.Get_ConfigValue2String("CONFIG_SELECTOR_DE_EMPLEADOS_MODO", "classic") = "autocomplete" Then
            BotonDelegarHidden.OnClientClick = "dv=document.getElementById('MdlActMdContentPart').style.display='block'; " & _
               " $('#MdlActMdPart_Tit').attr('data-partmode','" & modo & "').text(" & cUtilCadena.Str2JavascriptParametro(cCom.GetWord(B.Titulo, Nothing), "'") & ")" & _
               "; " &
               " $('#TitleNuevoComoParticipante').text(" & cUtilCadena.Str2JavascriptParametro(cCom.GetWord(B.Tooltip, Nothing), "'") & ")" & _
               "; " & _
            "$('#MdlActMdPart').on('shown.bs.modal',function(){$('#TxtNuevoComoParticipante').focus();});" & _
            " $('#MdlActMdPart').modal(); return false;"
        Else
            ' Any modo other than "D" gets the add-delegate handler. Because the handler is
            ' attached at runtime, the button must be rebuilt and wired again on the postback for
            ' its Click event to be raised.
            If modo = "D" Then
                AddHandler BotonDelegarHidden.Click, AddressOf ImageButtonDelegar_Click
            Else
                AddHandler BotonDelegarHidden.Click, AddressOf ImageButtonAniadirDelegado_Click
            End If
            ' Shows the waiting screen; since nothing returns false, the postback then proceeds to
            ' the server handler.
            BotonDelegarHidden.OnClientClick = "javascript:PantallaEnEspera('');"
        End If
    End Sub

    ''' <summary>
    ''' Uses a server Button rather than an HtmlInputButton so the classic mode can post back to
    ''' ImageButtonDelegar_Click.
    ''' </summary>
    Public Sub ConstruirBotonDelegar(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeDelegar(B) = False Then Exit Sub
        B.Msjconfirm = "¬¿Desea delegar el control de la fase?"
        Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonDelegar As New Button

        Select Case Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones_Asumir_Delegar)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not ConstruirBotonBase(B, c, BotonDelegar, "delegar", "cabecera_boton_delegar.png", "cabecera_boton_delegar_hover.png") Then Exit Sub
            Case Else
                Dim c2 As HtmlControls.HtmlGenericControl = ConstruirBotonBase_Lateral(B, c, BotonDelegar, "delegar")
                If c2 Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(c2)
        End Select
        ' Wiring happens after placement, on both the header and lateral paths, but is skipped
        ' when either builder failed.
        ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonDelegar, "D")
    End Sub

    Protected Function pComprobarSiConstruirBotonDeDelegar(ByVal B As cCatalogProcesoBoton) As Boolean
        If EsProceso = False Then Return False
        pComprobarSiConstruirBotonDeDelegar = Proceso.ElUsuarioActualPuedeDelegar(B)
    End Function
#End Region

#Region "AniadirDelegado"

    ''' <summary>
    ''' Mirrors ConstruirBotonBifurcacionDelegar, except that the helper is called with mode "AD",
    ''' which selects the add-delegate handler or the modal's "AD" mode.
    ''' </summary>
    Protected Sub ConstruirBotonBifurcacionAniadirDelegado(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeAniadirDelegado(B) = False Then Exit Sub
        If Bifurcaciones_Left Then
            BotonBifurcacionAniadirDelegado.ID = "BotonBifurcacionAniadirDelegado"
            Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionAniadirDelegado)
            If c2 IsNot Nothing Then
                pContenedorAsumirDelegarLateral.Controls.Add(c2)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left = True
                ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionAniadirDelegado, "AD")
            End If
        Else
            If Bifurcaciones_Top Then
                HacerVisible_La_Barra_De_Bifurcaciones()
                BotonBifurcacionAniadirDelegado.ID = "BotonBifurcacionAniadirDelegado"
                Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionAniadirDelegado)
                If c2 Is Nothing Then Exit Sub
                menu_proceso_bifurcaciones.Controls.Add(c2)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = True
                ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionAniadirDelegado, "AD")
            End If

            If Bifurcaciones_Bottom Then
                BotonBifurcacionAniadirDelegado_Bottom.ID = "BotonBifurcacionAniadirDelegado_bottom"
                Dim c2 = ConstruirBotonBifurcacionBase(B, BotonBifurcacionAniadirDelegado_Bottom)
                If c2 IsNot Nothing Then
                    menu_proceso_bifurcaciones_bottom.Controls.Add(c2)
                    p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom = True
                    ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonBifurcacionAniadirDelegado_Bottom, "AD")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Header-or-lateral add-delegate button; unlike assume and delegate, it sets no confirmation
    ''' message of its own.
    ''' </summary>
    Public Sub ConstruirBotonAniadirDelegado(ByVal B As cCatalogProcesoBoton)
        If pComprobarSiConstruirBotonDeAniadirDelegado(B) = False Then Exit Sub
        Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonAniadirDelegado As New Button

        Select Case Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones_Asumir_Delegar)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not ConstruirBotonBase(B, c, BotonAniadirDelegado, "aniadirdelegado", "cabecera_boton_aniadirdeleg.png", "cabecera_boton_aniadirdeleg_hover.png") Then Exit Sub
            Case Else
                Dim c2 As HtmlControls.HtmlGenericControl = ConstruirBotonBase_Lateral(B, c, BotonAniadirDelegado, "aniadirdelegado")
                If c2 Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(c2)
        End Select
        ConstruirBotonBifurcacionDelegarAniadirDelegado_Aux(B, BotonAniadirDelegado, "AD")
    End Sub

    ''' <summary>
    ''' Same gate as the other builders, asking Proceso whether the current user may add a delegate
    ''' for this button.
    ''' </summary>
    Protected Function pComprobarSiConstruirBotonDeAniadirDelegado(ByVal B As cCatalogProcesoBoton) As Boolean
        If EsProceso = False Then Return False
        pComprobarSiConstruirBotonDeAniadirDelegado = Proceso.ElUsuarioActualPuedeAniadirDelegado(B)
    End Function
#End Region

    ''' <summary>
    ''' The close button needs no permission check. Its section defaults to Workflow, so it stays in
    ''' the header unless B names a lateral section and actions are on the left.
    ''' </summary>
    Public Sub ConstruirBotonCancelar(ByVal B As cCatalogProcesoBoton)
        Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonSalir As New HtmlInputButton

        Select Case Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow)
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not ConstruirBotonBase(B, c, BotonSalir, "cerrar", "cabecera_boton_salir.png", "cabecera_boton_salir_hover.png") Then Exit Sub
            Case Else
                Dim c2 As HtmlControls.HtmlGenericControl = ConstruirBotonBase_Lateral(B, c, BotonSalir, "cerrar")
                If c2 Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(c2)
        End Select


        ' The two booleans are written as the literals true and false so the generated JavaScript
        ' call is valid.
        BotonSalir.Attributes("onclick") =
            "javascript:WFProceso_close(" & cUtilCadena.Str2JavascriptParametro(Me.pAux.vSesionName, "'") & "," & IIf(pAbiertoEnNuevaVentana, "true", "false") & "," & IIf(AbiertoDesdeToken, "true", "false") & ")"
        Dim tx_confirm = cCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing)

        ' The unsaved-changes confirmation is placed on the wrapping span rather than the button.
        ' It takes BotonSalir.ID as read at this point, after the base builders have run.
        c.Attributes("onclick") = cUtilMisc.ConfirmarCambiosAntesDeEjecutarXId(cCom, "INFO_Tocado", tx_confirm, Nothing, B.MsjconfirmType, BotonSalir.ID, Nothing, True)

    End Sub

#End Region

    ''' <summary>
    ''' Reveals the top bar and its toggle, then refreshes the pin. Callers run this before flagging
    ''' their own button, so Chincheta sees only buttons added earlier.
    ''' </summary>
    Public Sub HacerVisible_La_Barra_De_Bifurcaciones()
        cuartaBarra.Style("display") = "block"
        btn_bifurcaciones.Style("display") = "inline"
        Chincheta()
    End Sub



End Class
