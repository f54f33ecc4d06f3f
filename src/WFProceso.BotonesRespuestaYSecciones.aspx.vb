' Builds the reply, add-participant and add-document buttons of a process page, and the tab
' sections that hold them, with each piece gated by visibility keys read through cCom. Each button
' builder gets a section for its button from the page's default indexer. Workflow buttons go
' through ConstruirBotonBase, and all others go through ConstruirBotonBase_Lateral into one of the
' shared pContenedor lateral containers. The section builders later wrap those same containers in
' a div, which ConstruirSeccionBase receives when the menu sits in Lateral_1 position. The reply
' builder also emits one modal dialog per page with jQuery handlers that either keep the text in a
' hidden field or post it to a web service, and it can wire a TinyMCE editor to it.
Option Explicit On

Imports System.Web.UI
Imports _Comunes
Imports _Apunte

Partial Public Class WFProceso
    Inherits System.Web.UI.Page
#Region "Variables generales"
#End Region

#Region "Controles"

#End Region

#Region "Construcción de la zona de respuestas"
    ''' <summary>
    ''' Tab identifiers passed as the second argument of ConstruirSeccionBase, one for each activity
    ''' section built below.
    ''' </summary>
    Private Const CONSTabButtonActividadProceso As String = "TabButtonActividadProceso"
    Private Const CONSTabButtonActividadDatos As String = "TabButtonActividadDatos"
    Private Const CONSTabButtonFases As String = "TabButtonFases"
    Private Const CONSTabButtonActividadParticipantes As String = "TabButtonActividadParticipantes"

    ''' <summary>
    ''' Construye el botón responder
    ''' </summary>
    ''' <param name="B">Botón a construir</param>
    ''' <remarks></remarks>
    Public Sub ConstruirBotonResponder(ByVal B As cCatalogProcesoBoton, ByVal TipoRespuesta As cCatalogProcesoBoton.eBotonPredefinido)
        Dim oControl As HtmlControls.HtmlInputButton
        Dim oControlSpan As HtmlControls.HtmlGenericControl
        Dim oncColumnaDer As HtmlControls.HtmlGenericControl
        Dim EsExplorer As Boolean
        Dim NombreSrcIcono As String
        Dim HTML As Boolean
        Dim SeccionBoton As cCatalogProcesoBoton.eBotonSeccion
        '              
        If Not cCom.EsVisible("AGENDA_RESPUESTAS") Then Exit Sub
        ' Exactly one family of reply buttons is built. Without AGENDA_RESPUESTAS_NOTIFICAR only
        ' Responder is built. With it, Responder is skipped and the create and notify-all
        ' variants are built.
        If Not cCom.EsVisible("AGENDA_RESPUESTAS_NOTIFICAR") Then
            If TipoRespuesta <> cCatalogProcesoBoton.eBotonPredefinido.Responder Then Exit Sub
        Else
            If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.Responder Then Exit Sub
        End If
        '
        oControl = New HtmlControls.HtmlInputButton
        oControlSpan = New HtmlControls.HtmlGenericControl("span")
        '
        HTML = (cCom.EsVisible("AGENDA_RESPUESTAS_HTML"))
        ' Example: ResponderAlCreador gives "responderCRE", ResponderATodos gives "responderALL",
        ' and Responder stays "responder".
        NombreSrcIcono = "responder"
        If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.ResponderAlCreador Then NombreSrcIcono &= "CRE"
        If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.ResponderATodos Then NombreSrcIcono &= "ALL"
        '
        SeccionBoton = Me(B, cCatalogProcesoBoton.eBotonSeccion.Respuestas)
        ' The section comes from the page's default indexer, called with B and Respuestas.
        ' Workflow puts the button in the header; every other value goes to a lateral container.
        Select Case SeccionBoton
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow 'Uidentifier="br", que indica que es un BOTON DE CABECERA
                ' When ConstruirBotonBase returns False, the method leaves before any hidden
                ' field, modal or script is built, so a hidden header button leaves no dialog
                ' behind.
                If Not ConstruirBotonBase(B, oControlSpan, oControl, NombreSrcIcono, "cabecera_boton_responder.png", "cabecera_boton_responder_hover.png") Then Exit Sub
            Case Else
                ' The lateral wrapper goes into the container that matches the section; the Case
                ' Else arm takes Participantes and any other value. Example: a reply button
                ' configured under Documentos lands in pContenedorAccionesDocumentoLateral.
                oncColumnaDer = Me.ConstruirBotonBase_Lateral(B, oControlSpan, oControl, NombreSrcIcono)
                If oncColumnaDer Is Nothing Then Exit Sub 'El botón tiene unas condiciones de visibilidad y no cumple las condiciones
                Select Case SeccionBoton
                    Case cCatalogProcesoBoton.eBotonSeccion.Acciones : pContenedorAccionesProcesoLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Respuestas : pContenedorAccionesRespuestaLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Documentos : pContenedorAccionesDocumentoLateral.Controls.Add(oncColumnaDer)
                    Case Else : pContenedorAccionesParticipantesLateral.Controls.Add(oncColumnaDer)
                End Select
        End Select
        '
        'Contenedor AJAX
        If Not cCom.Habilitado("CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR") Or Me.EsNuevo Then
            ' The field keeps its value for the life of the page instance, so when several reply
            ' variants are built the hidden input is created once. The FindControl check stops it
            ' from being added to DivZonaControlesOcultos twice.
            If Me.WUCResponderajx Is Nothing Then
                Me.WUCResponderajx = New HtmlControls.HtmlInputHidden
                Me.WUCResponderajx.ID = "WUCResponderajx"
                Me.WUCResponderajx.Value = String.Empty
            End If
            If Me.DivZonaControlesOcultos.FindControl(Me.WUCResponderajx.ID) Is Nothing Then Me.DivZonaControlesOcultos.Controls.Add(Me.WUCResponderajx)
        Else
            ' With the field set to Nothing, this method renders no element with id
            ' WUCResponderajx, so the client script takes the AJAX branch and saves the reply at
            ' once.
            Me.WUCResponderajx = Nothing
        End If
        '
        oControl.Attributes("onclick") = "dv=document.getElementById('MdlActMdContent').style.display='block';  $('#MdlActMd').modal(); $('.WUControlresponder_class').hide();"
        Select Case TipoRespuesta
            Case cCatalogProcesoBoton.eBotonPredefinido.Responder : oControl.Attributes("onclick") &= "$('#WUControlresponder_R').show();"
            Case cCatalogProcesoBoton.eBotonPredefinido.ResponderAlCreador : oControl.Attributes("onclick") &= "$('#WUControlresponder_RCr').show();"
            Case cCatalogProcesoBoton.eBotonPredefinido.ResponderATodos : oControl.Attributes("onclick") &= "$('#WUControlresponder_RAll').show();"
        End Select
        '
        'Html del control responder
        If HTML Then
            ' The script ID tinymceminID keeps the TinyMCE libraries from being added to the
            ' header twice when more than one reply button is built on the page.
            If Me.Header.FindControl("tinymceminID") Is Nothing Then
                Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript("./JsLibs/tinymce/tinymce.min.js", Me.Session.SessionID, "tinymceminID"))
                Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript("./JsLibs/tinymce/jquery.tinymce.min.js", Me.Session.SessionID))
            End If
        End If
        '
        Dim strScript As Text.StringBuilder
        ' One builder is used first for the dialog markup, then cleared and reused for the client
        ' script.
        strScript = New Text.StringBuilder
        '
        If Me.MdlActMdContent.Controls.Count <= 0 Then
            Dim l_Code_Length As Long
            ' A value of 0, which is also the default, adds no maxlength attribute. Example: a
            ' configured 2000 renders maxlength=2000 on the textarea.
            l_Code_Length = cCom.Get_ConfigValue2LongValue("CONFIG_PROCESO_TAMANIO_RESPUESTA", 0)
            strScript.Append(("<div id='MdlActMd' class='modal fade in' role='dialog  modal-lg'>" & _
                "<div class='modal-dialog'>" & _
                "<div class='modal-content'>" & _
                "<div class='modal-header PWcabecera_toolbar '>" & _
                "<button type='button' class='close PWicono PWicono_app_toolbar' data-dismiss='modal' >&times;</button>" & _
                "<h4 class='modal-title' style='text-align:center;'>[SUSTITUIRXTITULO]</h4>" & _
                "</div>" & _
                "<div class='modal-body'>").Replace("[SUSTITUIRXTITULO]", cCom.GetWord("¬Respuesta", Nothing)))
            '
            strScript.Append("<textarea id='WUCResponder_respuesta' name='WUCResponder_respuesta' rows='10' style='width:100%; height:500px; min-height:500px; margin-bottom:10px;' class=' form-control PWTextBox '" & IIf(l_Code_Length > 0, " maxlength=" & l_Code_Length, String.Empty) & "></textarea>")
            ' The footer row holds the Limpiar span and all three accept spans. All of them are
            ' rendered, and the onclick of the opening button decides which accept span is
            ' visible.
            strScript.Append("<div style='width:100%; margin-bottom:5px; margin-tom:5px; min-height:30px;'>")
            strScript.Append("<div style='float:right; margin-right:5px;'>")
            strScript.Append("<span id='WUControlresponder_cln' class='PWButton ' style='margin-right:5px; float:left;'> " & cCom.GetWord("¬Limpiar", Nothing) & "</span>")
            strScript.Append("<span id='WUControlresponder_R' class='PWButton WUControlresponder_class '>" & cCom.GetWord("¬Aceptar", Nothing) & "</span>")
            strScript.Append("<span id='WUControlresponder_RCr' class='PWButton WUControlresponder_class '>" & cCom.GetWord("¬Aceptar", Nothing) & "</span>")
            ' Only the notify-all span carries the extra 'dangerous' class and a different label;
            ' the other two both read Aceptar.
            strScript.Append("<span id='WUControlresponder_RAll' class='PWButton dangerous WUControlresponder_class '>" & cCom.GetWord("¬Notificar a todos", Nothing) & "</span>")
            strScript.Append("</div>")
            strScript.Append("</div>")
            strScript.Append("</div>" & _
                             "</div>" & _
                             "</div>" & _
                             "</div>")
            ''
            Me.MdlActMdContent.Controls.Clear()
            ' The dialog markup replaces whatever the container held, and the builder is cleared
            ' right after so the script text starts empty.
            Me.MdlActMdContent.InnerHtml = strScript.ToString
            strScript.Clear()
            '
            Dim vSesionName As String = Me.pAux.vSesionName
            '
            'cambio los textos de los ids para tener el Jquery mas limpio
            Dim Aux_ScriptFunctionLlamadaRepond As String
            ' This script body is shared by all three accept buttons. When the hidden field
            ' WUCResponderajx exists, the dialog closes and the text goes to AsncRespuestas with
            ' its t / c choice, both kept for the save. Otherwise it posts synchronously, with
            ' async:false and a 10 s
            ' timeout, to agendaRespuestaResponder. On success, a non-empty first element of the
            ' Resd result is shown as an alert and the dialog stays open. Because the call is
            ' synchronous, the tinymce.remove that follows runs only after the reply has been
            ' handled. The early return in the hidden-field branch skips that removal.
            Aux_ScriptFunctionLlamadaRepond = "  " & vbCrLf & _
                IIf(HTML, " if(tinymce) { if(tinyMCE.get('WUCResponder_respuesta')) { $('#WUCResponder_respuesta').val(tinyMCE.get('WUCResponder_respuesta').getContent());}}" _
                , String.Empty) & vbCrLf & _
                " if($('#WUCResponderajx').length>0){$('#MdlActMd').modal('hide'); AsncRespuestas(" & cUtilCadena.Str2JavascriptParametro(vSesionName, "'") & ",$('#WUCResponder_respuesta').val(),[SUSTITUIRXT],[SUSTITUIRXC]); return;} " & vbCrLf & _
                " $.ajax({type:'POST',url:cUtilUrlPathName+'/ws/ajxtool.asmx/agendaRespuestaResponder',contentType:'application/json; charset=utf-8',dataType:'json'," & _
                " data:JSON.stringify({identif:" & cUtilCadena.Str2JavascriptParametro(vSesionName, "'") & ",t:[SUSTITUIRXT],c:[SUSTITUIRXC],r:$('#WUCResponder_respuesta').val()}), " & _
                " success:function(r) { r=Resd(r); if(r[0]) {alert(r[0]); return; }" & vbCrLf & _
                " $('#MdlActMd').modal('hide'); " & vbCrLf & _
                " $('#WUControlresponder_cln').click(); " & vbCrLf & _
                " AsncRespuestas(" & cUtilCadena.Str2JavascriptParametro(vSesionName, "'") & ",''); " & _
                " } , " & vbCrLf & _
                " error:function(xhr){TrataError('AJ007',xhr);}," & vbCrLf & _
                " timeout:10000,async:false});" & vbCrLf & _
                IIf(HTML, "if(tinymce) { tinymce.remove('#WUCResponder_respuesta');} ", String.Empty) & vbCrLf

            ' At page load the textarea is filled from the hidden field when that field exists, so
            ' text kept earlier without saving reappears when the dialog opens.
            strScript.AppendLine("if($('#WUCResponderajx').length>0){ $('#WUCResponder_respuesta').val($('#WUCResponderajx').val());} ")
            ' The placeholders become literal JavaScript booleans. RCr sends t=false and c=true,
            ' while RAll and R both send t=true and c=true, so those two differ only in their
            ' label and class.
            strScript.AppendLine("$('#WUControlresponder_RCr').click(function(){" & Aux_ScriptFunctionLlamadaRepond.Replace("[SUSTITUIRXT]", "false").Replace("[SUSTITUIRXC]", "true") & "}); ")
            strScript.AppendLine("$('#WUControlresponder_RAll').click(function(){" & Aux_ScriptFunctionLlamadaRepond.Replace("[SUSTITUIRXT]", "true").Replace("[SUSTITUIRXC]", "true") & "}); ")
            strScript.AppendLine("$('#WUControlresponder_R').click(function(){" & Aux_ScriptFunctionLlamadaRepond.Replace("[SUSTITUIRXT]", "true").Replace("[SUSTITUIRXC]", "true") & "}); ")
            '
            strScript.AppendLine("$('#WUControlresponder_cln').click(function(){ " & _
                                                                    IIf(HTML, " if(tinymce) { if(tinyMCE.get('WUCResponder_respuesta')) { tinyMCE.get('WUCResponder_respuesta').setContent(''); }}", String.Empty) & vbCrLf & _
                                                                        " $('#WUCResponder_respuesta').val('');" & vbCrLf & _
                                                                        " if($('#WUCResponderajx').length>0){$('#WUCResponderajx').val('');}" & vbCrLf & _
                                                                        " }); ")
            ' Any earlier script control with the same ID is removed before the new one is added,
            ' so the page holds one copy of the handlers.
            If Me.Page.FindControl("WUCResponder_respuestascr") IsNot Nothing Then Me.Page.Controls.Remove(Me.Page.FindControl("WUCResponder_respuestascr"))
            Me.Page.Controls.Add(cUtilMisc.fAux_Script(strScript.ToString, "WUCResponder_respuestascr"))
        End If
        '
        EsExplorer = cCom.EsExplorer8_O__Menor()
        'En Explorer dará un error de JAVASCRIPT por lo que no lo pasamos y simplemente entrará el valor
        If HTML And Not EsExplorer Then
            ' This block builds a tinymce.init call and appends it to this button's onclick, bound
            ' to the modal's shown event. Its hide handler unbinds both events so that each click
            ' binds fresh ones. It also copies the editor content into the textarea and, when
            ' present, into the hidden field.
            Dim s As String
            Dim Aux_Idioma As String
            Dim Aux_InitConfig As String
            Dim Aux_InitConfigBasic As String
            Dim Aux_InitConfigStatusBarConfig As String
            Dim Aux_InitConfigToolbar As String
            Dim Aux_InitConfigPlugins As String
            '
            s = String.Empty
            ' Each placeholder is replaced in turn. Every fragment that is put in starts with a
            ' comma because it follows forced_root_block inside the object literal, and an empty
            ' replacement leaves only whitespace. The newline settings make Enter insert a line
            ' break instead of a paragraph.
            s &= ("tinymce.init({selector:'#[SUSTITUIRXID]',language:'[SUSTITUIRXIDIOMA]',readonly: [SUSTITUIRXREADONLY],force_br_newlines:true, force_p_newlines:false, forced_root_block:'' " & _
                 " [SUSTITUIRXFILTER]  [SUSTITUIRXBASICCONFIG]  [SUSTITUIRXSTATUSCCONFIG]  [SUSTITUIRXIMAGETOOL]  [SUSTITUIRXPLUGINS] });").Replace("[SUSTITUIRXID]", "WUCResponder_respuesta")

            '
            'Establecemos el idioma, no podemos poner fr porque lo entiende como francés de France, pero como es canadiense, no lo cogerá por lo que coerjo el texto a Fr_FR 
            Aux_Idioma = cCom.MiEmpleadoObject.Idioma.ToLower
            ' The employee language is lowercased first. Example: "FR" becomes "fr" and is mapped
            ' to "fr_FR", while "es" passes through unchanged.
            Select Case Aux_Idioma
                Case "fr" : Aux_Idioma = "fr_FR"
                Case "pt" : Aux_Idioma = "pt_PT"
            End Select
            s = s.Replace("[SUSTITUIRXIDIOMA]", Aux_Idioma)
            ' The editor is always created editable here, since readonly is fixed to 0.
            s = s.Replace("[SUSTITUIRXREADONLY]", "0")
            '
            'Añadimos otra serie de propiedades del control
            '====> Filtro, Si es un control a ojo, el de aplicaciones internas, no permitira los siguientes tags de entrada
            Aux_InitConfig = ",invalid_elements:'script,input,button,textarea,select,option,iframe,frameset'"
            ' With invalid_elements set, TinyMCE strips these tags from the reply content, so form
            ' and frame elements cannot be typed or pasted into it.
            s = s.Replace("[SUSTITUIRXFILTER]", Aux_InitConfig)
            '
            '====>Barra de estado
            Aux_InitConfigBasic = ", statusbar:false"

            ' Define required configuration options. 
            If Not Aux_InitConfigBasic.Trim.StartsWith(",") And Not cUtilCadena.IsNull(Aux_InitConfigBasic) Then Aux_InitConfigBasic = "," & Aux_InitConfigBasic
            ' The comma rule above only prefixes a missing comma. Here ', statusbar:false' already
            ' has one, so it goes in as is and the editor shows no status bar.
            s = s.Replace("[SUSTITUIRXBASICCONFIG]", Aux_InitConfigBasic)
            '
            Aux_InitConfigStatusBarConfig = ""
            ' Define required configuration options. 
            s = s.Replace("[SUSTITUIRXSTATUSCCONFIG] ", Aux_InitConfigStatusBarConfig)
            '
            '====>Herramientas
            If s.Contains("toolbar:") Then
                s = s.Replace("[SUSTITUIRXIMAGETOOL] ", String.Empty)
            Else
                ' The toolbar string is inserted only when the init text does not already contain
                ' a toolbar key. Its buttons rely on the plugins set below: link, table,
                ' emoticons, and text colour for forecolor and backcolor.
                Aux_InitConfigToolbar = ",toolbar:'undo redo | insert | styleselect | bold italic underline | forecolor backcolor | link | table | emoticons | fontselect fontsizeselect | alignleft aligncenter alignright alignjustify | bullist numlist outdent indent '"
                s = s.Replace("[SUSTITUIRXIMAGETOOL] ", Aux_InitConfigToolbar)
            End If
            '
            '====> Plugins
            If s.Contains("plugins:") Then
                ' The placeholders are matched together with one trailing space, which the
                ' template supplies because they are separated by two spaces.
                s = s.Replace("[SUSTITUIRXPLUGINS] ", String.Empty)
            Else
                Aux_InitConfigPlugins = ",plugins:'link table emoticons textcolor colorpicker'"
                s = s.Replace("[SUSTITUIRXPLUGINS] ", Aux_InitConfigPlugins)
            End If
            'ready
            oControl.Attributes("onclick") &= vbCrLf & " $('#MdlActMd').on('shown.bs.modal', function (e) { " & s & "});" & vbCrLf & _
                                                " $('#MdlActMd').on('hide.bs.modal', function (e) { $('#MdlActMd').unbind('hide.bs.modal'); " & vbCrLf & _
                                                " $('#MdlActMd').unbind('shown.bs.modal');" & vbCrLf & _
                                                " $('#WUCResponder_respuesta').val(tinyMCE.activeEditor.getContent());" & vbCrLf & _
                                                " if($('#WUCResponderajx').length>0){ $('#WUCResponderajx').val($('#WUCResponder_respuesta').val());}" & vbCrLf & _
                                                " });" & vbCrLf
        End If
    End Sub
    ''' <summary>
    ''' Builds the add-participant or notify-participant button and its click script. It returns
    ''' True when the button was placed; otherwise it returns False after clearing
    ''' MdlActMdContentPart.
    ''' </summary>
    Public Function ConstruirBotonAniadirParticipante(ByVal B As cCatalogProcesoBoton, ByVal TipoRespuesta As cCatalogProcesoBoton.eBotonPredefinido) As Boolean
        Dim oControl As HtmlControls.HtmlInputButton
        Dim oControlSpan As HtmlControls.HtmlGenericControl
        Dim oncColumnaDer As HtmlControls.HtmlGenericControl
        '       
        If (Not cCom.EsVisible("AGENDA_PARTICIPANTES")) Then Return pAuxReturnQuitarcontrol(Me.MdlActMdContentPart)
        ' Every early exit goes through pAuxReturnQuitarcontrol, so when the button is not built
        ' the participant dialog content is emptied as well.
        If Not cCom.EsVisible("AGENDA_PARTICIPANTES_NUEVO") Then Return pAuxReturnQuitarcontrol(Me.MdlActMdContentPart)
        ' Only the two participant types go on. Example: passing Responder here clears the
        ' participant dialog and returns False.
        If TipoRespuesta <> cCatalogProcesoBoton.eBotonPredefinido.AniadirParticipante And TipoRespuesta <> cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante Then Return pAuxReturnQuitarcontrol(Me.MdlActMdContentPart)
        '
        oControl = New HtmlControls.HtmlInputButton
        oControlSpan = New HtmlControls.HtmlGenericControl("span")
        '
        Dim NombreSrcIcono As String
        Dim NombreSrcImagen As String
        Dim NombreSrcIconoHover As String
        Dim SeccionBoton As cCatalogProcesoBoton.eBotonSeccion
        NombreSrcIcono = "nuevoparticipante"
        ' Example: AniadirParticipante gives "nuevoparticipantePt" and NotificarParticipante gives
        ' "nuevoparticipanteNt".
        If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.AniadirParticipante Then NombreSrcIcono &= "Pt"
        If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante Then NombreSrcIcono &= "Nt"
        ' Participantes is passed with B to the page's indexer. In the lateral case, Case Else
        ' also sends Participantes and any unmatched section to the participants container.
        SeccionBoton = Me(B, cCatalogProcesoBoton.eBotonSeccion.Participantes)
        Select Case SeccionBoton
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow 'Uidentifier="br", que indica que es un BOTON DE CABECERA
                NombreSrcImagen = "cabecera_boton_aniadirpart.png"
                NombreSrcIconoHover = "cabecera_boton_aniadirpart_hover.png"
                ' The notify variant swaps in the "msj" image pair for both the normal and hover
                ' states.
                If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante Then
                    NombreSrcImagen = "cabecera_boton_aniadirpartmsj.png"
                    NombreSrcIconoHover = "cabecera_boton_aniadirpartmsj_hover.png"
                End If
                If Not ConstruirBotonBase(B, oControlSpan, oControl, NombreSrcIcono, NombreSrcImagen, NombreSrcIconoHover) Then Return pAuxReturnQuitarcontrol(Me.MdlActMdContentPart)
            Case Else
                oncColumnaDer = Me.ConstruirBotonBase_Lateral(B, oControlSpan, oControl, NombreSrcIcono)
                If oncColumnaDer Is Nothing Then Return pAuxReturnQuitarcontrol(Me.MdlActMdContentPart) 'El botón tiene unas condiciones de visibilidad y no cumple las condiciones
                Select Case SeccionBoton
                    Case cCatalogProcesoBoton.eBotonSeccion.Acciones : pContenedorAccionesProcesoLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Respuestas : pContenedorAccionesRespuestaLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Documentos : pContenedorAccionesDocumentoLateral.Controls.Add(oncColumnaDer)
                    Case Else : pContenedorAccionesParticipantesLateral.Controls.Add(oncColumnaDer)
                End Select
        End Select
        '
        Dim Aux_NuevoLiteral As String
        Dim Aux_modoNormal As String
        Dim Aux_modo As _Apunte.eModoAgenda
        Aux_NuevoLiteral = String.Empty
        Aux_modoNormal = String.Empty
        ' This starting value is overwritten in both branches below.
        Aux_modo = _Apunte.eModoAgenda.ModoParticipanteNotificado
        If TipoRespuesta = cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante Then
            Aux_NuevoLiteral = cCom.GetWord("¬Nuevo notificado", Nothing)
            Aux_modoNormal = cCom.GetWord("¬Notificado", Nothing)
            Aux_modo = eModoAgenda.ModoParticipanteNotificado
        Else
            Aux_NuevoLiteral = cCom.GetWord("¬Nuevo participante", Nothing)
            Aux_modoNormal = cCom.GetWord("¬Participante", Nothing)
            Aux_modo = eModoAgenda.ModoParticipanteNormal
        End If
        ' The click stores the integer value of the chosen mode on the title element as
        ' data-partmode and sets the dialog title and field label. It focuses the name box once
        ' the modal is shown, then opens it. The translated texts pass through
        ' Str2JavascriptParametro, so they are embedded as quoted JavaScript strings.
        oControl.Attributes("onclick") = "dv=document.getElementById('MdlActMdContentPart').style.display='block'; " & _
            " $('#MdlActMdPart_Tit').attr('data-partmode','" & CInt(Aux_modo).ToString & "').text(" & cUtilCadena.Str2JavascriptParametro(Aux_NuevoLiteral, "'") & "); " & _
            " $('#TitleNuevoComoParticipante').text(" & cUtilCadena.Str2JavascriptParametro(Aux_modoNormal, "'") & "); $('#MdlActMdPart').on('shown.bs.modal',function(){$('#TxtNuevoComoParticipante').focus();}); $('#MdlActMdPart').modal();"
        '
        Return True
    End Function
    ''' <summary>
    ''' Clears the child controls of the given container and returns False, so callers can hide a
    ''' related dialog and report failure in one Return statement.
    ''' </summary>
    Private Function pAuxReturnQuitarcontrol(ByVal aControl As Control) As Boolean
        aControl.Controls.Clear()
        Return False
    End Function
    ''' <summary>
    ''' Construye el botón Añadir documento
    ''' </summary>
    ''' <param name="B">Botón a construir</param>
    ''' <remarks></remarks>
    Public Function ConstruirBotonAniadirDocumento(ByVal B As cCatalogProcesoBoton) As Boolean
        Dim oControl As HtmlControls.HtmlInputButton
        Dim oControlSpan As HtmlControls.HtmlGenericControl
        Dim oncColumnaDer As HtmlControls.HtmlGenericControl
        '       
        If (Not cCom.EsVisible("AGENDA_DOCUMENTOS")) Then Return pAuxReturnQuitarcontrol(Me.TDVistaProcArch_controles)
        ' Every early exit clears TDVistaProcArch_controles, so the document controls disappear
        ' together with the button.
        If Not cCom.EsVisible("AGENDA_DOCUMENTOS_NUEVO") Then Return pAuxReturnQuitarcontrol(Me.TDVistaProcArch_controles)
        '
        oControl = New HtmlControls.HtmlInputButton
        oControlSpan = New HtmlControls.HtmlGenericControl("span")
        '
        Dim NombreSrcIcono As String
        Dim NombreSrcImagen As String
        Dim NombreSrcIconoHover As String
        Dim SeccionBoton As cCatalogProcesoBoton.eBotonSeccion
        NombreSrcIcono = "nuevodocumento"
        ' Documentos is passed with B to the page's indexer. In the lateral case, Case Else sends
        ' Documentos and any unmatched section to the documents container.
        SeccionBoton = Me(B, cCatalogProcesoBoton.eBotonSeccion.Documentos)
        Select Case SeccionBoton
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow 'Uidentifier="br", que indica que es un BOTON DE CABECERA
                NombreSrcImagen = "cabecera_boton_aniadirdoc.png"
                NombreSrcIconoHover = "cabecera_boton_aniadirdoc_hover.png"
                If Not ConstruirBotonBase(B, oControlSpan, oControl, NombreSrcIcono, NombreSrcImagen, NombreSrcIconoHover) Then Return pAuxReturnQuitarcontrol(Me.TDVistaProcArch_controles)
            Case Else
                oncColumnaDer = Me.ConstruirBotonBase_Lateral(B, oControlSpan, oControl, NombreSrcIcono)
                If oncColumnaDer Is Nothing Then Return pAuxReturnQuitarcontrol(Me.TDVistaProcArch_controles) 'El botón tiene unas condiciones de visibilidad y no cumple las condiciones
                ' The fixed ID "encuentrame" is given only to the lateral wrapper, never to the
                ' header version.
                oncColumnaDer.ID = "encuentrame"
                Select Case SeccionBoton
                    Case cCatalogProcesoBoton.eBotonSeccion.Acciones : pContenedorAccionesProcesoLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Respuestas : pContenedorAccionesRespuestaLateral.Controls.Add(oncColumnaDer)
                    Case cCatalogProcesoBoton.eBotonSeccion.Participantes : pContenedorAccionesParticipantesLateral.Controls.Add(oncColumnaDer)
                    Case Else : pContenedorAccionesDocumentoLateral.Controls.Add(oncColumnaDer)
                End Select
        End Select
        ' The button only forwards its click to a file input: Explorer 9 or older gets
        ' FileUploadArchivoOld, and every other browser gets FileUploadArchivo.
        If cUtilMisc.EsExplorer9_O__Menor(Me) Then
            oControl.Attributes("onclick") = "$('#FileUploadArchivoOld').click();"
        Else
            oControl.Attributes("onclick") = "$('#FileUploadArchivo').click();"
        End If
        '
        Return True
    End Function
#End Region

#Region "Construcción secciones de actividad"
    ''' <summary>
    ''' Construye la sección proceso
    ''' </summary>
    ''' <param name="B">Botón a construir</param>
    ''' <param name="ControlPadre">Control donde se añade el botón</param>
    ''' <remarks></remarks>
    Public Sub ConstruirSeccionProceso(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Control)
        Dim oControlSpanDiv As HtmlControls.HtmlGenericControl
        '
        If Not Me.EsProceso Then Exit Sub
        ' Only in Lateral_1 position are the bifurcation, action and assume/delegate containers
        ' gathered into a new div that is passed to ConstruirSeccionBase. Adding a control in
        ' ASP.NET removes it from any previous parent, so the containers move under this div.
        If Me.PosicionMenu = _Apunte.cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Lateral_1 Then
            oControlSpanDiv = New HtmlControls.HtmlGenericControl("div")
            oControlSpanDiv.Controls.Add(pContenedorBifurcacionesLateral)
            oControlSpanDiv.Controls.Add(pContenedorAccionesProcesoLateral)
            oControlSpanDiv.Controls.Add(pContenedorAsumirDelegarLateral)

            ' These IDs give the moved containers fixed server IDs under the
            ' menu_proceso_secciones__ prefix.
            pContenedorBifurcacionesLateral.ID = "menu_proceso_secciones__bifurcaciones"
            pContenedorAccionesProcesoLateral.ID = "menu_proceso_secciones__acciones"
            pContenedorAsumirDelegarLateral.ID = "menu_proceso_secciones__asumirdelegar"

            ' This tab shows no counters, so both counter arguments are 0.
            ConstruirSeccionBase(B, CONSTabButtonActividadProceso, "javascript:Visualizacion_Actividad(this);", 0, 0, ControlPadre, oControlSpanDiv)
        Else
            ConstruirSeccionBase(B, CONSTabButtonActividadProceso, "javascript:Visualizacion_Actividad(this);", 0, 0, ControlPadre, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of ConstruirSeccionProceso for activities that are not processes; it wraps only the
    ''' actions container.
    ''' </summary>
    Public Sub ConstruirSeccionDatos(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Control)
        Dim oControlSpanDiv As HtmlControls.HtmlGenericControl
        '
        If Me.EsProceso Then Exit Sub
        If Me.PosicionMenu = _Apunte.cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Lateral_1 Then
            oControlSpanDiv = New HtmlControls.HtmlGenericControl("div")
            oControlSpanDiv.Controls.Add(pContenedorAccionesProcesoLateral)

            ' This is the same ID that ConstruirSeccionProceso assigns, but the opposite EsProceso
            ' guards mean only one of the two methods ever sets it in a request.
            pContenedorAccionesProcesoLateral.ID = "menu_proceso_secciones__acciones"

            ConstruirSeccionBase(B, CONSTabButtonActividadDatos, "javascript:Visualizacion_Actividad(this);", 0, 0, ControlPadre, oControlSpanDiv)
        Else
            ConstruirSeccionBase(B, CONSTabButtonActividadDatos, "javascript:Visualizacion_Actividad(this);", 0, 0, ControlPadre, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Construye la sección de fases
    ''' </summary>
    ''' <param name="B">Botón a construir</param>
    ''' <param name="ControlPadre">Control donde se añade el botón</param>
    ''' <remarks></remarks>
    Public Sub ConstruirSeccionFases(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Control)
        ' The phases tab exists only for processes that have the AGENDA_PROCESO_FASES key visible.
        If Not Me.EsProceso Then Exit Sub
        If Not cCom.EsVisible("AGENDA_PROCESO_FASES") Then Exit Sub
        ' The total and unread counters come from pAux only when AGENDA_CONTADOR_FASES is visible;
        ' otherwise both are 0. IIf evaluates both arms, so the pAux counters are read in either
        ' case.
        ConstruirSeccionBase(B, CONSTabButtonFases, "javascript:Visualizacion_Actividad(this);", CType(IIf(cCom.EsVisible("AGENDA_CONTADOR_FASES"), Me.pAux.ContadorDeFases, 0), Integer), CType(IIf(cCom.EsVisible("AGENDA_CONTADOR_FASES"), Me.pAux.ContadorDeFasesSinLeer, 0), Integer), ControlPadre, Nothing)
    End Sub
    ''' <summary>
    ''' Construye la sección Participantes
    ''' </summary>
    ''' <param name="B">Botón a construir</param>
    ''' <param name="ControlPadre">Control donde se añade el botón</param>
    ''' <remarks></remarks>
    Public Sub ConstruirSeccionParticipantes(ByVal B As cCatalogProcesoBoton, ByVal ControlPadre As Control)
        ' Unlike the process and data tabs, this one has no EsProceso check and depends only on
        ' the AGENDA_PARTICIPANTES key.
        If Not cCom.EsVisible("AGENDA_PARTICIPANTES") Then Exit Sub
        Dim spnColumnaDer As HtmlControls.HtmlGenericControl = Nothing
        ' Outside Lateral_1, spnColumnaDer stays Nothing and the participants container is not
        ' moved.
        If Me.PosicionMenu = _Apunte.cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Lateral_1 Then
            spnColumnaDer = New HtmlControls.HtmlGenericControl("div")
            spnColumnaDer.Controls.Add(pContenedorAccionesParticipantesLateral)
            pContenedorAccionesParticipantesLateral.ID = "menu_proceso_secciones__participantes"
        End If
        ' The counters follow the same rule as the phases tab, here gated by
        ' AGENDA_CONTADOR_PARTICIPANTES.
        ConstruirSeccionBase(B, CONSTabButtonActividadParticipantes, "javascript:Visualizacion_Actividad(this);", CType(IIf(cCom.EsVisible("AGENDA_CONTADOR_PARTICIPANTES"), Me.pAux.ContadorDeParticipantes, 0), Integer), CType(IIf(cCom.EsVisible("AGENDA_CONTADOR_PARTICIPANTES"), Me.pAux.ContadorDeParticipantesSinLeer, 0), Integer), ControlPadre, spnColumnaDer)
    End Sub
#End Region

End Class
