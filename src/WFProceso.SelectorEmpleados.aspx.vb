' Code-behind for the process page's action buttons: reply, sign, cancel, open in a new window,
' delegate, add a delegate, assume control, pick an employee for a selectable role, and add a
' participant or notified person. Every employee-picking action goes through
' Expandir_SelectorDeEmpleados, which puts an iframe on WFSelectorEmpleados.aspx in the modal
' layer and passes it a per-agenda session key and the ID of the hidden result button for the
' chosen mode. The matching Contraer_* handler pops the iframe ID from the modal stack kept in
' Hidden_IndicativoModal, reads the chosen contract back from that session key, and loads the
' employee. Delegate, add-delegate and assume call GuardarDatos before changing Proceso so unsaved
' edits are kept, then either redirect to the page again or reload the phase history. On-screen
' notices travel either through a session entry keyed by agenda or through the body's onload
' script.
Imports System.Web.UI.WebControls
Imports _Comunes.cFuncionesAuxiliaresSistema
Imports System.Web
Imports System.Web.UI

Imports _Comunes
Imports _Comunes.Ficheros
Imports _Apunte
Imports _Apunte.cAccesoDatosGD
Imports _Apunte.cProceso
Imports _Apunte.cEmpleado
Imports System.Web.UI.HtmlControls
Imports _Comunes.cUtilCadena
Imports System.Web.Services
Imports _UtilLDAP.LDAP
Imports System.Web.Script.Serialization

Partial Public Class WFProceso
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Any exception from EliminarDatos is logged and shown as an alert on the page body instead of
    ''' propagating.
    ''' </summary>
    Protected Sub ImageButtonEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            EliminarDatos()
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonEliminar_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ImageButtonCancelar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Passes a fresh EventArgs so the image button and the plain button share one cancel path.
        ButtonCancelar_Click(sender, New System.EventArgs)
    End Sub

    Protected Sub ButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A page opened in its own window is closed; otherwise the user is sent away from it in
        ' single-window mode.
        If pAbiertoEnNuevaVentana Then
            PAux_SalirYCerrarLaPagina()
        Else
            pAux_SalirDeLaPagina_EnModoVentanaUnica(False, Nothing)
        End If
    End Sub

    Protected Sub ImageButtonResponder_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        'Expandir
        Try
            ' ButtonResponder_Click has its own Try/Catch, so this outer Catch only sees errors
            ' raised outside it.
            ButtonResponder_Click(sender, New System.EventArgs)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonResponder_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ButtonResponder_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Expandir ...
            ExpandirFormularioRespuesta(String.Empty)

            'Decimos a javascript que debe mostrar la capa en lugar del botón.            
            INFO_Tocado.Value = "1"
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ButtonResponder_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ImageButtonAbrirEnNuevaVentana_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim pURLRel As String
            ' The redirects after delegating and assuming append &navigate=1 only when the page is
            ' not in its own window, so removing it gives the URL a standalone window should load.
            pURLRel = pURLRelativa()
            pURLRel = pURLRel.Replace("&navigate=1", String.Empty)
            ' The credential is created after the strip, so it is made for the same URL that
            ' window.open receives.
            cCom.CrearCredencial(pURLRel, "")

            Dim pTarget As String
            Dim AbrirNuevaVentana As String
            ' A missing config value becomes an empty string and lowercased, trimmed text is
            ' compared, so only "_tab" (any case, any padding) is matched.
            AbrirNuevaVentana = cCom.Get_ConfigValue2String("CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA", String.Empty).ToLower.Trim
            ' With "_tab" the features string is empty, so the browser opens a tab; any other
            ' value asks for a 1000x800 popup without toolbar, menu or address bar.
            pTarget = IIf(AbrirNuevaVentana = "_tab", String.Empty, "toolbar=0,menubar=0,resizable=1,scrollbars=1,fullscreen=0,location=0,directories=0,status=1,width=1000,height=800")
            ' The script is kept in session under "UltimoMensaje", then the page is left. The
            ' window name "Proceso_" plus the agenda id makes a second open of the same agenda
            ' reuse its named window rather than open another.
            Session("UltimoMensaje") = " window.open(" & cUtilCadena.Str2JavascriptParametro(pURLRel, "'") & ",'Proceso_" & _
                pParamIdAgenda & "'," & cUtilCadena.Str2JavascriptParametro(pTarget, "'") & ");"
            pAux_SalirDeLaPagina_EnModoVentanaUnica(False, Nothing)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAbrirEnNuevaVentana_Click", Me, MyBody.ID)
        End Try
    End Sub

#Region "Formulario de respuesta"

    ''' <summary>
    ''' The title is a key for cCom.GetWord, so the header shows its translation, not the raw text.
    ''' </summary>
    Public Sub ExpandirFormularioRespuesta(ByVal TituloFormularioRespuesta As String)
        If Not cUtilCadena.IsNull(TituloFormularioRespuesta) Then
            Me.WUCResponderActividad.TxtCabecera = cCom.GetWord(TituloFormularioRespuesta, Nothing)
        End If
        Me.WUCResponderActividad.ExpandirVistaModal()
    End Sub


#End Region

#Region "Formulario de firmas"

    Public Sub ExpandirFormularioDeFirmas(ByVal DocumentosParafirma As Collection)
        Dim pAuxToken As String
        Dim pURLApp As String

        ' The token is built from the documents to sign and is the only thing the signing page
        ' receives in its query string.
        pAuxToken = cTokenFirma.CrearTokenFirma(cCom, DocumentosParafirma)

        pURLApp = cCom.GetOpcionValue("FIRMAELEC_URLApp")
        ' With no FIRMAELEC_URLApp option the relative default is used, e.g. "../webfirma/"
        ' becomes "../webfirma/firmad.aspx?tk=" followed by the token; a value without a trailing
        ' slash gets one added.
        If cUtilCadena.IsNull(pURLApp) Then pURLApp = "../webfirma/"
        pURLApp = pURLApp.Trim & IIf(pURLApp.EndsWith("/"), String.Empty, "/") & "firmad.aspx?tk=" & pAuxToken

        WUCFirmaDocumentos.URLTk = pURLApp
        WUCFirmaDocumentos.ExpandirVistaModal()
    End Sub

#End Region

#Region "Delegar"

    ''' <summary>Abre el selector de empleados, para que el usuraio delegue el control a otro empleado.</summary>
    Protected Sub ImageButtonDelegar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'pTipoUso = 2  >> delegar
            'Expandimos la lista de empleados ...
            Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Delegar, "")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonDelegar_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>Abre el selector de empleados, para que el usraio elija un empleado y lo añada como delegado.</summary>
    Protected Sub ImageButtonAniadirDelegado_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'pTipoUso = 6 >> proponer usuario
            Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_Delegado, "")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAniadirDelegado_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Aux1 is used only by Proponer_area, Proponer_grupo and Proponer_rol, where its ToString goes
    ''' into the query string; other modes ignore it.
    ''' </summary>
    Protected Sub Expandir_SelectorDeEmpleados(ByVal Modo As cAuxProceso.eModoDeUsarElSelectorDeEmpleados, Optional ByVal Aux1 As Object = "")
        Try
            Dim pIFRAMESELECTOREMPLEADOS As HtmlGenericControl
            pIFRAMESELECTOREMPLEADOS = New System.Web.UI.HtmlControls.HtmlGenericControl("iframe")
            pIFRAMESELECTOREMPLEADOS.ID = "IFRAMESELECTOREMPLEADOS"
            pIFRAMESELECTOREMPLEADOS.Style("width") = "100%"
            pIFRAMESELECTOREMPLEADOS.Style("height") = "100%"
            pIFRAMESELECTOREMPLEADOS.Style("left") = ""
            pIFRAMESELECTOREMPLEADOS.Style("top") = ""
            pIFRAMESELECTOREMPLEADOS.Attributes("scrolling") = "yes"

            'Session para intercambiar los datos entre el WFSelectorEmpleados y WFProceso.
            Dim pAuxDatoEmpleado As String
            ' One exchange key per agenda, e.g. "PROCESO_42_INTERCAMBIO" for agenda 42.
            ' Session.Add replaces an existing entry, so setting it to Nothing drops any pick left
            ' from an earlier opening before the selector writes a new one.
            pAuxDatoEmpleado = ("PROCESO_" & pAux.pAgenda.IdAgenda & "_" & "INTERCAMBIO")
            Session.Add(pAuxDatoEmpleado, Nothing)
            ' Kept for the selectable role's pick: a new item's advance clears its ids when it stops here.
            ViewState("DatoEmpleado") = pAuxDatoEmpleado

            Dim pIDControlASimularBotonEnSuperior As String
            Dim pURL_WFSelectorEmpleados As String = "./WFSelectorEmpleados.aspx"
            pIDControlASimularBotonEnSuperior = String.Empty
            ' The selector gets the ID of the hidden result button it must trigger. The
            ' Proponer_area, Proponer_grupo and Proponer_rol modes fall to Case Else and share the
            ' selectable-role button.
            Select Case Modo
                Case cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Delegar
                    pIDControlASimularBotonEnSuperior = ButtonResultadoSelectorEmpleadosDelegar.ID

                Case cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_Delegado
                    pIDControlASimularBotonEnSuperior = ButtonResultadoSelectorEmpleadosAniadirDelegado.ID

                Case cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Nuevo_Participante, cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Nuevo_Notificado
                    pIDControlASimularBotonEnSuperior = ButtonResultadoAniadirParticipante.ID

                Case Else
                    pIDControlASimularBotonEnSuperior = ButtonResultadoRollEmpleadoSeleccionable.ID

            End Select

            ' For agenda 42 in Delegar mode this gives "./WFSelectorEmpleados.aspx?modo=" plus the
            ' enum's integer, "&identif=42_DELEGAR&campoforzarpostback=" plus the result button
            ' ID, "&DatoEmpleado=PROCESO_42_INTERCAMBIO". The identif suffix is "_DELEGAR" in
            ' every mode.
            pIFRAMESELECTOREMPLEADOS.Attributes("src") = pURL_WFSelectorEmpleados & "?modo=" & CInt(Modo).ToString & "&identif=" & pAux.pAgenda.IdAgenda & "_" & "DELEGAR" & "&campoforzarpostback=" & pIDControlASimularBotonEnSuperior & "&DatoEmpleado=" & pAuxDatoEmpleado

            ' Only the two delegation modes get the agenda; they get the delegation role only when
            ' Proceso is loaded. Proponer_rol adds its own rol parameter from Aux1 below.
            If ((Modo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Delegar) Or Modo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_Delegado) Then
                pIFRAMESELECTOREMPLEADOS.Attributes("src") = pIFRAMESELECTOREMPLEADOS.Attributes("src") + "&" + "agenda=" + pAux.pAgenda.IdAgenda
                If Me.Proceso IsNot Nothing Then pIFRAMESELECTOREMPLEADOS.Attributes("src") = pIFRAMESELECTOREMPLEADOS.Attributes("src") + "&" + "rol=" + Me.Proceso.Tipo_Rol_Delegar
            End If

            ' With the default Aux1 of "" this adds an empty "area=" parameter.
            If Modo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_area Then pIFRAMESELECTOREMPLEADOS.Attributes("src") = pIFRAMESELECTOREMPLEADOS.Attributes("src") + "&" + "area=" + Aux1.ToString

            If Modo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_grupo Then pIFRAMESELECTOREMPLEADOS.Attributes("src") = pIFRAMESELECTOREMPLEADOS.Attributes("src") + "&" + "grupo=" + Aux1.ToString

            If Modo = cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Proponer_rol Then pIFRAMESELECTOREMPLEADOS.Attributes("src") = pIFRAMESELECTOREMPLEADOS.Attributes("src") + "&" + "rol=" + Aux1.ToString

            ' The modal stack is stored as a string in a hidden field. The iframe ID is pushed
            ' only when it is not already on top, so opening the selector twice leaves one entry
            ' for the Contraer_* handlers to pop.
            Dim pAuxSS As cStringStack
            pAuxSS = New cStringStack(Hidden_IndicativoModal.Value)
            If pAuxSS.Peek.Value <> pIFRAMESELECTOREMPLEADOS.ID Then
                pAuxSS.Push(New cStringStackItem(pIFRAMESELECTOREMPLEADOS.ID))
                Hidden_IndicativoModal.Value = pAuxSS.ToString
            End If
            ' Clearing first keeps a single selector iframe in the modal layer.
            Me.DivCapaModal.Controls.Clear()
            Me.DivCapaModal.Controls.Add(pIFRAMESELECTOREMPLEADOS)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Expandir_SelectorDeEmpleados", Me, "MyBody")
        End Try
    End Sub

    ''' <remarks>Contrae el selector de empleados, y hace el post-proceso:
    ''' delegamos el control del proceso en el empleado elegido en el selector de empleados.
    ''' </remarks>
    Protected Sub Contraer_SelectorEmpleados_Delegar(ByVal Sender As Object, ByVal E As EventArgs)
        ' The top entry is popped only when it is the selector's iframe, so other modal layers on
        ' the stack are left alone.
        Try
            Dim pAuxSS As cStringStack
            pAuxSS = New cStringStack(Hidden_IndicativoModal.Value)
            If pAuxSS.Peek.Value = "IFRAMESELECTOREMPLEADOS" Then
                pAuxSS.Pop()
                Hidden_IndicativoModal.Value = pAuxSS.ToString
            End If

            'Recuperamos el empleado delegado.
            Dim pAuxDatoEmpleado As String
            ' The key is rebuilt from the agenda id the same way Expandir_SelectorDeEmpleados
            ' built it.
            pAuxDatoEmpleado = Session("PROCESO_" & pAux.pAgenda.IdAgenda & "_" & "INTERCAMBIO")

            Dim pEmpleado As New cEmpleado(cCom)
            ' If the contract fails to load or has an empty id, nothing is saved, delegated or
            ' redirected, and the user stays on the page.
            If pEmpleado.LoadXContrato(pAuxDatoEmpleado) AndAlso pEmpleado.IDContrato <> "" Then
                'Ok guardamos antes de delegar -> esto para no perder los cambios.
                GuardarDatos(False, False, False, False)

                'Idioma por defecto...
                Dim pIdIdiomaUsar As String
                Dim pNomFase As String
                Dim pNomFaseSinTraducir As String

                pNomFase = String.Empty
                pIdIdiomaUsar = String.Empty
                pNomFaseSinTraducir = String.Empty
                ' The phase's catalog text is split into a translated name for screen messages and
                ' an untranslated one for stored messages, both returned through ByRef arguments.
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Me.Proceso.CatalogFase(False).Texto, pIdIdiomaUsar, pNomFase, pNomFaseSinTraducir)

                Dim pMensajeDefectoNoSustituido As String
                ' Message for the screen, built from already translated pieces.
                pMensajeDefectoNoSustituido = cCom.MiEmpleadoObject.NombreCompleto & " " & cCom.GetWord("¬ha delegado el control exclusivo de la fase a", Nothing) & " " & pEmpleado.NombreCompleto & " [" & pNomFase & "] "


                'Inicializamos el teco ...
                Dim pMensajeParaRel As String
                ' Message for storage: the action text and phase name stay wrapped in [%...%]
                ' markers instead of being translated now.
                pMensajeParaRel = cCom.MiEmpleadoObject.NombreCompleto & " [%¬ha delegado el control exclusivo de la fase a%]" & pEmpleado.NombreCompleto & " [[%" & pNomFaseSinTraducir & "%]] "

                ' A configured template replaces the stored message, with the chosen employee as
                ' the one who assumes and the current user as the one who delegates. With no
                ' template, the message built above is stored as it is.
                pProcesarAvisoAsumirDelegarPersonalizado_ParaGuardarEnTablaDERespuestas(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_DELEGAR"), pMensajeParaRel, pEmpleado, cCom.MiEmpleadoObject, pNomFaseSinTraducir)
                Proceso.DelegarControlDelProceso(cCom.MiContratoId, pEmpleado.IDContrato, pMensajeParaRel)

                ' The notice is kept in session under a key with the agenda id, because the
                ' redirect below discards this response's page.
                If cCom.EsVisible("CONFIG_PROCESO_AVISO_DELEGAR") Then
                    pProcesarAvisoAsumirDelegarPersonalizado(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_DELEGAR"), pMensajeDefectoNoSustituido, pEmpleado, cCom.MiEmpleadoObject, pNomFase)
                    Session("UltimoMensaje" & Me.pParamIdAgenda) = "ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(pMensajeDefectoNoSustituido) & "',null,null);"
                End If

                Dim pAuxURL As String
                ' Redirect(url, False) does not end the response, so no ThreadAbortException
                ' reaches the Catch below.
                pAuxURL = "./WFProceso.aspx?" & "Id=" & Me.pAux.pAgenda.IdAgenda & IIf(pAbiertoEnNuevaVentana, "", "&navigate=1")
                cCom.CrearCredencial(pAuxURL, "")
                Response.Redirect(pAuxURL, False)
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Contraer_SelectorEmpleados_Delegar", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a translated screen notice from a template. An empty template leaves MensajeXDefecto
    ''' untouched. A placeholder whose employee is Nothing stays in the text. For example,
    ''' "[%nombreusuariodelega%] &gt; [%nombreusuarioasume%] ([%nombrefase%])" becomes the
    ''' delegating name, "&gt;", the assuming name and the translated phase, and then goes through
    ''' GetWord.
    ''' </summary>
    Protected Sub pProcesarAvisoAsumirDelegarPersonalizado(ByVal PlantillaMensaje As String, ByRef MensajeXDefecto As String, ByVal EmpleadoAsume As cEmpleado, ByVal EmpleadoDelega As cEmpleado, ByVal NombreDeFaseTraducido As String)
        'Inicializamos el teco ...
        If IsNull(PlantillaMensaje) Then
            Exit Sub
        End If

        If EmpleadoAsume IsNot Nothing Then PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombreusuarioasume%]", EmpleadoAsume.NombreCompleto, True)
        If EmpleadoDelega IsNot Nothing Then PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombreusuariodelega%]", EmpleadoDelega.NombreCompleto, True)
        PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombrefase%]", NombreDeFaseTraducido, True)
        If Not IsNull(PlantillaMensaje) Then MensajeXDefecto = cCom.GetWord(PlantillaMensaje, Nothing)
    End Sub

    ''' <summary>
    ''' Same substitution as pProcesarAvisoAsumirDelegarPersonalizado, except the phase is inserted
    ''' as a marker. For example, a phase "Revision" becomes "[%¬Revision%]" inside the stored text
    ''' rather than its translation.
    ''' </summary>
    Protected Sub pProcesarAvisoAsumirDelegarPersonalizado_ParaGuardarEnTablaDERespuestas(ByVal PlantillaMensaje As String, ByRef MensajeXDefecto As String, ByVal EmpleadoAsume As cEmpleado, ByVal EmpleadoDelega As cEmpleado, ByVal NombreDeFaseSinTraducir As String)
        'Inicializamos el teco ...
        If IsNull(PlantillaMensaje) Then
            Exit Sub
        End If

        If EmpleadoAsume IsNot Nothing Then PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombreusuarioasume%]", EmpleadoAsume.NombreCompleto, True)
        If EmpleadoDelega IsNot Nothing Then PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombreusuariodelega%]", EmpleadoDelega.NombreCompleto, True)
        PlantillaMensaje = Reemplazar(PlantillaMensaje, "[%nombrefase%]", "[%¬" + NombreDeFaseSinTraducir + "%]", True)
        If Not IsNull(PlantillaMensaje) Then MensajeXDefecto = cCom.GetWord(PlantillaMensaje, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike Contraer_SelectorEmpleados_Delegar, this handler does not redirect. The notice is
    ''' added to this response's onload script and the phase history is reloaded in place.
    ''' </summary>
    Protected Sub Contraer_SelectorEmpleados_AniadirDelegado(ByVal Sender As Object, ByVal E As EventArgs)
        Try
            Dim pAuxSS As cStringStack
            pAuxSS = New cStringStack(Hidden_IndicativoModal.Value)
            If pAuxSS.Peek.Value = "IFRAMESELECTOREMPLEADOS" Then
                pAuxSS.Pop()
                Hidden_IndicativoModal.Value = pAuxSS.ToString
            End If

            'Recuperamos el empleado delegado.
            Dim pAuxDatoEmpleado As String
            pAuxDatoEmpleado = Session("PROCESO_" & pAux.pAgenda.IdAgenda & "_" & "INTERCAMBIO")

            Dim pEmpleado As New cEmpleado(cCom)
            ' An employee whose contract id is null or empty is ignored, and nothing is saved.
            If pEmpleado.LoadXContrato(pAuxDatoEmpleado) AndAlso IsNotNull(pEmpleado.IDContrato) Then
                'Ok guardamos antes de delegar -> esto para no perder los cambios.
                GuardarDatos(False, False, False, False)

                'Idioma por defecto...
                Dim pIdIdiomaUsar As String
                Dim pNomFase As String
                Dim pNomFaseSinTraducir As String

                pNomFase = String.Empty
                pIdIdiomaUsar = String.Empty
                pNomFaseSinTraducir = String.Empty
                cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Me.Proceso.CatalogFase(False).Texto, pIdIdiomaUsar, pNomFase, pNomFaseSinTraducir)


                Dim pMensajeDefectoNoSustituido As String
                pMensajeDefectoNoSustituido = cCom.MiEmpleadoObject.NombreCompleto & " " & cCom.GetWord("¬ha delegado el control de la fase a", Nothing) & " " & pEmpleado.NombreCompleto & " [" & pNomFase & "] "

                'Inicializamos el teco ...
                Dim pMensajeParaRel As String
                pMensajeParaRel = cCom.MiEmpleadoObject.NombreCompleto & " [%¬ha delegado el control de la fase a%]" & pEmpleado.NombreCompleto & " [[%" & pNomFaseSinTraducir & "%]] "

                pProcesarAvisoAsumirDelegarPersonalizado_ParaGuardarEnTablaDERespuestas(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_ANIADIRDELEGADO"), pMensajeParaRel, pEmpleado, cCom.MiEmpleadoObject, pNomFaseSinTraducir)
                Proceso.AniadirDelegadoControlDelProceso(cCom.MiContratoId, pEmpleado.IDContrato, pMensajeParaRel)

                If cCom.EsVisible("CONFIG_PROCESO_AVISO_ANIADIRDELEGADO") Then
                    pProcesarAvisoAsumirDelegarPersonalizado(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_ANIADIRDELEGADO"), pMensajeDefectoNoSustituido, pEmpleado, cCom.MiEmpleadoObject, pNomFase)
                    ' The call is appended to any existing onload script instead of replacing it.
                    Me.MyBody.Attributes("onload") = Me.MyBody.Attributes("onload") & " ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(pMensajeDefectoNoSustituido) & "');"
                End If

                'refrescamos los históricosw
                cAuxProceso.CargaHistoricoFases(cCom, pAux.pAgenda, Proceso.CatalogFaseId, TDVistaProcFases, cAuxProceso.eModoPresentacionProceso.Normal, False, True)
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Contraer_SelectorEmpleados_AniadirDelegado", Me, MyBody.ID)
        End Try
    End Sub

#End Region

#Region "Asumir"

    ''' <summary>
    ''' Assuming needs no employee pick, so this handler saves, records and redirects directly.
    ''' </summary>
    Protected Sub ImageButtonAsumir_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Ok guardamos antes de delegar -> esto para no perder los cambios.
            GuardarDatos(False, False, False, False)

            Dim pIdIdiomaUsar As String
            Dim pNomFase As String
            Dim pNomFaseSinTraducir As String
            pNomFase = String.Empty
            pIdIdiomaUsar = String.Empty
            pNomFaseSinTraducir = String.Empty
            cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Me.Proceso.CatalogFase(False).Texto, pIdIdiomaUsar, pNomFase, pNomFaseSinTraducir)

            Dim pMensajeDefectoNoSustituido As String
            pMensajeDefectoNoSustituido = cCom.GetWord("¬ha asumido el control de la fase", Nothing)
            Dim pMensajeParaRel As String
            pMensajeParaRel = cCom.MiNombre & " [%¬ha asumido el control%] [[%" & pNomFaseSinTraducir & "%]]"
            ' The user's name and the phase are added only when the translation is non-empty; an
            ' empty translation stays empty.
            If Not cUtilCadena.IsNull(pMensajeDefectoNoSustituido) Then pMensajeDefectoNoSustituido = cCom.MiNombre + " " + pMensajeDefectoNoSustituido + " [" + pNomFase + "]"

            ' No delegating employee is passed, so a [%nombreusuariodelega%] in the template
            ' remains as written.
            pProcesarAvisoAsumirDelegarPersonalizado_ParaGuardarEnTablaDERespuestas(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_ASUMIR"), pMensajeParaRel, cCom.MiEmpleadoObject, Nothing, pNomFaseSinTraducir)
            Proceso.AsumirControlDelProceso(cCom.MiContratoId, pMensajeParaRel)

            'RECUPERAMOS LA COLECCION ACTUALIZADA.
            Dim pContratosFaseActual As ArrayList
            pContratosFaseActual = Proceso.ContratosFaseActual(True)

            If cCom.EsVisible("CONFIG_PROCESO_AVISO_ASUMIR") Then
                pProcesarAvisoAsumirDelegarPersonalizado(cCom.Get_ConfigValue2("CONFIG_PROCESO_AVISO_ASUMIR"), pMensajeDefectoNoSustituido, cCom.MiEmpleadoObject, Nothing, pNomFase)
                ' The notice survives the redirect below in a session entry keyed by agenda, as in
                ' the delegate path.
                Session("UltimoMensaje" & Me.pParamIdAgenda) = " ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(pMensajeDefectoNoSustituido) & "');"
            End If

            Dim pAuxURL As String
            pAuxURL = "./WFProceso.aspx?" & "Id=" & Me.pAux.pAgenda.IdAgenda & IIf(pAbiertoEnNuevaVentana, "", "&navigate=1")
            cCom.CrearCredencial(pAuxURL, "")
            Response.Redirect(pAuxURL, False)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAsumir_Click", Me, MyBody.ID)
        End Try
    End Sub

#End Region

#Region "Rol seleccionable"

    ''' <summary>
    ''' Stores the picked employee for the selectable role and saves. Any failure leaves
    ''' pAux.pEmpleado_RolSelecionable unset or cleared.
    ''' </summary>
    Protected Sub Contraer_SelectorEmpleados_Seleccionable(ByVal Sender As Object, ByVal E As EventArgs)
        Try
            Dim pAuxSS As cStringStack
            pAuxSS = New cStringStack(Hidden_IndicativoModal.Value)
            If pAuxSS.Peek.Value = "IFRAMESELECTOREMPLEADOS" Then
                pAuxSS.Pop()
                Hidden_IndicativoModal.Value = pAuxSS.ToString
            End If


            'Recuperamos el empleado asignado.
            Dim pAuxDatoEmpleado As String
            ' The session key comes from ViewState rather than being rebuilt from the agenda id.
            pAuxDatoEmpleado = Session(CStr(ViewState("DatoEmpleado")))

            Dim pEmpleado As New cEmpleado(cCom)
            If pEmpleado.LoadXContrato(pAuxDatoEmpleado) Then
                'ok disponemos de la referencia del empleado.
            Else
                'Parece que el empleado no tiene un contrato vigente. Pues no lo podemos usar. 
                INFO_BIFURCACION_ID.Value = String.Empty
                Exit Sub
            End If

            pAux.pEmpleado_RolSelecionable = pEmpleado
            If pAux.pEmpleado_RolSelecionable IsNot Nothing Then
                If cUtilCadena.IsNull(pAux.pEmpleado_RolSelecionable.IDContrato) Then
                    'No existe, caso bastante surrealista. 
                    'El iEMPLEADO debe disponer de un IDContrato, que nos resrvamos los servicios del LDAP.
                    pAux.pEmpleado_RolSelecionable = Nothing
                    Exit Sub
                Else
                    ' This is the only call in these handlers that passes True as GuardarDatos'
                    ' second argument.
                    GuardarDatos(False, True, False, False)
                End If
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Contraer_SelectorEmpleados_Seleccionable", Me, MyBody.ID)
        End Try
    End Sub

#End Region

#Region "Añadir participante - notificado"

    Protected Sub LinkButtonNuevoParticipante_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The participant mode reports back through ButtonResultadoAniadirParticipante.
            Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Nuevo_Participante, "")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "LinkButtonNuevoParticipante_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Nuevo_Notificado reports back through the add-participant button, as Nuevo_Participante.
    ''' </summary>
    Protected Sub LinkButtonNuevoNotificado_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.Nuevo_Notificado, "")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "LinkButtonNuevoNotificado_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Postback target of the selector in both participant and notified modes;
    ''' pButtonResultadoAniadirParticipante_Click does the work.
    ''' </summary>
    Protected Sub ButtonResultadoAniadirParticipante_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        pButtonResultadoAniadirParticipante_Click()
    End Sub

#End Region

End Class
