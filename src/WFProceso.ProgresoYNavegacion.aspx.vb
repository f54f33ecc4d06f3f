' Builds parts of the process page: the documents, follow-up and responses section tabs, the
' progress indicator, and the print, previous and next buttons. Each builder first checks a
' visibility key through cCom.EsVisible and returns early when it is hidden. Otherwise it passes
' the button definition B to shared builders (ConstruirSeccionBase, ConstruirBotonBase or
' ConstruirBotonBase_Lateral). Acciones_Donde_XXX_TePongo decides whether a button goes in the
' Workflow header or in pContenedorAccionesProcesoLateral. Both progress variants clear
' INFOProgress and read Proceso's percentage, final phase, deadline and Semaforo. The navigation
' buttons build a WFProceso.aspx?Id= link and register it with cCom.CrearCredencial.
Imports _Apunte
Imports _Comunes

Partial Public Class WFProceso
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Adds the documents tab. Popup content is attached only when AGENDA_DOCUMENTOS_NUEVO is
    ''' visible and the menu is a side tab; in every other case Nothing is passed to
    ''' ConstruirSeccionBase.
    ''' </summary>
    Public Sub ConstruirSeccionArchivos(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Web.UI.Control)
        If Not cCom.EsVisible("AGENDA_DOCUMENTOS") Then Exit Sub
        Dim POPUPVisualización As Web.UI.HtmlControls.HtmlGenericControl = Nothing
        If cCom.EsVisible("AGENDA_DOCUMENTOS_NUEVO") Then
            If Me.PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.TabLateral Then
                POPUPVisualización = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
                ' The existing side actions container is moved inside a new div, and that div
                ' becomes the popup content for the tab.
                POPUPVisualización.Controls.Add(Me.pContenedorAccionesDocumentoLateral)
                pContenedorAccionesDocumentoLateral.ID = "menu_proceso_secciones__documentos"
            End If
        End If
        ' IIf evaluates both branches, so the file counters are always read; when
        ' AGENDA_CONTADOR_DOCUMENTOS is hidden, only the value passed is replaced by 0.
        ConstruirSeccionBase(B, CONSTabButtonActividadArch, "javascript:Visualizacion_Actividad(this);", IIf(cCom.EsVisible("AGENDA_CONTADOR_DOCUMENTOS"), pAux.ContadorDeArchivos, 0), _
            IIf(cCom.EsVisible("AGENDA_CONTADOR_DOCUMENTOS"), pAux.ContadorDeArchivosSinLeer, 0), ControlPadre, POPUPVisualización)
    End Sub

    ''' <summary>
    ''' Follow-up tab: it has no counters and no popup content, only the shared client script that
    ''' shows the section.
    ''' </summary>
    Public Sub ConstruirSeccionSeguimiento(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Web.UI.Control)
        If Not cCom.EsVisible("AGENDA_SEGUIMIENTO") Then Exit Sub

        ConstruirSeccionBase(B, CONSTabButtonSeguimiento, "javascript:Visualizacion_Actividad(this);", 0, 0, ControlPadre, Nothing)
    End Sub

    Public Sub ConstruirSeccionRespuestas(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Web.UI.Control)
        If Not cCom.EsVisible("AGENDA_RESPUESTAS") Then Exit Sub
        Dim POPUPVisualización As Web.UI.HtmlControls.HtmlGenericControl = Nothing
        ' Unlike the documents tab, the responses popup does not depend on a separate creation
        ' key, only on the side tab layout.
        If Me.PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.TabLateral Then
            POPUPVisualización = New System.Web.UI.HtmlControls.HtmlGenericControl("div")
            POPUPVisualización.Controls.Add(Me.pContenedorAccionesRespuestaLateral)
            pContenedorAccionesRespuestaLateral.ID = "menu_proceso_secciones__respuestas"
        End If
        ' The click script shows the section and then calls AsncRespuestas. The session name and
        ' the current response are both escaped by Str2JavascriptParametro as single-quoted
        ' JavaScript literals, so quotes in them cannot break the script.
        ConstruirSeccionBase(B, CONSTabButtonRespuestas, "javascript:Visualizacion_Actividad(this); AsncRespuestas(" + cUtilCadena.Str2JavascriptParametro(pAux.vSesionName, "'") + "," + cUtilCadena.Str2JavascriptParametro(Me.WUCResponderActividad.Respuesta, "'") + ")", IIf(cCom.EsVisible("AGENDA_CONTADOR_RESPUESTAS"), pAux.ContadorDeRespuestas, 0), _
            IIf(cCom.EsVisible("AGENDA_CONTADOR_RESPUESTAS"), pAux.ContadorDeRespuestasSinLeer, 0), ControlPadre, POPUPVisualización)
    End Sub
    ''' <summary>
    ''' Generar la Barra de Progrés
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CargarBarraProgreso()
        ' Progress is shown only for processes. It also requires the side tab layout and the
        ' AGENDA_PROCESO_PROGRESO key; otherwise INFOProgress is left untouched and only the knob
        ' variant is ever rendered here.
        If Not EsProceso Then Exit Sub
        If Me.PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.TabLateral Then
            If cCom.EsVisible("AGENDA_PROCESO_PROGRESO") Then
                CargarBarraProgreso_Knob()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renders the percentage as a nested div bar and then appends state classes. For example,
    ''' PorcentajeCompletado 40 gives width 40% and text "40%".
    ''' </summary>
    Public Sub CargarBarraProgreso_Barra()
        INFOProgress.Controls.Clear()
        Dim ahora As Date = cCom.BaseDatos.Now
        Dim vDivTopContainer As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim vDiv As New System.Web.UI.HtmlControls.HtmlGenericControl("div")
        Dim Porcentaje As Integer = Proceso.PorcentajeCompletado

        'Version NUEVA
        INFOProgress.Controls.Add(vDivTopContainer)
        ' Removing the inline display rule makes the container visible when it was hidden by an
        ' inline style.
        INFOProgress.Style.Remove("display")
        INFOProgress.Attributes("class") = " progress "
        vDivTopContainer.Controls.Add(vDiv)
        vDivTopContainer.Attributes("class") = " progress "
        vDiv.Attributes("class") = " progress-bar PWProgressBar "
        vDiv.InnerText = Porcentaje.ToString & "%"
        vDiv.Style("width") = Porcentaje.ToString & "%"
        vDiv.Attributes("role") = "progressbar "
        vDiv.Attributes("aria-valuenow") = CInt(Proceso.PorcentajeCompletado)
        vDiv.Attributes("aria-valuemin") = "0"
        vDiv.Attributes("aria-valuemax") = "100"
        ' For a final phase the bar gets class fin. When CatalogTipoFinal equals 1 it is forced to
        ' 100% with class ok and aria-valuenow set to Niveles; any other value keeps the real
        ' percentage and adds ko.
        If Proceso.CatalogFase(False).EsFinal Then
            vDiv.Attributes("class") &= " fin "
            If Proceso.CatalogFase(False).CatalogTipoFinal = 1 Then
                vDiv.Attributes("aria-valuenow") = Proceso.CatalogProceso.Niveles
                vDiv.InnerText = "100%"
                vDiv.Attributes("class") &= " ok "
                vDiv.Style("width") = "100%"
            Else
                vDiv.Attributes("class") &= " ko "
            End If
            ' Finished processes compare their end time with the deadline, and open ones compare
            ' database time with it. The test is strictly greater, so finishing exactly at the
            ' deadline counts as enTiempo.
            If Proceso.FechaHoraFinal.Fecha > Proceso.FechaHoraCaducidadlProceso.Fecha Then
                vDiv.Attributes("class") &= " caducado "
            Else
                vDiv.Attributes("class") &= " enTiempo "
            End If
        Else
            If (ahora > Proceso.FechaHoraCaducidadlProceso.Fecha) Then
                vDiv.Attributes("class") &= " caducado "
            Else
                vDiv.Attributes("class") &= " enTiempo "
            End If
        End If
        ' Semaforo classes are appended in both the final and the open case, so one bar can carry
        ' both caducado and faseEnTiempo. A Semaforo value outside these three adds no class.
        Select Case Proceso.Semaforo
            Case cProceso.eSemaforo.Verde
                vDiv.Attributes("class") &= " faseEnTiempo "
            Case cProceso.eSemaforo.Amarillo
                vDiv.Attributes("class") &= " faseAviso "
            Case cProceso.eSemaforo.Rojo
                vDiv.Attributes("class") &= " faseCaducada "
        End Select
    End Sub


    ''' <summary>
    ''' Renders the progress as a read-only jQuery Knob input. The knob scripts are added to the
    ''' page header, and a document-ready script styles the dial and animates it from 0 to the
    ''' percentage.
    ''' </summary>
    Public Sub CargarBarraProgreso_Knob()
        INFOProgress.Controls.Clear()
        Header.Controls.Add(cUtilMisc.fAux_HeaderScript("./JsLibs/knob/jquery.knob.js", Session.SessionID))
        Header.Controls.Add(cUtilMisc.fAux_HeaderScript("./JsLibs/knob/knob.js", Session.SessionID))
        INFOProgress.Style.Remove("display")
        Dim vControl As New System.Web.UI.HtmlControls.HtmlGenericControl("input")
        vControl.ID = "INFOProgress_knob"
        INFOProgress.Controls.Add(vControl)
        vControl.Attributes("class") = "xknob"
        vControl.Attributes("data-width") = "100"
        vControl.Attributes("data-height") = "100"
        vControl.Attributes("data-displayInput") = "true"
        vControl.Attributes("readOnly") = "true"
        vControl.Attributes("dynamicDraw") = "true"
        ' The input starts at 0 so the client animation can count up to Porcentaje instead of
        ' jumping straight to it.
        vControl.Attributes("value") = "0"
        Dim ahora As Date = cCom.BaseDatos.Now
        Dim Porcentaje As Integer = Proceso.PorcentajeCompletado
        Dim C1 = "#009EE5"
        Dim C2 = "#86C82D"
        Dim C3 = "#FDBD2C"
        Dim C4 = "#C8175E"
        ' C5 is the colour the dial uses. It keeps C1 only for an open process whose Semaforo
        ' matches none of the three cases below.
        Dim C5 As String = C1
        ' A final phase ignores Semaforo and chooses only between late (C4) and on time (C2). An
        ' open process follows Semaforo; for example, Amarillo gives C3.
        If Proceso.CatalogFase(False).EsFinal Then
            If Proceso.FechaHoraFinal.Fecha > Proceso.FechaHoraCaducidadlProceso.Fecha Then
                C5 = C4
            Else
                C5 = C2
            End If
        Else
            Select Case Proceso.Semaforo
                Case cProceso.eSemaforo.Verde
                    C5 = C2
                Case cProceso.eSemaforo.Amarillo
                    C5 = C3
                Case cProceso.eSemaforo.Rojo
                    C5 = C4
            End Select
        End If
        'inputColor para aro blanco
        Dim o As String = "" &
        "$(document).ready(function(){ " &
        " $('.xknob').knob({" &
        "'fgColor':'" & C5 & "'," &
        "'inputColor':'" & C5 & "'," &
        "'thickness':.1 , 'change': function(v) { console.log(v); }, 'draw': function() { $(this.i).val(this.cv + '%');} " &
        "}); " &
        "$('.xknob').animate({value: " & Porcentaje.ToString & "}, { duration: 1000, easing:'swing',   progress: function()  {  $(this).val(Math.round(this.value)).trigger('change'); }  }) " &
        "});"
        ' The script is appended to the page's controls. It uses the same colour for the arc and
        ' the text, draws the value with a trailing '%', and animates over 1000 ms, rounding each
        ' step and triggering change so the dial redraws.
        Me.Page.Controls.Add(cUtilMisc.fAux_Script(o))
    End Sub

    ''' <summary>
    ''' Adds the print button. Workflow placement uses the header builder with its images. Any other
    ''' section uses the side builder, and its result is added to the side actions container.
    ''' </summary>
    Public Sub ConstruirBotonImprimir(ByVal B As cCatalogProcesoBoton)
        If Not cCom.EsVisible("AGENDA_IMPRIMIR") Then Exit Sub
        Dim POPUPVisualización As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonVisualización As New Web.UI.WebControls.Button
        Dim BotonSeccion As cCatalogProcesoBoton.eBotonSeccion = Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones)
        Select Case BotonSeccion
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                ' A False or Nothing result exits before the click handler is wired, so that
                ' button gets no server Click handling.
                If Not Me.ConstruirBotonBase(B, POPUPVisualización, BotonVisualización, "imprimir", "cabecera_boton_print.png", "cabecera_boton_print_hover.png") Then Exit Sub
            Case Else
                Dim Tmp As System.Web.UI.HtmlControls.HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, POPUPVisualización, BotonVisualización, "imprimir")
                If Tmp Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(Tmp)
        End Select
        '''''Botones del Servidor

        AddHandler BotonVisualización.Click, AddressOf ImageButtonImprimir_Click


    End Sub


    ''' <summary>
    ''' Needs both the visibility key and a non-null IdAnterior; without a previous entry no button
    ''' is built.
    ''' </summary>
    Public Sub ConstruirBotonAnterior(ByVal B As cCatalogProcesoBoton)
        If Not cCom.EsVisible("AGENDA_ANTERIOR") OrElse cUtilCadena.IsNull(pAux.pAgenda.IdAnterior) Then
            Exit Sub
        End If
        Dim Href As String
        Dim POPUPVisualización As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonVisualización As New Web.UI.HtmlControls.HtmlInputButton
        Dim BotonSeccion As cCatalogProcesoBoton.eBotonSeccion = Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones)
        ' The tooltip is set on B before B is handed to the base builders.
        B.Tooltip = cCom.GetWord("¬Anterior", Nothing) & ": " & pAux.pAgenda.Anterior.Descripcion_
        Select Case BotonSeccion
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not Me.ConstruirBotonBase(B, POPUPVisualización, BotonVisualización, "anterior", "cabecera_boton_anterior.png", "cabecera_boton_anterior_hover.png") Then Exit Sub
            Case Else
                Dim Tmp As System.Web.UI.HtmlControls.HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, POPUPVisualización, BotonVisualización, "anterior")
                If Tmp Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(Tmp)
        End Select
        ' The value is lowercased and trimmed; only "_tab" adds an extra empty argument to
        ' AbrirVentanaTruncada.
        Dim AbrirNuevaVentanaAbrirSiguientes As String = cCom.Get_ConfigValue2String("CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA", String.Empty).ToLower.Trim
        Href = "WFProceso.aspx?Id=" & pAux.pAgenda.IdAnterior
        ' In a separate window the span opens the target through AbrirVentanaTruncada and returns
        ' false. Otherwise a confirmation keyed on INFO_Tocado runs first, and the hidden button
        ' performs the navigation. For example, IdAnterior 57 gives
        ' "WFProceso.aspx?Id=57&navigate=1".
        If pAbiertoEnNuevaVentana Then
            POPUPVisualización.Attributes("onclick") = "javascript:AbrirVentanaTruncada('" & Href & "','Proceso_" & pAux.pAgenda.IdAnterior & "'" & IIf(AbrirNuevaVentanaAbrirSiguientes = "_tab", ",''", String.Empty) & "); return false;"
        Else
            Dim MsjSinGuardarCambios As String = cCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing)
            POPUPVisualización.Attributes("onclick") = cUtilMisc.ConfirmarCambiosAntesDeEjecutarXId(cCom, "INFO_Tocado", MsjSinGuardarCambios, Nothing, B.MsjconfirmType, BotonVisualización.ID, Nothing, True)
            Href += "&navigate=1"
            BotonVisualización.Attributes("onclick") = "location.href=" & cUtilCadena.Str2JavascriptParametro(Href, "'") & ";"
        End If
        ' The credential is created after Href is final, so it includes &navigate=1 when the same
        ' window is used.
        cCom.CrearCredencial(Href, "")
    End Sub

    ''' <summary>
    ''' Adds the next button, which links to one follow-up entry or opens a menu when there are
    ''' several.
    ''' </summary>
    Public Sub ConstruirBotonSiguiente(ByVal B As cCatalogProcesoBoton)
        If Not cCom.EsVisible("AGENDA_SIGUIENTE") Then
            Exit Sub
        End If
        Dim Siguientes As Collection = pAux.pAgenda.Siguientes(False)
        ' Nothing or an empty collection builds no button.
        If Siguientes Is Nothing OrElse Siguientes.Count <= 0 Then Exit Sub
        Dim POPUPVisualización As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
        Dim BotonVisualización As New Web.UI.HtmlControls.HtmlInputButton
        Dim BotonSeccion As cCatalogProcesoBoton.eBotonSeccion = Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Acciones)
        ' The title and tooltip use the plural label for more than one entry and append the count;
        ' for example, three entries give "(3)".
        B.Titulo = cUtilCaracteresEspeciales.INDICADOR_INICIOBLOQUE & IIf(Siguientes.Count > 1, "¬Siguientes", "¬Siguiente") & cUtilCaracteresEspeciales.INDICADOR_FINBLOQUE & " (" & Siguientes.Count & ")"
        B.Tooltip = cUtilCaracteresEspeciales.INDICADOR_INICIOBLOQUE & IIf(Siguientes.Count > 1, "¬Siguientes", "¬Siguiente") & cUtilCaracteresEspeciales.INDICADOR_FINBLOQUE & " (" & Siguientes.Count & ")"
        Select Case BotonSeccion
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                If Not Me.ConstruirBotonBase(B, POPUPVisualización, BotonVisualización, "siguiente", "cabecera_boton_siguiente.png", "cabecera_boton_siguiente_hover.png") Then Exit Sub
            Case Else
                Dim Tmp As System.Web.UI.HtmlControls.HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, POPUPVisualización, BotonVisualización, "siguiente")
                If Tmp Is Nothing Then Exit Sub
                pContenedorAccionesProcesoLateral.Controls.Add(Tmp)
        End Select
        Dim AbrirNuevaVentanaAbrirSiguientes As String = cCom.Get_ConfigValue2String("CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA", String.Empty).ToLower.Trim

        ' Collection indexes start at 1, so Siguientes(1) is the only entry. Here a new window is
        ' also chosen when CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA is enabled, which the previous
        ' button does not check.
        If Siguientes.Count = 1 Then
            Dim IdProceso As String = CType(Siguientes(1), cAgenda).IdAgenda
            Dim Href As String = "WFProceso.aspx?Id=" & IdProceso
            If pAbiertoEnNuevaVentana Or cCom.Habilitado("CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA") Then
                POPUPVisualización.Attributes("onclick") = "javascript:AbrirVentanaTruncada('" & Href & "','Proceso_" & IdProceso & "' " & IIf(AbrirNuevaVentanaAbrirSiguientes = "_tab", ",''", String.Empty) & " ); return false;"
            Else
                Dim MsjSinGuardarCambios As String = cCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing)
                POPUPVisualización.Attributes("onclick") = cUtilMisc.ConfirmarCambiosAntesDeEjecutarXId(cCom, "INFO_Tocado", MsjSinGuardarCambios, Nothing, B.MsjconfirmType, BotonVisualización.ID, Nothing, True)
                Href += "&navigate=1"
                BotonVisualización.Attributes("onclick") = "location.href=" & cUtilCadena.Str2JavascriptParametro(Href, "'") & ";"
            End If
            POPUPVisualización.Attributes("title") = cCom.GetWord("¬Siguiente", Nothing) & ": " & CType(Siguientes(1), cAgenda).Descripcion_
            cCom.CrearCredencial(Href, "")
        Else
            ' With several entries, each one is added to the TabMenuButtonSiguienteDD dropdown,
            ' and clicking the span shows that menu instead of navigating.
            POPUPVisualización.Attributes("title") = cCom.GetWord("¬Siguientes", Nothing)
            Dim Item As cAgenda
            For Each Item In Siguientes
                cAuxProceso.Agenda_AddSiguienteS(cCom, Item, Me.TabMenuButtonSiguienteDD, pAbiertoEnNuevaVentana, AbrirNuevaVentanaAbrirSiguientes)
            Next
            If BotonSeccion = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
                POPUPVisualización.Attributes("onclick") = "javascript:MostrarMenu(this,'TabMenuButtonSiguiente',event); return false;"
            Else
                POPUPVisualización.Attributes("onclick") = "javascript:MostrarMenu(this,'TabMenuButtonSiguiente',event); return false;"
            End If
        End If
    End Sub
End Class
