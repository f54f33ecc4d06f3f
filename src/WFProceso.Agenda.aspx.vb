' Loads an agenda entry into this page's form, either as a fresh entry (CargarAgendaNuevo) or from
' storage by id (CargarAgenda), and emits the browser scripts the form needs. Both loaders create
' a new cAgenda in pAux.pAgenda, which the other methods here then read. The loaders therefore
' have to run before pCargarAgendaComun, CargaComboProyectos and ConstruirBuscadorDeClientes.
' Stored date and time values go through cUtilMisc.TimezoneSistema_A_TimeZoneUsuario before
' display, so the user sees them in their own time zone. Editability of the header fields and the
' client/project search follows ActividadSoloLectura.
Imports _Apunte
Imports _Comunes
Imports _UtilLDAP
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class WFProceso

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Rebuilds the reply toolbar and, when needed, queues the script that loads the replies.
    ''' Clearing the container first keeps repeated calls from stacking duplicate buttons.
    ''' </summary>
    Protected Sub CargarRespuestas()
        'Cargar las Respuestas
        DivVistaProcResp_controles.Controls.Clear()
        ' No buttons are shown unless the AGENDA_RESPUESTAS visibility key is on. Each button is
        ' added only when its target element exists in the left section menu, so a button never
        ' points at a missing element.
        If cCom.EsVisible("AGENDA_RESPUESTAS") Then
            Dim btnnotificarcreador As HtmlControls.HtmlGenericControl = Nothing
            Dim btnnotificar As HtmlControls.HtmlGenericControl = Nothing

            If Not menu_proceso_secciones_left Is Nothing Then
                If Not cUtilMisc.MyFindControl(menu_proceso_secciones_left, "responderALL") Is Nothing Then

                    ' This span is only a visible proxy: its onclick fires a click on the menu
                    ' element with id responderALL, so the real action stays on that element.
                    btnnotificarcreador = New HtmlControls.HtmlGenericControl("span")
                    btnnotificarcreador.Attributes.Add("class", " btn btn-default PWButton " & " dangerous ")
                    btnnotificarcreador.Attributes.Add("onclick", "$('#responderALL').click();")
                    btnnotificarcreador.InnerText = cCom.GetWord("¬Notificar a todos", Nothing)
                    btnnotificarcreador.Attributes.Add("title", cCom.GetWord("¬Responder con aviso a todos los participantes", Nothing))
                    btnnotificarcreador.Style.Add("margin-right", "30px")
                    DivVistaProcResp_controles.Controls.Add(btnnotificarcreador)
                End If
                If Not cUtilMisc.MyFindControl(menu_proceso_secciones_left, "responderCRE") Is Nothing Then

                    ' Proxy for the responderCRE menu element. The default label is replaced below
                    ' when AGENDA_RESPUESTAS_NOTIFICAR is visible.
                    btnnotificar = New HtmlControls.HtmlGenericControl("span")
                    btnnotificar.Attributes.Add("class", " btn btn-default PWButton ")
                    btnnotificar.Attributes.Add("onclick", "$('#responderCRE').click();")
                    btnnotificar.InnerText = cCom.GetWord("¬Responder", Nothing)
                    btnnotificar.Style.Add("margin-right", "30px")
                    If cCom.EsVisible("AGENDA_RESPUESTAS_NOTIFICAR") Then
                        btnnotificar.InnerText = cCom.GetWord("¬Notificar a interesados", Nothing)
                        btnnotificar.Attributes.Add("title", cCom.GetWord("¬Responder con aviso solo al creador e interesados ", Nothing))
                    End If
                    DivVistaProcResp_controles.Controls.Add(btnnotificar)
                End If
            End If
        End If
        ' Replies are requested on the first load, or on a postback whose stored tab state is the
        ' replies tab. Any other postback leaves the reply area empty.
        If HiddenVistaProcMemoriaEstado.Value = CONSTabButtonRespuestas Or Not IsPostBack Then

            ' The generated script calls AsncRespuestas only if the controls div is visible in the
            ' browser. The session name and the reply text are escaped as single-quoted JavaScript
            ' arguments.
            Dim ScriptStrRPaux As String = "if ($('#" & DivVistaProcResp_controles.ID & "').is(':Visible')) {" & "AsncRespuestas(" & cUtilCadena.Str2JavascriptParametro(pAux.vSesionName, "'") & "," & cUtilCadena.Str2JavascriptParametro(WUCResponderActividad.Respuesta, "'") & ");}"
            DivVistaProcResp_respuestas.Controls.Add(cUtilMisc.fAux_Script(ScriptStrRPaux))
        End If

    End Sub


    Protected Sub recursiveInnerHtmlControl(ByVal ControlO As Control, ByVal controlD As Control)
        For Each ctrl As Control In ControlO.Controls

        Next
    End Sub


    ''' <summary>
    ''' Prepares a fresh, unsaved entry. Its creator is the current employee, its date and time are
    ''' the server's current time, and its duration is the default for its type. Values from pMacro
    ''' are then copied in when a template was loaded. Any exception is logged and shown as an alert
    ''' on the page body, so a partial load can remain on screen.
    ''' </summary>
    Protected Sub CargarAgendaNuevo(ByVal IdAgenda As String, _
                                    ByVal TipoAgenda As eCatalogAgenda, _
                                    ByVal TipoProceso As String)
        Try

            pAux.pAgenda = New cAgenda(cCom)

            pAux.pAgenda.Creador = cCom.MiEmpleadoObject

            pAux.pAgenda.Tipo = TipoAgenda

            ' Date.Now is written directly in the user's formats, with no time-zone conversion,
            ' unlike the stored values shown by CargarAgenda.
            TFecha.Value = Date.Now.ToString(cCom.FormatoFecha)
            THoraHM.Value = Date.Now.ToString(cCom.FormatoHora)

            pAux.pAgenda.DuracionEstimada = cCom.CatalogAgenda.MinutosPredefinidosXtipo(pAux.pAgenda.Tipo)
            ' Minutes are shown as HH:MM. For example, 95 minutes gives Truncate(95/60)=1 and 95
            ' Mod 60=35, which displays as 01:35.
            TDurEstimadaHM.Value = Format(Math.Truncate(pAux.pAgenda.DuracionEstimada / 60), "00") & ":" & Format(pAux.pAgenda.DuracionEstimada Mod 60, "00")

            TAsunto.Value = String.Empty
            ' pMacro is set only by CargarMacro, so that call must come first for the template's
            ' activity, client, project, mode and subject to be used.
            If Not pMacro Is Nothing Then
                pAux.pAgenda.IdActividad = pMacro.IdActividad
                pAux.pAgenda.IdCliente = pMacro.IdCliente
                pAux.pAgenda.IdProyecto = pMacro.IdProyecto
                pAux.pAgenda.Modo = pMacro.Modo
                pAux.pAgenda.Asunto = pMacro.Asunto

                TAsunto.Value = pMacro.Asunto

                ' When the template gives a project but no client, the client is taken from that
                ' project so the two stay consistent.
                If pAux.pAgenda.IdProyecto <> "" And pAux.pAgenda.IdCliente = "" Then
                    pAux.pAgenda.IdCliente = pAux.pAgenda.Proyecto.IdCliente
                End If
            End If

            CargarComboCreador()

            ' Process entries are started through NuevoProceso with the requested process type
            ' before their own loader runs. Other entries go straight to Agenda2Web.
            If EsProceso Then
                pAux.pAgenda.NuevoProceso(TipoProceso)
                CargarProcesoNuevo()
            Else
                Agenda2Web()
            End If

            CargarListaParticipantes()
            CargarListaArchivos()

        Catch ex As System.Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarAgendaNuevo", Me, "MyBody")
        End Try

    End Sub


    ''' <summary>
    ''' Loads a template by id. An empty id leaves pMacro as it was, and a load error is only logged
    ''' and alerted.
    ''' </summary>
    Protected Sub CargarMacro(ByVal aIdMacro As String)
        Try
            If aIdMacro <> "" Then
                pMacro = New cMacroAgenda(cBD)
                pMacro.LoadXId(aIdMacro)
            End If
        Catch ex As System.Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarMacro", Me, "MyBody")
        End Try

    End Sub


    ''' <summary>
    ''' Loads an existing entry and fills the header fields. The current user is made a participant
    ''' when needed, and the entry is marked as viewed.
    ''' </summary>
    Protected Sub CargarAgenda(ByVal IdAgenda As String)
        Try

            pAux.pAgenda = New cAgenda(cCom)

            ' Only a cCIBException from LoadXId leads to a redirect and ends the method. Any other
            ' exception reaches the outer handler, which alerts and leaves the page in place.
            Try
                pAux.pAgenda.LoadXId(IdAgenda)
            Catch ex As cCIBException
                cUtilMisc.LogExcepcionYRedirect(Me, ex, cCom, "CargarAgenda", Me)
                Exit Sub
            End Try

            'Siempre ha de existir en este caso.
            'BUG ENLACE MAIL: Si no existe el usuario LOGUEADO nos lo añadimos a la ficha de agenda.
            If pAux.pAgenda.ParticipanteActual Is Nothing Then
                ' The setting is trimmed and lower-cased before matching. "never" redirects with
                ' the entry and contract ids in the message, while "ask" and "always" both add the
                ' user. Any other value does nothing, which leaves ParticipanteActual empty for
                ' the rest of the method.
                Select Case cCom.Get_ConfigValue2("CONFIG_AGENDA_INCORPORAR_A_AGENDA").ToLower.Trim
                    Case "never" 'No añadir nunca
                        TrataErrorRedirect(cCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing) & "[" & pAux.pAgenda.IdAgenda & "(" & cCom.MiContratoId & ")]")
                        Exit Sub
                    Case "ask", "always" 'Añadelo
                        pAux.pAgenda.AniadirComoParticipanteAlUsuarioActual()
                End Select
            Else
                If Not IsPostBack Then
                    ' Captured only on the first load, so postbacks keep the date of the previous
                    ' visit rather than the one recorded during this session.
                    pAux.Fecha_AnteriorAcceso = New cCIBFecha(Agenda.ParticipanteActual.FUltAcc)
                End If
            End If

            pParamTipoAgenda = pAux.pAgenda.Tipo

            Dim bSoloLectura As Boolean = (ActividadSoloLectura)

            ' The stored date and hour are joined into one date-time and converted to the user's
            ' time zone before being split back into the date and hour boxes.
            Dim tzLlamada As cCIBFechaHora = New cCIBFechaHora(pAux.pAgenda.Fecha.Anio, pAux.pAgenda.Fecha.Mes, pAux.pAgenda.Fecha.Dia, _
                                                                               pAux.pAgenda.Hora.Hora, pAux.pAgenda.Hora.Minuto)
            tzLlamada = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(tzLlamada, cCom)
            TFecha.Value = tzLlamada.ToString(cCom.FormatoFecha)
            ' Set only when still empty, so a schedule date already held in pAux is not
            ' overwritten on reload.
            If pAux.Fecha_Horario.IsNothing Then
                pAux.Fecha_Horario = New cCIBFecha(tzLlamada, "dd/MM/yyyy", Nothing)
            End If

            THoraHM.Value = tzLlamada.ToString(cCom.FormatoHora)
            TDurEstimadaHM.Value = Format(Math.Truncate(pAux.pAgenda.DuracionEstimada / 60), "00") & ":" & Format(pAux.pAgenda.DuracionEstimada Mod 60, "00")
            TAsunto.Value = pAux.pAgenda.Asunto

            CargarComboCreador()


            If EsProceso Then
                CargarProceso()
            Else
                Agenda2Web()
            End If

            ' A user who is not a participant, and was not added above, has no row to mark.
            If pAux.pAgenda.ParticipanteActual IsNot Nothing Then pAux.pAgenda.ParticipanteActual.Visto = True  'Me lo he leido, queda como visto
            ' Called even when the user is not a participant, since it receives the whole entry
            ' rather than one participant row.
            cAuxProceso.MarcarcomoVisto(pAux.pAgenda, Me, True)

        Catch ex As System.Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarAgenda(" & IdAgenda & ")", Me, "MyBody")
        End Try

    End Sub


    ''' <summary>
    ''' Refreshes the entry's modification date and renders it in the user's time zone. The label is
    ''' left unchanged when the entry has no modification date.
    ''' </summary>
    Protected Sub pAuxActualizar_FechaDeActualizacion()
        pAux.pAgenda.Actualizar_FechaDeActualizacion()
        If Not pAux.pAgenda.Fact.IsNothing Then
            Dim Fact As cCIBFechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(pAux.pAgenda.Fact, cCom)
            LFactAct.InnerHtml = "<span runat='server' style='display:block; '>" & cCom.GetWord("¬Modificado", Nothing) & "</span><span class='form-control PWTextBox PWTextBoxDisabled'>" & Fact.Fecha.ToString(cCom.FormatoFechaHora) & "</span>"
        End If
    End Sub


    ''' <summary>
    ''' Fills the created, modified and last-access labels, then switches the header fields between
    ''' editable and read-only. Last it sets the status field and its dropdown.
    ''' </summary>
    Protected Sub pCargarAgendaComun()
        If Not pAux.pAgenda.FNew.IsNothing Then
            Dim FNew As cCIBFechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(pAux.pAgenda.FNew, cCom)
            LFactNew.InnerHtml = "<span runat='server' style='display:block; '>" & cCom.GetWord("¬Creado", Nothing) & "</span><span class='form-control PWTextBox  PWTextBoxDisabled'>" & FNew.Fecha.ToString(cCom.FormatoFechaHora) & " - " & Agenda.Creador.NombreCompleto & "</span>"
        End If

        pAuxActualizar_FechaDeActualizacion()

        If Not pAux.pAgenda.FUltAcc.IsNothing Then
            Dim FUltAcc As cCIBFechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(pAux.pAgenda.FUltAcc, cCom)
            ' This label's content is appended rather than replaced, unlike the created and
            ' modified labels above.
            LFactUAcc.InnerHtml += "<span runat='server' style='display:block; '>" & cCom.GetWord("¬Ult.Acceso", Nothing) & "</span><span class='form-control PWTextBox  PWTextBoxDisabled'>" & FUltAcc.Fecha.ToString(cCom.FormatoFechaHora) & "</span>"
        Else
            LFactUAcc.Style("display") = "none"
        End If

        Dim bSoloLectura As Boolean = (ActividadSoloLectura)

        ' The schedule pattern contains the [SUSTITUIRXCONTROL] marker, which is replaced below
        ' with each box's id so one pattern serves both the hour and the duration dropdowns.
        Dim sHorarioEdicion_Schedule_HTML_PATTERN As String = cUtilMisc.Util_HorarioList(cCom)
        If Not bSoloLectura Then
            TFecha.Style("display") = "inline"
            THoraHM.Attributes.Remove("readonly")
            TDurEstimadaHM.Attributes.Remove("readonly")
            TAsunto.Attributes.Remove("readonly")
            TFecha.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "
            THoraHMCONT.Attributes("class") = " form-control PWTextBox "
            TDurEstimadaHMCONT.Attributes("class") = " form-control PWTextBox "
            TAsunto.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "
            TxtListCliente.Attributes("class") = " form-control PWTextBox  PWTextBoxObligatorio "

            TFecha.Attributes("onchange") = "ActualizarHorario('" & Agenda.IdAgenda & "');"
            ' Changing the hour or duration recomputes the schedule for this entry and flags the
            ' form as touched. Changing only the date recomputes the schedule without that flag.
            If CabeceraAgenda_Requiere_Indicar_Horas Then
                THoraHM.Attributes("onchange") = "ActualizarHorario('" & Agenda.IdAgenda & "'); ElControlHaSidoTocado('INFO_Tocado');"
                TDurEstimadaHM.Attributes("onchange") = "ActualizarHorario('" & Agenda.IdAgenda & "'); ElControlHaSidoTocado('INFO_Tocado');"

                THoraHMDD.InnerHtml = sHorarioEdicion_Schedule_HTML_PATTERN.Replace("[SUSTITUIRXCONTROL]", THoraHM.ID)
                TDurEstimadaHMDD.InnerHtml = sHorarioEdicion_Schedule_HTML_PATTERN.Replace("[SUSTITUIRXCONTROL]", TDurEstimadaHM.ID)

                THoraHMCONT.Attributes("data-toggle") = "dropdown"
                TDurEstimadaHMCONT.Attributes("data-toggle") = "dropdown"
            Else
                ' Hidden here when hours are not required, but it can be shown again below when
                ' time zones are to be displayed.
                THoraHMDDTtipTZ.Style("display") = "none"
            End If

            WFProceso_DivDatosActividad.Controls.Add(cUtilMisc.fAux_Script(cUtilMisc.Script_Para_ActivarDatepicker(cCom, TFecha.ClientID))) 'BUG 1680

            cUtilMisc.faux_AddMaskLibrary(Me)
            ' Both boxes are masked to four digits as 00:00, matching the HH:MM text written by
            ' the loaders.
            WFProceso_DivDatosActividad.Controls.Add(cUtilMisc.fAux_Script((" $('#" & THoraHM.ID & "').mask('00:00'); $('#" & TDurEstimadaHM.ID & "').mask('00:00');")))
            THoraHM.Attributes("placeholder") = "__:__"
            TDurEstimadaHM.Attributes("placeholder") = "__:__"
        Else
            TFecha.Disabled = True
            ' Only reached when read-only is true, so the attribute is added with that true value.
            THoraHM.Attributes.Add("readonly", bSoloLectura)
            THoraHMCONT.Attributes.Remove("data-toggle")
            TDurEstimadaHMCONT.Attributes.Remove("data-toggle")
            TDurEstimadaHM.Attributes.Add("readonly", bSoloLectura)
            TxtListCliente.Disabled = True
            TAsunto.Attributes.Add("readonly", bSoloLectura)

            TFecha.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
            THoraHMCONT.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
            TDurEstimadaHMCONT.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
            TAsunto.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
            TxtListCliente.Attributes("class") = " form-control PWTextBox  PWTextBoxDisabled "
        End If

        ' The tooltip finds its date and hour boxes through the data-ctdt and data-cthr
        ' attributes, so both must be set before the tooltip script is activated.
        If CabeceraAgenda_Requiere_Indicar_Horas_VerTimezones Then
            THoraHMDDTtipTZ.Style.Remove("display")
            THoraHMDDTtipTZ.Attributes("data-ctdt") = TFecha.ID
            THoraHMDDTtipTZ.Attributes("data-cthr") = THoraHM.ID
            THoraHMDDTtipTZ.Attributes("class") = " PWiconoCss  viewTZ "
            cControlCampoFechaBase.pJquery_ActivarTooltipTmezone(Me)
        End If

        ' When hours are not required, the hour and duration blocks are hidden and disabled
        ' together, whatever the read-only state.
        If Not CabeceraAgenda_Requiere_Indicar_Horas Then
            THoraHMCONT.Style("display") = "none"
            THoraHM.Disabled = True

            txtDatosActiv_DuracionEstimadaBQ.Style("display") = "none"
            TDurEstimadaHMCONT.Style("display") = "none"
            TDurEstimadaHM.Disabled = True
        End If

        ' Status is never typed. The box shows the translated status name with that status's icon
        ' as its background.
        SelDatosActiv_Estado.Attributes("readonly") = True
        SelDatosActiv_Estado.Value = cCom.GetWord(cAgenda.strXEstadoActividad(Agenda.EstadoActividad), Nothing)
        SelDatosActiv_Estado.Attributes("class") &= " PWiconoCss text"
        SelDatosActiv_Estado.Style("background-image") = cAppIco.CSSUrlIcoXId_html(cAgenda.IcoXEstadoActividad(Agenda.EstadoActividad), cCom)

        Dim sListaEA As String
        ' An empty list greys out the status box and removes data-toggle so no dropdown opens.
        ' Otherwise the list becomes the dropdown content.
        sListaEA = cAuxProceso.CargarLista_EstadosActividad(Agenda)
        If cUtilCadena.IsNull(sListaEA) Then
            SelDatosActiv_EstadoCONT.Attributes("class") &= " PWTextBoxDisabled "
            SelDatosActiv_EstadoCONT.Attributes.Remove("data-toggle")
        Else
            SelDatosActiv_EstadoDD.InnerHtml = sListaEA
        End If

    End Sub

    ''' <summary>
    ''' Builds the jQuery UI autocomplete for the client box from a template whose bracketed markers
    ''' are replaced below. The container is cleared first so only one copy of the script is
    ''' emitted. In read-only mode the method stops after clearing, leaving the box without search.
    ''' </summary>
    Private Sub ConstruirBuscadorDeClientes(ByVal SL As Boolean)
        Try
            Script_ListCliente.Controls.Clear()

            If SL Then Exit Sub

            ' In the script, text typed without choosing an item is searched again on change.
            ' Exactly one match is selected automatically. Otherwise the box is restored from the
            ' hidden copy and a no-match tooltip is shown for a set time. Leaving the box also
            ' restores it, and search requests call the server synchronously and parse the
            ' returned value.
            Dim ScriptStr As String = " if(document.getElementById('[SUSTITUIRXID_EDITCONTROL]')) $('#[SUSTITUIRXID_EDITCONTROL]').autocomplete({ " & vbCrLf &
                                      " source: function (request, callback) {" & vbCrLf &
                                      "    var searchParam = request.term; " & vbCrLf &
                                      "    AUtocompletesource_[SUSTITUIRXID](searchParam, callback); " & vbCrLf &
                                      "    }," & vbCrLf &
                                      "classes:{'ui-autocomplete':'agenda'}," & vbCrLf &
                                      "delay:[SUSTITUIRXDELAY]," & vbCrLf &
                                      "autoFocus:[SUSTITUIRXAUTOFOCUS]," & vbCrLf &
                                      "minLength:[SUSTITUIRXMINLENGTH]," & vbCrLf &
                                      "focus: function (event, ui) {event.preventDefault();}, " & vbCrLf &
                                      "select: function (event, ui) { " & vbCrLf &
                                      "    event.preventDefault();" & vbCrLf &
                                      "    AUtocompleteselect_[SUSTITUIRXID](ui.item.value, ui.item.label); " & vbCrLf &
                                      "}, " & vbCrLf &
                                      "change: function (event, ui) {" & vbCrLf &
                                      "    AUtocompletechange_[SUSTITUIRXID](ui,this.value);" & vbCrLf &
                                      "    }" & vbCrLf &
                                      "}).data('ui-autocomplete')._renderItem = AutocompleteRender_[SUSTITUIRXID];" & vbCrLf &
                                      " function AUtocompletesource_[SUSTITUIRXID](query, callback) { " & vbCrLf &
                                      "   AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf &
                                      "   var myobj = AUtocompletesearch_[SUSTITUIRXID](query);" & vbCrLf &
                                      "   callback(myobj);" & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AUtocompletesearch_[SUSTITUIRXID](query) { " & vbCrLf &
                                      "   AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf &
                                      "   var idvsesion=document.getElementById('HiddenCurrentValueFormXPage').value;" & vbCrLf &
                                      "   var r = [SUSTITUIRXAUTOCOMPLETE_AJAX_SOURCE_FUNCTION](query,[SUSTITUIR_X_NOMBREFORMULARIO],[SUSTITUIR_X_ID],idvsesion,[SUSTITUIR_X_NBCAMPO]);" & vbCrLf &
                                      "   var myobj = eval('(' + r.value + ')');" & vbCrLf &
                                      "   return myobj;" & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AUtocompletechange_[SUSTITUIRXID](ui,query) { " & vbCrLf &
                                      "    AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf &
                                      "    if (!ui.item) {" & vbCrLf &
                                      "        if (query && query != '') {" & vbCrLf &
                                      "           var mysearch = AUtocompletesearch_[SUSTITUIRXID](query);" & vbCrLf &
                                      "           if (mysearch.length == 1) {" & vbCrLf &
                                      "               ui.item=mysearch;" & vbCrLf &
                                      "               AUtocompleteselect_[SUSTITUIRXID](mysearch[0].value,mysearch[0].label) " & vbCrLf &
                                      "           }" & vbCrLf &
                                      "           else {" & vbCrLf &
                                      "               AUtocompleteReestablecer_[SUSTITUIRXID]()" & vbCrLf &
                                      "               try { $('#[SUSTITUIRXID_TOOLTIPCONTROL]').attr('title', query + ' ' + [SUSTITUIR_X_NOMATCH_MENSAJE])" & vbCrLf &
                                      "               $('#[SUSTITUIRXID_TOOLTIPCONTROL]').attr('data-placement', 'bottom')" & vbCrLf &
                                      "               $('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('show');} catch(ex){}" & vbCrLf &
                                      "               AutocompleteErrorTimeOut_[SUSTITUIRXID]=window.setTimeout(AUtocompleteHideTooltip_[SUSTITUIRXID], [SUSTITUIR_X_TIME_NOMATCH_MENSAJE]);" & vbCrLf &
                                      "           }" & vbCrLf &
                                      "        }" & vbCrLf &
                                      "        else {  AUtocompleteReestablecer_[SUSTITUIRXID](); } " & vbCrLf &
                                      "   }" & vbCrLf &
                                      "   else { AUtocompleteReestablecer_[SUSTITUIRXID](); }" & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AUtocompleteselect_[SUSTITUIRXID](value,label) { " & vbCrLf &
                                      "    AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID]() " & vbCrLf &
                                      "    var idvsesion=document.getElementById('HiddenCurrentValueFormXPage').value;" & vbCrLf &
                                      "    var error = [SUSTITUIRXAUTOCOMPLETE_AJAX_SELECTED_FUNCTION](value,label,[SUSTITUIR_X_NOMBREFORMULARIO],[SUSTITUIR_X_ID],idvsesion,[SUSTITUIR_X_NBCAMPO]);" & vbCrLf &
                                      "    AUtocompleteReestablecer_[SUSTITUIRXID]();" & vbCrLf &
                                      "    if (error.value == '' || error.value == null) { [SUSTITUIRXSI_SELECTEDOK] }" & vbCrLf &
                                      "    else { [SUSTITUIRXSI_SELECTEDKO] }" & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AUtocompleteHideTooltip_[SUSTITUIRXID]() { " & vbCrLf &
                                      "    try {$('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('hide'); " & vbCrLf &
                                      "    $('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('destroy');} catch(ex){} " & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AUtocompleteReestablecer_[SUSTITUIRXID]() { [SUSTITUIRXREESTABLECER] }" & vbCrLf &
                                      " function AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID]() { " & vbCrLf &
                                      "    if (AutocompleteErrorTimeOut_[SUSTITUIRXID]) { clearTimeout(AutocompleteErrorTimeOut_[SUSTITUIRXID]);}" & vbCrLf &
                                      "    try {$('#[SUSTITUIRXID_EDITCONTROL]').tooltip('hide'); " & vbCrLf &
                                      "    $('#[SUSTITUIRXID_EDITCONTROL]').tooltip('destroy');} catch(ex){} " & vbCrLf &
                                      "}" & vbCrLf &
                                      " function AutocompleteRender_[SUSTITUIRXID](ul,item) { " & vbCrLf &
                                      "   if(item.active) {  var parate=0 ;} " & vbCrLf &
                                      "   else {  var parate=0 ;} " & vbCrLf &
                                      "   return $('<li>').append('<div class="" PWAutocompleteItem '+ (item.active?' active ':' error ') + (item.exist?' exist ':'') + ' "">'+item.label+'</div>').appendTo(ul);" & vbCrLf &
                                      vbCrLf &
                                      "}" & vbCrLf &
                                      " var AutocompleteErrorTimeOut_[SUSTITUIRXID]=null; " & vbCrLf &
                                      " $('#[SUSTITUIRXID_EDITCONTROL]').focusout(function(){AUtocompleteReestablecer_[SUSTITUIRXID]();})"

            ' Both success and failure branches of the select handler become empty blocks, so the
            ' result of the server call does not change the page.
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXSI_SELECTEDOK]", " ")

            ScriptStr = ScriptStr.Replace("[SUSTITUIRXSI_SELECTEDKO]", String.Empty)
            ' Restoring copies TxtListClienteAux back into the visible box, so that hidden field
            ' holds the last accepted text.
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXREESTABLECER]", " $('#" & TxtListCliente.ID & "').val($('#" & TxtListClienteAux.ID & "').val()); ")
            'Cambios en los valores para que este en Linea.
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXID]", "ListCliente")
            ' Marker order does not matter here, because each marker ends in a closing bracket:
            ' [SUSTITUIRXID] cannot match inside [SUSTITUIRXID_EDITCONTROL]. The edit box also
            ' serves as the tooltip target.
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXID_EDITCONTROL]", TxtListCliente.ID)
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXID_TOOLTIPCONTROL]", TxtListCliente.ID)
            ScriptStr = ScriptStr.Replace("[SUSTITUIR_X_NOMBREFORMULARIO]", "''")
            ' When the entry has no client, the script receives the empty JavaScript literal.
            ' Otherwise the client id is inserted as it is stored.
            ScriptStr = ScriptStr.Replace("[SUSTITUIR_X_ID]", IIf(cUtilCadena.IsNull(pAux.pAgenda.IdCliente), "''", pAux.pAgenda.IdCliente))
            ScriptStr = ScriptStr.Replace("[SUSTITUIR_X_NBCAMPO]", "''")
            ScriptStr = ScriptStr.Replace("[SUSTITUIR_X_NOMATCH_MENSAJE]", cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Valor no encontrado", Nothing), "'"))
            ' Timings are in milliseconds: the no-match tooltip stays for 3000 ms, and a search
            ' waits 500 ms after typing stops. A search starts only from 3 characters, and the
            ' first suggestion gets focus.
            ScriptStr = ScriptStr.Replace("[SUSTITUIR_X_TIME_NOMATCH_MENSAJE]", 3000)
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXDELAY]", 500)
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXAUTOFOCUS]", IIf(True, "true", "false"))
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXMINLENGTH]", 3)
            ' Suggestions and selection are handled by the project list and project select
            ' functions, so the box searches projects shown with their client.
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXAUTOCOMPLETE_AJAX_SOURCE_FUNCTION]", "autocompleteUiProyectList")
            ScriptStr = ScriptStr.Replace("[SUSTITUIRXAUTOCOMPLETE_AJAX_SELECTED_FUNCTION]", "autocompleteProyecto_Select")

            Script_ListCliente.Controls.Add(cUtilMisc.fAux_Script(ScriptStr))
        Catch ex As System.Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ConstruirBuscadorDeClientes", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the entry's project in the search box, or clears the box when there is none, and then
    ''' rebuilds the search script. The hidden copy receives the same text so the restore step has a
    ''' value to return to.
    ''' </summary>
    Private Sub CargaComboProyectos()
        If Agenda.Proyecto Is Nothing Then
            DropDownListProyecto.Value = String.Empty
            TxtListCliente.Value = String.Empty
            TxtListClienteAux.Value = String.Empty
        Else
            DropDownListProyecto.Value = Agenda.IdProyecto
            TxtListCliente.Value = Agenda.Proyecto.NombreClienteYProyecto
            TxtListClienteAux.Value = TxtListCliente.Value
        End If
        ConstruirBuscadorDeClientes(ActividadSoloLectura)
    End Sub

End Class
