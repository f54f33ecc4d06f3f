' Fills the process page's side sections and its embedded form on the server. The participants,
' documents and follow-up loaders each return early unless their section is visible. They add
' proxy buttons that click existing items of the left menu and leave list rendering to
' cAuxProceso. Participants also get a generated jQuery UI autocomplete script that searches for
' and adds people through two page AJAX functions. CargarProceso picks the form to show from
' hidden bifurcation fields or the current phase, decides read-only mode, and loads it through
' pAuxCargarFormulario; pAux.UltimoFormuladoMostrado lets a later call tell whether the form
' changed, and pAuxDesCargarFormulario resets that state.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports _Apunte
Imports _Comunes
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports _UtilLDAP
Imports System.Web.HttpServerUtility
Imports System.Web
Partial Class WFProceso
    Inherits System.Web.UI.Page

#Region "Autocomplete Confirmación"

#Region "Autocomplete Participantes"

    ''' <summary>
    ''' Builds the participant-search autocomplete as one script template with bracketed
    ''' placeholders and fills them in. It then replaces whatever ScrNuevoComoParticipante held, so
    ''' calling it again leaves a single copy. The generated search is synchronous: the AJAX source
    ''' function's result is evaluated as an object literal and handed straight to the jQuery UI
    ''' callback.
    ''' </summary>
    Sub AutoCompleteParticipantesyDelegarScript()
        ' Client flow: typing at least the minimum length runs a search, and picking an item calls
        ' the selected function. Leaving the box with typed text but no pick reruns the search and
        ' auto-selects only when exactly one match comes back; otherwise the box is cleared and a
        ' no-match tooltip shows for a timed period. The focusout handler clears the box through
        ' the restore function.
        Dim script As String = " if(document.getElementById('[SUSTITUIRXID_EDITCONTROL]')) $('#[SUSTITUIRXID_EDITCONTROL]').autocomplete({ " & vbCrLf & _
                " source: function (request, callback) {" & vbCrLf & _
                "    var searchParam = request.term; " & vbCrLf & _
                "    AUtocompletesource_[SUSTITUIRXID](searchParam, callback); " & vbCrLf & _
                "    }," & vbCrLf & _
                "classes:{'ui-autocomplete':'agenda'}," & vbCrLf & _
                "delay:[SUSTITUIRXDELAY]," & vbCrLf & _
                "autoFocus:[SUSTITUIRXAUTOFOCUS]," & vbCrLf & _
                "minLength:[SUSTITUIRXMINLENGTH]," & vbCrLf & _
                "focus: function (event, ui) {event.preventDefault();}, " & vbCrLf & _
                "select: function (event, ui) { " & vbCrLf & _
                "    event.preventDefault();" & vbCrLf & _
                "    AUtocompleteselect_[SUSTITUIRXID](ui.item.value, ui.item.label); " & vbCrLf & _
                "}, " & vbCrLf & _
                "change: function (event, ui) {" & vbCrLf & _
                "    AUtocompletechange_[SUSTITUIRXID](ui,this.value);" & vbCrLf & _
                "    }" & vbCrLf & _
                "}).data('ui-autocomplete')._renderItem = AutocompleteRender_[SUSTITUIRXID];" & vbCrLf & _
                " function AUtocompletesource_[SUSTITUIRXID](query, callback) { " & vbCrLf & _
                "   AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf & _
                "   var myobj = AUtocompletesearch_[SUSTITUIRXID](query);" & vbCrLf & _
                "   callback(myobj);" & vbCrLf & _
                "}" & vbCrLf & _
                " function AUtocompletesearch_[SUSTITUIRXID](query) { " & vbCrLf & _
                "   AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf & _
                "   var idvsesion=document.getElementById('HiddenCurrentValueFormXPage').value;" & vbCrLf & _
                "   var r = [SUSTITUIRXAUTOCOMPLETE_AJAX_SOURCE_FUNCTION](query,[SUSTITUIR_X_NOMBREFORMULARIO],[SUSTITUIR_X_ID],idvsesion,[SUSTITUIR_X_NBCAMPO]);" & vbCrLf & _
                "   var myobj = eval('(' + r.value + ')');" & vbCrLf & _
                "   return myobj;" & vbCrLf & _
                "}" & vbCrLf & _
                " function AUtocompletechange_[SUSTITUIRXID](ui,query) { " & vbCrLf & _
                "    AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID](); " & vbCrLf & _
                "    if (!ui.item) {" & vbCrLf & _
                "        if (query && query != '') {" & vbCrLf & _
                "           var mysearch = AUtocompletesearch_[SUSTITUIRXID](query);" & vbCrLf & _
                "           if (mysearch.length == 1) {" & vbCrLf & _
                "               ui.item=mysearch;" & vbCrLf & _
                "               AUtocompleteselect_[SUSTITUIRXID](mysearch[0].value,mysearch[0].label) " & vbCrLf & _
                "           }" & vbCrLf & _
                "           else {" & vbCrLf & _
                "               AUtocompleteReestablecer_[SUSTITUIRXID]()" & vbCrLf & _
                "               try { $('#[SUSTITUIRXID_TOOLTIPCONTROL]').attr('title', query + ' ' + [SUSTITUIR_X_NOMATCH_MENSAJE])" & vbCrLf & _
                "               $('#[SUSTITUIRXID_TOOLTIPCONTROL]').attr('data-placement', 'bottom')" & vbCrLf & _
                "               $('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('show');} catch(ex){}" & vbCrLf & _
                "               AutocompleteErrorTimeOut_[SUSTITUIRXID]=window.setTimeout(AUtocompleteHideTooltip_[SUSTITUIRXID], [SUSTITUIR_X_TIME_NOMATCH_MENSAJE]);" & vbCrLf & _
                "           }" & vbCrLf & _
                "        }" & vbCrLf & _
                "        else {  AUtocompleteReestablecer_[SUSTITUIRXID](); } " & vbCrLf & _
                "   }" & vbCrLf & _
                "   else { AUtocompleteReestablecer_[SUSTITUIRXID](); }" & vbCrLf & _
                "}" & vbCrLf & _
                " function AUtocompleteselect_[SUSTITUIRXID](value,label) { " & vbCrLf & _
                "    AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID]() " & vbCrLf & _
                "    var idvsesion=document.getElementById('HiddenCurrentValueFormXPage').value;" & vbCrLf & _
                "    var error = [SUSTITUIRXAUTOCOMPLETE_AJAX_SELECTED_FUNCTION](value,label,[SUSTITUIR_X_NOMBREFORMULARIO],[SUSTITUIR_X_ID],idvsesion,[SUSTITUIR_X_NBCAMPO]);" & vbCrLf & _
                "    AUtocompleteReestablecer_[SUSTITUIRXID]();" & vbCrLf & _
                "    if (error.value == '' || error.value == null) { [SUSTITUIRXSI_SELECTEDOK] }" & vbCrLf & _
                "    else { [SUSTITUIRXSI_SELECTEDKO] }" & vbCrLf & _
                "}" & vbCrLf & _
                " function AUtocompleteHideTooltip_[SUSTITUIRXID]() { " & vbCrLf & _
                "    try {$('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('hide'); " & vbCrLf & _
                "    $('#[SUSTITUIRXID_TOOLTIPCONTROL]').tooltip('destroy');} catch(ex){} " & vbCrLf & _
                "}" & vbCrLf & _
                " function AUtocompleteReestablecer_[SUSTITUIRXID]() { [SUSTITUIRXREESTABLECER] }" & vbCrLf & _
                " function AUtocompleteALertErroClearTimeOut_[SUSTITUIRXID]() { " & vbCrLf & _
                "    if (AutocompleteErrorTimeOut_[SUSTITUIRXID]) { clearTimeout(AutocompleteErrorTimeOut_[SUSTITUIRXID]);}" & vbCrLf & _
                "    try {$('#[SUSTITUIRXID_EDITCONTROL]').tooltip('hide'); " & vbCrLf & _
                "    $('#[SUSTITUIRXID_EDITCONTROL]').tooltip('destroy');} catch(ex){} " & vbCrLf & _
                "}" & vbCrLf & _
                " function AutocompleteRender_[SUSTITUIRXID](ul,item) { " & vbCrLf & _
                "   if(item.active) {  var parate=0 ;} " & vbCrLf & _
                "   else {  var parate=0 ;} " & vbCrLf & _
                "   return $('<li>').append('<div class="" PWAutocompleteItem '+ (item.active?' active ':' error ') + (item.exist?' exist ':'') + ' "">'+item.label+'</div>').appendTo(ul);" & vbCrLf & vbCrLf & _
                "}" & vbCrLf & _
                " var AutocompleteErrorTimeOut_[SUSTITUIRXID]=null; " & vbCrLf & _
                " $('#[SUSTITUIRXID_EDITCONTROL]').focusout(function(){AUtocompleteReestablecer_[SUSTITUIRXID]();})"

        ' The OK and restore snippets themselves contain [SUSTITUIRXID_EDITCONTROL], so they must
        ' be substituted before that placeholder is; swapping the order would leave the bracket
        ' text in the output. On success the box shows the chosen label, the participant list
        ' reloads for this session name and the modal closes. The restore call runs first in the
        ' select function, so the label is set after the box was emptied.
        script = script.Replace("[SUSTITUIRXSI_SELECTEDOK]", " $('#[SUSTITUIRXID_EDITCONTROL]').val(label); ReloadParticipantes(" & cUtilCadena.Str2JavascriptParametro(pAux.vSesionName, "'") & "); $('#MdlActMdPart').modal('hide');")
        ' Any non-empty error text from the selected function is shown in an alert, and the modal
        ' still closes.
        script = script.Replace("[SUSTITUIRXSI_SELECTEDKO]", " alert(error.value,'Error','error'); $('#MdlActMdPart').modal('hide');")
        script = script.Replace("[SUSTITUIRXREESTABLECER]", " $('#[SUSTITUIRXID_EDITCONTROL]').val(''); ")
        ' [SUSTITUIRXID] is the suffix that makes each generated function and timer name distinct;
        ' it does not match inside [SUSTITUIRXID_EDITCONTROL] because its bracket closes right
        ' after ID.
        script = script.Replace("[SUSTITUIRXID]", "NuevoComoParticipante")
        script = script.Replace("[SUSTITUIRXID_EDITCONTROL]", Me.TxtNuevoComoParticipante.ID)
        ' The tooltip is attached to the text box itself, so showing and clearing tooltips act on
        ' the same element.
        script = script.Replace("[SUSTITUIRXID_TOOLTIPCONTROL]", Me.TxtNuevoComoParticipante.ID)
        script = script.Replace("[SUSTITUIR_X_NOMBREFORMULARIO]", "''")
        ' With no agenda id the JavaScript receives an empty string literal; otherwise the id is
        ' written raw as the argument.
        script = script.Replace("[SUSTITUIR_X_ID]", IIf(cUtilCadena.IsNull(Me.Agenda.IdAgenda), "''", Me.Agenda.IdAgenda))
        script = script.Replace("[SUSTITUIR_X_NBCAMPO]", "''")
        script = script.Replace("[SUSTITUIR_X_NOMATCH_MENSAJE]", cUtilCadena.Str2JavascriptParametro(Me.cCom.GetWord("¬Valor no encontrado", Nothing), "'"))
        ' Timings are in milliseconds: the no-match tooltip hides after 3000, and the search waits
        ' 500 after the last keystroke. The numbers reach Replace's string parameter as text.
        script = script.Replace("[SUSTITUIR_X_TIME_NOMATCH_MENSAJE]", 3000)
        script = script.Replace("[SUSTITUIRXDELAY]", 500)
        ' The condition is constant, so autoFocus is always true and the first suggestion is
        ' highlighted.
        script = script.Replace("[SUSTITUIRXAUTOFOCUS]", IIf(1 = 1, "true", "false"))
        ' No search runs for fewer than three characters, e.g. 'Ma' gives no list but 'Mar' does.
        script = script.Replace("[SUSTITUIRXMINLENGTH]", "3")

        ' These names must match the page's AJAX-exposed functions. The source one receives the
        ' query and the selected one the value and label, each followed by form name, id, session
        ' value and field name.
        script = script.Replace("[SUSTITUIRXAUTOCOMPLETE_AJAX_SOURCE_FUNCTION]", "WFProceso_autocompletePartUiSearch")
        script = script.Replace("[SUSTITUIRXAUTOCOMPLETE_AJAX_SELECTED_FUNCTION]", "WFProceso_autocompletePartUiSelected")

        Me.ScrNuevoComoParticipante.Controls.Clear()
        Me.ScrNuevoComoParticipante.Controls.Add(cUtilMisc.fAux_Script(script))
    End Sub

#End Region

#End Region


    ''' <summary>
    ''' Builds the participants section. When adding is allowed, it places buttons for new
    ''' participant and new notified that only click the matching left-menu items, and prepares the
    ''' search box. The list and, outside processes, the participants' schedule are then rendered by
    ''' cAuxProceso into TRVistaProcPart_Lista.
    ''' </summary>
    Sub CargarListaParticipantes()
        Try
            If Not Me.cCom.EsVisible("AGENDA_PARTICIPANTES") Then Exit Sub
            ' Without the adding permission the search box and its group are hidden and the group
            ' is emptied, but the list below still loads.
            If Not Me.cCom.EsVisible("AGENDA_PARTICIPANTES_NUEVO") Then
                Me.TxtNuevoComoParticipante.Style("display") = "none"
                Me.Group_NuevoComoParticipante.Style("display") = "none"
                Me.Group_NuevoComoParticipante.Controls.Clear()
            Else
                ' The control bar is cleared first, so repeated calls don't stack duplicate
                ' buttons.
                Me.TRVistaProcPart_controles.Controls.Clear()
                Dim NVap As Control = Me.menu_proceso_secciones_left
                Dim vap As Control = cUtilMisc.MyFindControl(NVap, "nuevoparticipantePt")
                Me.menu_proceso_secciones_left = NVap

                ' A proxy button is added only when the menu holds the item, so the bar never
                ' shows a button with nothing to click.
                If Not vap Is Nothing Then
                    Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    c.Attributes("class") = " btn btn-default PWButton "
                    c.Attributes("onclick") = "$('#nuevoparticipantePt').click();"
                    c.InnerText = Me.cCom.GetWord("¬Nuevo participante", Nothing)
                    c.Attributes("title") = Me.cCom.GetWord("¬Añadir como participante", Nothing)
                    c.Style("margin-right") = "30px"
                    Me.TRVistaProcPart_controles.Controls.Add(c)
                End If

                Dim NVan As Control = Me.menu_proceso_secciones_left
                Dim van As Control = cUtilMisc.MyFindControl(NVan, "nuevoparticipanteNt")
                Me.menu_proceso_secciones_left = NVan

                If Not van Is Nothing Then
                    Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    c.Attributes("class") = " btn btn-default PWButton "
                    c.Attributes("onclick") = "$('#nuevoparticipanteNt').click();"
                    c.InnerText = Me.cCom.GetWord("¬Nuevo notificado", Nothing)
                    c.Attributes("title") = Me.cCom.GetWord("¬Añadir como notificado", Nothing)
                    c.Style("margin-right") = "30px"
                    Me.TRVistaProcPart_controles.Controls.Add(c)
                End If

                Me.TxtNuevoComoParticipante.Attributes("class") = " form-control PWTextBox "
                Me.TxtNuevoComoParticipante.Attributes("placeholder") = Me.cCom.GetWord("¬Buscar por nombre, apellidos, puesto o DNI", Nothing)
                Me.TitleNuevoComoParticipante.InnerText = Me.cCom.GetWord("¬Buscar por nombre, apellidos, puesto o DNI", Nothing)
                ' The add-result button gets its click handler here, only when adding is allowed.
                AddHandler Me.ButtonResultadoAniadirParticipante.Click, AddressOf ButtonResultadoAniadirParticipante_Click

            End If

            cAuxProceso.CargarListaParticipantes(Me.cCom, Me.pAux.pAgenda, Me.TRVistaProcPart_Lista, cAuxProceso.eModoPresentacionProceso.Ninguno, False, pAux.vSesionName)

            ' Schedules are shown only for plain agenda items, not for processes, and only when
            ' that subsection is visible.
            If Me.cCom.EsVisible("AGENDA_PARTICIPANTES_HORARIO") And (Not EsProceso) Then
                cAuxProceso.CargarHorarioParticipantes_(Me.cCom, Me.pAux.pAgenda, Me.TRVistaProcPart_Lista, Me, Me.pAux.Fecha_Horario)
            End If

        Catch ex As Exception
            ' Errors are logged and shown as an alert instead of stopping the page.
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarListaParticipantes", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the documents section. The list loads whenever the section is visible. Drop-zone
    ''' events, an add-document proxy button, a file-input change script and the open-file handler
    ''' are added only when adding is allowed.
    ''' </summary>
    Sub CargarListaArchivos()
        Try
            If Not Me.cCom.EsVisible("AGENDA_DOCUMENTOS") Then Exit Sub
            cAuxProceso.CargarListaArchivos(Me.cCom, Me.pAux.pAgenda, Me.TDVistaProcArch_Lista, cAuxProceso.eModoPresentacionProceso.Ninguno, False)
            If Not Me.cCom.EsVisible("AGENDA_DOCUMENTOS_NUEVO") Then
                ' Without adding rights the upload area is emptied after the list was drawn.
                Me.TDVistaProcArch.Controls.Clear()
            Else
                ' The drop-zone class and drag-and-drop attributes are skipped on Internet
                ' Explorer 8 or older.
                If Not cUtilMisc.EsExplorer8_O__Menor(Me) Then
                    TDVistaProcArch.Attributes("class") &= " PWDropFile "

                    Me.TDVistaProcArch.Attributes("ondragover") = "javascript:overDropFile(this,event);"
                    Me.TDVistaProcArch.Attributes("ondragleave") = "javascript:leaveDropFile(this,event);"
                    Me.TDVistaProcArch.Attributes("ondrop") = "javascript:DropFileFormAg(this,event);"
                End If

                Dim NVa As Control = Me.menu_proceso_secciones_left
                Dim va As Control = cUtilMisc.MyFindControl(NVa, "nuevodocumento")
                Me.menu_proceso_secciones_left = NVa

                If Not va Is Nothing Then
                    Dim c As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    c.Attributes("class") = " btn btn-default PWButton "
                    c.Attributes("onclick") = "$('#nuevodocumento').click();"
                    c.InnerText = Me.cCom.GetWord("¬Añadir documento", Nothing)
                    c.Style("margin-right") = "30px"
                    Me.TDVistaProcArch_controles.Controls.Add(c)
                End If

                ' The change script is registered under a fixed id and added only if no control
                ' with that id exists, so a second call in the same request adds nothing.
                If Me.FindControl("FileUploadArchivochange") Is Nothing Then
                    Dim s As String = String.Empty
                    ' On Internet Explorer 9 or older, choosing a file clicks the server add
                    ' button at once; newer browsers hand the input to the client
                    ' ListaArchivos_addFup function instead.
                    If cUtilMisc.EsExplorer9_O__Menor(Me) Then
                        s = "$('#FileUploadArchivoOld').change(function(){$('#ButtonAgregarFichero').click();})"
                    Else
                        s = "$('#FileUploadArchivo').change(function(){ ListaArchivos_addFup(this);})"
                    End If
                    Me.Controls.Add(cUtilMisc.fAux_Script(s, "FileUploadArchivochange"))
                End If

                AddHandler Me.ButtonDFichero.Click, AddressOf ButtonAbrirArchivo_Click

            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarListaArchivos", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the follow-up section for items that belong to a project. It makes sure an iframe
    ''' exists and stores the list page URL in a hidden field. It also puts the filter for that list
    ''' into Session.
    ''' </summary>
    Sub CargarSeguimiento()
        Try
            If Not Me.cCom.EsVisible("AGENDA_SEGUIMIENTO") Then Exit Sub
            ' Items without a project have no follow-up, so nothing is prepared.
            If Me.pAux.pAgenda.IdProyecto = "" Or Me.pAux.pAgenda.IdProyecto Is Nothing Then Exit Sub
            Dim [iF] As HtmlGenericControl = TDVistaProcSeg.FindControl("IFrameVistaProcSeg")
            ' The iframe is created only once; later calls reuse it by id.
            If [iF] Is Nothing Then
                [iF] = New HtmlGenericControl("iframe")
                [iF].ID = "IFrameVistaProcSeg"
                [iF].Attributes("scrolling") = "no"

                [iF].Attributes("class") = " PWFondo "
                [iF].Style("width") = "100%"
                [iF].Style("height") = "100%"
                [iF].Style("overflow") = "visible"
                TDVistaProcSeg.Controls.Add([iF])
            End If
            ' Example: agenda 15 in project 4 with client 9 gives Identif=15,
            ' NodeTag=WFListaActividades_NodeTag15, IFRRedim=IFrameVistaProcSeg, TIPPROY=4 and
            ' IDCLI=9. An empty agenda id becomes -1 in both places.
            Dim info_url As String = "WFListaActividades.aspx?Identif=" & IIf(Me.pAux.pAgenda.IdAgenda = "", "-1", Me.pAux.pAgenda.IdAgenda) _
                & "&NodeTag=WFListaActividades_NodeTag" & IIf(Me.pAux.pAgenda.IdAgenda = "", "-1", Me.pAux.pAgenda.IdAgenda) _
                & "&IFRRedim=" & [iF].ID _
                & IIf(Not Me.pAux.pAgenda.IdProyecto = "", "&TIPPROY=" & Me.pAux.pAgenda.IdProyecto, "") _
                & IIf(Not Me.pAux.pAgenda.IdCliente = "", "&IDCLI=" & Me.pAux.pAgenda.IdCliente, "")
            ' Processes also pass their catalogue process id.
            If EsProceso Then
                info_url &= "&TIPPROC=" & Me.Proceso.CatalogProcesoId
            End If
            Me.INFO_URL_TDVistaProcSeg.Value = info_url
            ' The filter lists the project's other items, never the current one.
            Dim SqlCond As String = " WHERE ID <> " & IIf(Me.pAux.pAgenda.IdAgenda = "", "-1", Me.pAux.pAgenda.IdAgenda) & " AND Proyecto=" & Me.pAux.pAgenda.IdProyecto
            ' For a private project, a user who is not superadministrator sees only rows of their
            ' own contract.
            If Me.pAux.pAgenda.Proyecto IsNot Nothing Then
                SqlCond &= IIf(Me.pAux.pAgenda.Proyecto.Privado And Not Me.cCom.SUPERADMINISTRADOR, " AND CONTRATO=" & Me.cCom.MiContratoId.ToString, "")
            End If
            ' The view has a row per participant: each item once, the user's own row where the user takes part.
            SqlCond &= " AND CONTRATO = (SELECT t.ContratoId FROM AgendaTrabajo t WHERE t.IdAgenda = Vw_Tarea_Trabajo_Corta.ID ORDER BY t.ContratoId <> [@MiContratoId], t.ContratoId LIMIT 1)"
            ' With the subquery, an item worked on by contracts 7 and 12 keeps the row of contract
            ' 12 when that is the user's, since the false comparison sorts first; for any other
            ' user it keeps contract 7, the lowest. The finished filter and a title made of the
            ' follow-up word plus the page title are carried in this object.
            Dim mPrimerVIstazoDoc As New _Apunte.cPrimerVistazoAtributo(Me.cCom, Nothing)
            With mPrimerVIstazoDoc
                .SqlCond = SqlCond
                .Nombre = Me.cCom.GetWord("¬Seguimiento", Nothing) & ":" & Me.pTituloPagina_
            End With
            ' The Session key is built the same way as the NodeTag parameter of the URL, so both
            ' name the same entry, including the -1 fallback.
            Session.Item("WFListaActividades_NodeTag" & IIf(Me.pAux.pAgenda.IdAgenda = "", "-1", Me.pAux.pAgenda.IdAgenda)) = mPrimerVIstazoDoc
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarSeguimiento", Me, "MyBody")
        End Try
    End Sub

    Private Sub CargarComboCreador()
        Try

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Runs only for processes. It reads the current phase and wires one-shot save callbacks for a
    ''' pending phase-change response or document signing. It then picks and loads the form, draws
    ''' branches and phase history, and audits the first visit.
    ''' </summary>
    Protected Sub CargarProceso()

        If Not EsProceso Then Exit Sub

        Try
            pFaseAct = Proceso.CatalogFase(False)
            ' The save callbacks are wired only when the current phase has contracts. Each pending
            ' flag is cleared after use so it acts once, and finishing a signing sets
            ' CancelandoFirmaDocumentos.
            If Not Proceso.ContratosFaseActual(True) Is Nothing Then
                If Me.pAux.RespondiendoCambioDeFase Then
                    WUCResponderActividad.GuardarAlAceptar = True
                    WUCResponderActividad.Metodo_Guardar = New WUCResponder.DelGuardar(AddressOf ImageButtonGuardar_Click2)
                    Me.pAux.RespondiendoCambioDeFase = False
                End If
                If Me.pAux.FirmandoDocumentos Then
                    WUCFirmaDocumentos.Metodo_Guardar = New WUCFirma.DelGuardar(AddressOf ImageButtonGuardar_Click2)
                    Me.pAux.FirmandoDocumentos = False
                    Me.pAux.CancelandoFirmaDocumentos = True
                End If
            End If

            Me.pAux.Formulario = Nothing
            ' Form choice from the hidden field: a name picks that process form if it exists,
            ' otherwise none. The text null, in any case, means no form, and an empty field falls
            ' back to the current phase's form.
            If Not cUtilCadena.IsNull(INFO_BIFURCACION_NOMBREFORM.Value) And INFO_BIFURCACION_NOMBREFORM.Value.ToLower.Trim <> "null" Then
                If Proceso.Formularios.Contains(INFO_BIFURCACION_NOMBREFORM.Value) Then Me.pAux.Formulario = Proceso.Formularios(INFO_BIFURCACION_NOMBREFORM.Value)
            ElseIf Not cUtilCadena.IsNull(INFO_BIFURCACION_NOMBREFORM.Value) And INFO_BIFURCACION_NOMBREFORM.Value.ToLower.Trim = "null" Then
                Me.pAux.Formulario = Nothing
            Else
                Me.pAux.Formulario = pFaseAct.Formulario
            End If

            Dim pAuxDeftReadOnly As Boolean = False
            ' Users without control of the process get a read-only form. With control, the phase's
            ' setting applies unless the hidden field overrides it: 0 means editable and any other
            ' non-empty value read-only.
            If TengoControlDelProceso Then
                pAuxDeftReadOnly = pFaseAct.FormularioXParaLaFaseEnSoloLectura
                If INFO_BIFURCACION_READONLY.Value <> String.Empty Then pAuxDeftReadOnly = IIf(INFO_BIFURCACION_READONLY.Value = "0", False, True)
            Else
                pAuxDeftReadOnly = True
            End If


            If Not Me.pAux.Formulario Is Nothing Then
                ' Names are compared trimmed and lower-cased, so 'Alta ' and 'alta' count as the
                ' same form. The result tells the form builder whether the form changed since the
                ' last render.
                Dim pAuxDeftHaCambiadoElFormulario As Boolean = Me.pAux.Formulario.Nombre.Trim.ToLower <> pAux.UltimoFormuladoMostrado.Trim.ToLower
                pAux.UltimoFormuladoMostrado = Me.pAux.Formulario.Nombre.Trim.ToLower
                pAuxCargarFormulario(Me.pAux.Formulario, pAuxDeftReadOnly, pAuxDeftHaCambiadoElFormulario, False)
            Else
                ' With no form the remembered name is emptied, so the next form shown counts as
                ' changed.
                pAux.UltimoFormuladoMostrado = String.Empty
            End If

            CargarBifurcaciones2014(TengoControlDelProceso, pFaseAct, "", False)
            ' The last argument is true only on the first load of the page.
            cAuxProceso.CargaHistoricoFases(Me.cCom, Me.pAux.pAgenda, Me.pFaseAct.ID, Me.TDVistaProcFases, cAuxProceso.eModoPresentacionProceso.Ninguno, False, Not Me.IsPostBack)

            ' The visit is audited on the first load, not on each postback.
            If Not Me.IsPostBack Then
                cAuditoria.LogAudit_Proceso_(cCom, Proceso, cAuditoria.eAuditoriaAccion.Visita, Nothing, Me.pAux.Formulario, Nothing, Nothing)
            End If

        Catch ex As Exception
            cUtilMisc.TrataExcepcion(Me, ex, cCom, "CargarProceso", True)
        End Try
    End Sub

    ''' <summary>
    ''' Advances the form through its load states with consecutive checks, so one call can move from
    ''' header to information to structure and, for an existing process, to the stored data of this
    ''' agenda. It then gets the matching form control, places it in DivDetalle_Formulario and
    ''' builds it.
    ''' </summary>
    Sub pAuxCargarFormulario(ByVal FAux As cCatalogFormulario_Proceso, ByVal FAuxReadOnly As Boolean, ByVal HaCambiadoElFormulario As Boolean, ByVal EsNuevoProceso As Boolean)

        If FAux.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.CabeceraCargada Then FAux.LoadXNombre(FAux.Nombre, Nothing, False, False, String.Empty, String.Empty, False)   'Cargar informacion del formulario y su id
        If FAux.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.InformacionCargada Then FAux.CargarEstructuraFormulario(False, Nothing)
        ' A new process has no stored data yet, so its data load and comparison data are skipped.
        If Not EsNuevoProceso And FAux.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.EstructuraFormularioCargada Then
            FAux.CargarDatosDelformularioXDatosProceso(pAux.pAgenda.IdAgenda)                                          'Carga la informacion del formulario
        End If
        pControlFormulario = cControlFormulario.GetApropiateControlFormulario(Me, FAux, INFO_Tocado)

        ' The form's own save button is hidden.
        pControlFormulario.MostrarBotonDeGrabar = False

        ' Comparison data comes from the current phase.
        If Not EsNuevoProceso Then pControlFormulario.Datos2Compare = Proceso.CatalogFase(False).DatosComparacion

        pControlFormulario.aViewState = Me.ViewState
        pControlFormulario.Page = Me
        ' The div is emptied first so only one form control is present, and the control is
        ' attached before being built.
        DivDetalle_Formulario.Controls.Clear()
        DivDetalle_Formulario.Controls.Add(pControlFormulario)

        pControlFormulario.ConstruirControl(FAuxReadOnly, 0, 0, HaCambiadoElFormulario, False)
        ' The div is sized to the built form plus 30 pixels, e.g. a form height of 400 gives
        ' 430px.
        DivDetalle_Formulario.Style("height") = (pControlFormulario.Altoform_ + 30) & "px"

        AniadirInformacion_ProcesoYFase(EsNuevoProceso)

    End Sub

    ''' <summary>
    ''' Forgets the shown form and its control. With the remembered name empty, the next load in
    ''' CargarProceso counts as a changed form.
    ''' </summary>
    Sub pAuxDesCargarFormulario()
        Me.pAux.Formulario = Nothing
        Me.pAux.UltimoFormuladoMostrado = String.Empty
        pControlFormulario = Nothing
    End Sub

End Class
