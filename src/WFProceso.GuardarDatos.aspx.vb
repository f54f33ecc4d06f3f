' Saves a process agenda (a record handled by this page), optionally advances it to another phase,
' and adds buttons that open the phase's forms read-only. GuardarDatos runs in this order: it
' reads the posted page into the agenda, saves the agenda and any replies, and saves the main
' form. It then loads the selected branch and applies the phase change through
' GuardarCambiosDeEstado. Next it runs the branch action and its result functions, and it ends by
' leaving the page or redirecting back to WFProceso.aspx. Shared state includes the hidden field
' INFO_BIFURCACION_ID (the selected branch), a Session key "UltimoMensaje" plus the agenda id that
' queues client script for the next load, and up to two database transactions tracked by flags.
Imports _Apunte
Imports _Comunes
Imports System.Web.HttpContext
Imports system.web
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.UI


Partial Class WFProceso
    Inherits System.Web.UI.Page




#Region "Proceso"

    ''' <summary>
    ''' Returns True when nothing needs drawing: the feature is hidden, the page is not a process,
    ''' there is no phase, or there are no forms. It returns False only after an exception has been
    ''' logged and alerted.
    ''' </summary>
    Protected Function CargarFormulariosConsulta(ByRef Fase As cCatalogProcesoFase) As Boolean
        Try

            If Not cCom.EsVisible("AGENDA_PROCESO_FORMULARIOSCONSULTA") Then Return True
            If Not Me.EsProceso Or Fase Is Nothing Then Return True
            Dim InfoForms As ArrayList = Nothing
            If cUtilCadena.IsNotNull(INFO_BIFURCACION_ID.Value) Then
                If Fase.Bifurcaciones.Contains(INFO_BIFURCACION_ID.Value) Then


                    Dim B As cCatalogProcesoRespuesta = CType(Fase.Bifurcaciones.Item(INFO_BIFURCACION_ID.Value), cCatalogProcesoRespuesta)
                    InfoForms = B.InfoFormulariosEnModoConsulta_
                End If
            End If
            If InfoForms Is Nothing Then


                InfoForms = Fase.InfoFormulariosEnModoConsulta_
            End If
            If InfoForms Is Nothing Then Return True
            If InfoForms.Count = 0 Then Return True

            Dim FormPrincipal As String = String.Empty
            If Fase.Formulario IsNot Nothing Then
                FormPrincipal = Fase.Formulario.Nombre


            End If
            Dim ol As System.Web.UI.HtmlControls.HtmlGenericControl
            ' One ul element is added to the toolbar whenever there is at least one form, even if
            ' every button later goes to the side container.
            ol = New System.Web.UI.HtmlControls.HtmlGenericControl("ul")
            DivToolBar.Controls.Add(ol)
            For Each formcon As cInfoFormularioDinamico In InfoForms


                Dim F As cCatalogFormulario = formcon.Formulario
                If F Is Nothing Then Continue For


                Dim B As New cCatalogProcesoBoton(cCom)
                Dim BB As New System.Web.UI.HtmlControls.HtmlInputButton
                Dim SPANBTN As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                Dim TipoBoton As cCatalogProcesoBoton.eBotonSeccion = Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow)
                ' Forms not yet loaded are loaded by name, before their title is read. A form that
                ' fails to load gets no button.
                If F.EstadoDecarga <= 0 Then
                    Try
                        F.LoadXNombre(F.Nombre, Nothing)
                    Catch ex As Exception
                        Continue For
                    End Try
                End If
                Dim IdDivEnDiallogUI As String = F.Nombre & "_" & pAux.pAgenda.IdAgenda
                Dim tituloenformulario As String = cCom.CatalogAgenda.Nombre(pAux.pAgenda.Tipo) & "-" & pAux.pAgenda.IdAgenda & " : " & F.Titulo
                ' Ampersands are removed because the title is concatenated into the query string
                ' unencoded, where an "&" would start a new parameter.
                tituloenformulario = tituloenformulario.Replace("&", "")
                Dim u As String = "./WFFormulario.aspx?form=" & F.Nombre & "&id=" & pAux.pAgenda.IdAgenda & "&identif=" & IdDivEnDiallogUI & "&modo=page&readonly=1&cab=1&titulo=" & tituloenformulario & "&concambios=1"
                cCom.CrearCredencial(u, "")
                BB.Attributes("OnClick") = "window.open('" & u & "','" & IdDivEnDiallogUI.Replace(".", "_") & "',);"
                B.IdTipo = cCatalogProcesoBoton.eBotonPredefinido.ConsultarFormulario_
                B.Titulo = cCom.GetWord(F.Titulo)
                ' When the translated title is empty, the label falls back to the second
                ' dot-separated part of the form name. "Ventas.Pedido" gives "Pedido", and a name
                ' without a dot is used whole.
                If cUtilCadena.IsNull(cCom.GetWord(B.Titulo)) Then
                    Dim arrp() As String = F.Nombre.Split(".")
                    If arrp.Length > 1 Then
                        B.Titulo = arrp(1)
                    Else
                        B.Titulo = F.Nombre
                    End If
                End If
                B.Tooltip = cCom.GetWord("¬Abrir") & " " & cCom.GetWord("¬Formulario") & ":" & B.Titulo
                ' The element id is lowercased and trimmed, with dots turned into underscores. For
                ' example, "Ventas.Pedido " becomes "viewform_ventas_pedido".
                Dim viewform As String = "viewform_" & F.Nombre.ToLower.Trim.Replace(".", "_")

                If TipoBoton = cCatalogProcesoBoton.eBotonSeccion.Workflow Then
                    Me.ConstruirBotonBase(B, SPANBTN, BB, viewform, "proceso_formulario_adicional.png", "proceso_formulario_adicional.png")
                Else
                    Dim DIVCONTENEDOR As HtmlGenericControl = Me.ConstruirBotonBase_Lateral(B, SPANBTN, BB, viewform)
                    Me.pContenedorAccionesProcesoLateral.Controls.Add(DIVCONTENEDOR)
                End If
            Next

            Return True
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarBarraFormulariosConsulta", Me, "MyBody")
            Return False
        End Try

    End Function
#End Region
#Region "Cargar Datos"


    ''' <summary>
    ''' Retorna True si se ha guardado algún dato, sobre algún objeto del proceso
    ''' </summary>
    Protected Function GuardarDatos(Optional ByVal SalirDespuesDeGrabar As Boolean = False, Optional ByVal RefrescarPaginaDespuesDeGuardar As Boolean = True, Optional ByRef ErrorAlAvanzarProceso As Boolean = False, Optional ByRef IndicadorDeRedirect As Boolean = False) As Boolean


        ' EsTransaccionCerrada is True exactly while a transaction opened here is still pending.
        ' Every commit or rollback sets it back to False, and the outer Catch reads it to decide
        ' whether to roll back.
        Dim ConTransacciones As Boolean
        Dim EsTransaccionCerrada As Boolean

        INFO_BIFURCACION_ID.Value = INFO_BIFURCACION_ID.Value


        If RefrescarPaginaDespuesDeGuardar Then
            If Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) Is Nothing Then Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) = ""
        End If


        ' A concurrent modification stops the save before any transaction is opened, so nothing
        ' needs undoing.
        If pAux.pAgenda IsNot Nothing Then
            If pAux.pAgenda.EsModificacionConcurrente Then
                Return False


            End If
        End If

        Dim strMSGRET As String = String.Empty
        Dim sMsj As String = String.Empty
        Dim ModoTransaccionCerrada As Boolean = False
        Dim IndCambioDeFase As Boolean = False
        Dim EsProcesoTrasAvanzar As Boolean = False
        Dim RefrescarTrasSalir As Boolean = True
        Dim InvalidarFaseActual As Boolean = True
        Dim ArrResultados As cCalculoAccionResultados = Nothing


        Dim EjecutoResultados As Boolean = False

        ConTransacciones = cCom.Habilitado("CONFIG_PROCESO_USAR_TRANSACCIONES")
        ModoTransaccionCerrada = False
        EsTransaccionCerrada = False
        If ConTransacciones Then
            cBD.BeginTransaction()
            EsTransaccionCerrada = True
        End If

        Try

            ' If Web2Agenda fails, the helper shows a generic error, rolls back and clears the
            ' selected branch.
            If Not Me.Web2Agenda Then


                strMSGRET = strMSGRET & cCom.GetWord("¬Se ha producido un error al guardar los datos")
                Return Me.Error_Al_GuardarDatos_O_AvanzarDeFase(strMSGRET, False, ConTransacciones, True)
            End If


            Dim BifurcacionObligatoriaDePasoDeFaseParaGuardarCambios As Boolean
            ' A phase that requires advancing refuses a plain save when no branch is selected.
            ' strMSGRET is still empty here, so the helper does not raise a second alert on top of
            ' this one.
            If Me.EsProceso Then
                BifurcacionObligatoriaDePasoDeFaseParaGuardarCambios = Me.Proceso.CatalogFase.AvanceDeFaseObligatorio_
                Dim LabelSeleccionada As String = Me.BifurcacionSeleccionada
                Dim SeHaSeleccionadoUnaOpcionDeBifurcacion As Boolean = Not cUtilCadena.IsNull(LabelSeleccionada)
                If BifurcacionObligatoriaDePasoDeFaseParaGuardarCambios And Not SeHaSeleccionadoUnaOpcionDeBifurcacion Then

                    cUtilMisc.sMensajeAlert(cCom.GetWord("¬Error. Para guardar los cambios debe avanzar a la siguiente fase"), String.Empty, _Apunte.cApunteGen.eTiposDeAlert.ERROR, Me.Page, Me.MyBody.ID)

                    Return Me.Error_Al_GuardarDatos_O_AvanzarDeFase(strMSGRET, False, ConTransacciones, True)

                End If
            End If


            ' Records whether the agenda was new before saving. Failure paths use this to call
            ' LimpiarIds, and a failed phase advance also deletes the agenda that was just
            ' created.
            Dim TMP_Era_Nuevo As Boolean = Me.EsNuevo

#Region "Grabar Agenda"


            ' A new agenda is saved before replies are added, while an existing agenda gets its
            ' replies first and is saved afterwards. The reply box marks the other participants as
            ' unseen with (True, False), and the ajax reply uses pAux.RespuestaTodos and
            ' pAux.RespuestaCreador instead.
            If Me.EsNuevo Then
                If Not pAux.pAgenda.Save(strMSGRET) Then
                    Return Me.Error_Al_GuardarDatos_O_AvanzarDeFase(strMSGRET, TMP_Era_Nuevo, ConTransacciones, True)
                End If
                If Not cUtilCadena.IsNull(WUCResponderActividad.Respuesta) Then
                    pAux.pAgenda.AddRespuesta(WUCResponderActividad.Respuesta)
                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(True, False)
                    pAux.YaHayRespuestasEnEstaFase = True
                End If
                If WUCResponderajx IsNot Nothing AndAlso cUtilCadena.IsNotNull(WUCResponderajx.Value) Then
                    pAux.pAgenda.AddRespuesta(WUCResponderajx.Value)
                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(pAux.RespuestaTodos, pAux.RespuestaCreador)
                    pAux.YaHayRespuestasEnEstaFase = True
                End If

            Else
                If Not cUtilCadena.IsNull(WUCResponderActividad.Respuesta) Then
                    pAux.pAgenda.AddRespuesta(WUCResponderActividad.Respuesta)
                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(True, False)
                    pAux.YaHayRespuestasEnEstaFase = True
                End If
                If WUCResponderajx IsNot Nothing AndAlso cUtilCadena.IsNotNull(WUCResponderajx.Value) Then
                    pAux.pAgenda.AddRespuesta(WUCResponderajx.Value)
                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(pAux.RespuestaTodos, pAux.RespuestaCreador)
                    pAux.YaHayRespuestasEnEstaFase = True
                End If
                ' When another process has modified the agenda, Refrescar is called with the
                ' message before the save is attempted.
                If Me.pAux.pAgenda.EsModificacionConcurrente Then
                    Me.Refrescar("¬Los datos no pueden guardarse, han sido modificados simultáneamente por otro proceso con fecha más reciente")
                End If

                If Not pAux.pAgenda.Save(strMSGRET) Then

                    Return Me.Error_Al_GuardarDatos_O_AvanzarDeFase(strMSGRET, TMP_Era_Nuevo, ConTransacciones, True)
                End If
            End If

            If cCom.EsVisible("AGENDA_ALERT_GUARDAR") Then
                sMsj = cCom.GetWord("¬Se han guardado los datos")
            End If

#End Region

            Dim ControlPrincipal As cControlFormulario = Nothing

            'Avanzar Fase
            Dim ValidacionCorrecta As Boolean

            If Me.EsProceso Then
                Dim BIFRET As String = BifurcacionSeleccionada()
                Dim HayBifurcacionSeleccionada As Boolean = Not BIFRET = String.Empty
                'Se cumple la condición para que el Formulario pueda estar operativo.
                If pControlFormulario IsNot Nothing Then

                    ' By default the page's own form is saved. When advancing from a modal branch
                    ' form, that modal form is used instead, and its posted values are read first.
                    ' If that read fails, the branch stays selected (False is passed to the
                    ' helper) so it can be retried.
                    ControlPrincipal = pControlFormulario
                    If Me.pAvanzandoFaseDesdeFormularioModal Then
                        ControlPrincipal = DirectCast(pControlFormulario.ControlParaCrearFormulariosModales, cControlCampoConFormularioModal).MiControlFormularioModal
                        'Los datos que se capturan en el formulario
                        'son los que vienen en una bifrucacion.
                        If Not ControlPrincipal.Web2Form(strMSGRET) Then
                            Return Me.Error_Al_GuardarDatos_O_AvanzarDeFase(strMSGRET, TMP_Era_Nuevo, ConTransacciones, False)
                        End If
                    End If

                    ' Validation on save is on by default. The phase mode
                    ' AlGuardarFormularioPrincipalYPreviamenteALaCarga_ switches validation to
                    ' before loading. Further down, both flags are turned off when no branch is
                    ' selected, or when the branch appears bracketed in
                    ' pBifurcacionesSinValidacion; for example, BIFRET "7" matches "[7]".
                    Dim ValidarFormularioAlGuardarElFormulario As Boolean = True
                    Dim ValidarFormularioPreviamenteALaCarga As Boolean = False
                    'Existen 2 casos
                    '1-Hay bifurcacion: El onload de la bifurcacion se ejecuta/invoca antes que el Boton.
                    '2-No hay bifurcacion
                    If Me.Proceso.CatalogFase.CuandoValidarAvanceFase = cCatalogProcesoFase.eCuandoValidarAvanceFase.AlGuardarFormularioPrincipalYPreviamenteALaCarga_ Then
                        'Llamar al onload antes de guardar los datos
                        ValidarFormularioPreviamenteALaCarga = True
                        ValidarFormularioAlGuardarElFormulario = False
                    End If
                    ValidacionCorrecta = True
                    If Me.Proceso.CatalogFase.ValidarAlGuardar_ Then
                        'No esta impleemntado aun.
                        ValidacionCorrecta = False
                    Else
                        If HayBifurcacionSeleccionada Then
                            If Me.pBifurcacionesSinValidacion.Contains("[" & BIFRET & "]") Then
                                ValidacionCorrecta = True
                                ValidarFormularioAlGuardarElFormulario = False
                                ValidarFormularioPreviamenteALaCarga = False
                            End If

                        Else
                            ValidarFormularioAlGuardarElFormulario = False
                            ValidarFormularioPreviamenteALaCarga = False
                        End If
                    End If

                    ' When SaveForm_ fails, an open transaction is committed if ValidacionCorrecta
                    ' is True and rolled back otherwise. The failure is then audited and alerted,
                    ' ids are cleared for a new agenda, and the method returns without clearing
                    ' the selected branch.
                    If Not ControlPrincipal.SaveForm_(pAux.pAgenda.IdAgenda, strMSGRET, ValidarFormularioAlGuardarElFormulario, ValidarFormularioPreviamenteALaCarga, ValidacionCorrecta, False, ConTransacciones) Then

                        If ConTransacciones Then
                            If ValidacionCorrecta Then
                                cBD.CommitTransaction()
                            Else
                                cBD.rollbacktransaction()
                            End If
                            EsTransaccionCerrada = False
                        End If


                        Call _Apunte.cAuditoria.LogAudit_Proceso_(Me.cCom, Me.Proceso, _Apunte.cAuditoria.eAuditoriaAccion.ERROR_AL_GUARDAR_FORMULARIO, Nothing, Me.pAux.Formulario, Nothing, strMSGRET)
                        cUtilMisc.LogErrorYAlert(Me, strMSGRET, cCom, cCom.GetWord("¬Guardar Datos"), Me, "MyBody")

                        If TMP_Era_Nuevo Then Me.pAux.pAgenda.LimpiarIds()
                        Return False
                    End If
                    Call _Apunte.cAuditoria.LogAudit_Proceso_(Me.cCom, Me.Proceso, _Apunte.cAuditoria.eAuditoriaAccion.OK_AL_GUARDAR_FORMULARIO, Nothing, Me.pAux.Formulario, Nothing, Nothing)

                    If Not cUtilCadena.IsNull(strMSGRET) And HayBifurcacionSeleccionada Then
                        'Fallo la validacion, pero quiero salir de pagina y refrescar.
                        Call cUtilMisc.LogErrorYAlert(Me, strMSGRET, cCom, cCom.GetWord("¬Guardar Datos"), Me, "MyBody")
                        'Clear Bifurcacion

                        HayBifurcacionSeleccionada = False
                        If SalirDespuesDeGrabar Then
                            SalirDespuesDeGrabar = False
                        End If
                        ErrorAlAvanzarProceso = True
                        'Si el formulario marca Errores, entonces el sistema fuerza la salida del formulario.
                        'Me esta avisando que los datos ingresados no son los correctos.
                        'La fase actual se mantnedrá, y se carfan los mensajes de error
                        'y los campos obligatorios resaltados en la nenu fase del proceso.


                        If Me.cCom.Habilitado("CONFIG_FORM_MARCARERRORES") And RefrescarPaginaDespuesDeGuardar Then
                            If ConTransacciones Then
                                If ValidacionCorrecta Then
                                    cBD.CommitTransaction()
                                Else
                                    cBD.rollbacktransaction()
                                End If
                                EsTransaccionCerrada = False
                            End If
                            _Apunte.cAuditoria.LogAudit_Proceso_(Me.cCom, Me.Proceso, _Apunte.cAuditoria.eAuditoriaAccion.ERROR_AL_GUARDAR_FORMULARIO, Nothing, Me.pAux.Formulario, Nothing, strMSGRET)

                            If TMP_Era_Nuevo Then Me.pAux.pAgenda.LimpiarIds()
                            If Not pAvanzandoFaseDesdeFormularioModal Then
                                Me.INFO_BIFURCACION_ID.Value = String.Empty
                            End If
                            Return False
                        End If

                    Else
                        strMSGRET = String.Empty
                    End If
                End If
                ' The save transaction is committed before advancing, because the branch opens its
                ' own transaction according to its mode.
                If ConTransacciones And EsTransaccionCerrada Then
                    cBD.CommitTransaction()
                    EsTransaccionCerrada = False
                End If

                ' Trace prefix, for example "Avanzando Fase [Agenda=42][Fase Actual=Revisión(3)][
                ' Bifurcacion:7]-->".
                Dim dbgMsgAvance As String = "Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "][Fase Actual=" & Me.Proceso.CatalogFase.Texto & "(" & Me.Proceso.CatalogFase.ID & ")][ Bifurcacion:" & BIFRET & "]-->"
                If HayBifurcacionSeleccionada Then
                    Me.pAuxBifSel = New _Apunte.cCatalogProcesoRespuesta(Me.Proceso.CatalogProceso)
                    If Me.pAuxBifSel.Load(BIFRET) Then


                        EjecutoResultados = Me.pAuxBifSel.Modotransaccion = cCatalogProcesoRespuesta.eModoTransaccion.CerrarTransaccionEnResultados
                        ModoTransaccionCerrada = EjecutoResultados Or Me.pAuxBifSel.Modotransaccion = cCatalogProcesoRespuesta.eModoTransaccion.CerrarTransaccionDespuesDeAccion
                        ConTransacciones = ModoTransaccionCerrada Or Me.pAuxBifSel.Modotransaccion = cCatalogProcesoRespuesta.eModoTransaccion.AbrirTransaccionAntesDeAccion

                        If ConTransacciones Then
                            cCom.Log(dbgMsgAvance & "Begin Transaction", "TRAZA")
                            cBD.BeginTransaction()
                            EsTransaccionCerrada = True
                        End If

                        Dim MostrarAlertS As Boolean


                        Dim EsRolSeleccionablePendienteSeleccion As Boolean
                        InvalidarFaseActual = False
                        ' When the state change fails, the transaction is rolled back, except
                        ' while documents are being signed, when it is committed. Exceptions
                        ' raised while ending the transaction are ignored so the failure handling
                        ' below still runs.
                        If Not GuardarCambiosDeEstado(strMSGRET, IndCambioDeFase, ArrResultados, Me.pAuxBifSel, False, False, MostrarAlertS, InvalidarFaseActual, ControlPrincipal, EsRolSeleccionablePendienteSeleccion) Then
                            Try
                                If EsTransaccionCerrada Then
                                    If pAux.FirmandoDocumentos = False Then
                                        cBD.rollbacktransaction()
                                        cCom.Log(dbgMsgAvance & "Rollback Transaction tras error avanzar fase " & strMSGRET, "TRAZA")
                                    Else
                                        cBD.CommitTransaction()
                                        cCom.Log(dbgMsgAvance & "commit Transaction tras error avanzar fase " & strMSGRET, "TRAZA")
                                    End If

                                    EsTransaccionCerrada = False
                                End If

                            Catch ex As Exception
                            End Try

                            ' The branch selection is kept when an alert is shown, when documents
                            ' are being signed, when advancing from a modal form, or while a
                            ' selectable role waits for its pick, so the same branch can be retried.
                            If MostrarAlertS = False And pAux.FirmandoDocumentos = False And Me.pAvanzandoFaseDesdeFormularioModal = False And EsRolSeleccionablePendienteSeleccion = False Then
                                Me.INFO_BIFURCACION_ID.Value = String.Empty
                            End If
                            If Not cUtilCadena.IsNull(strMSGRET) Then
                                ' MostrarAlertS chooses between an error alert and a warning alert
                                ' for the failure message.
                                Call cUtilMisc.LogErrorYAlert(Me, strMSGRET, cCom, IIf(MostrarAlertS, _Apunte.cApunteGen.eTiposDeAlert.ERROR, _Apunte.cApunteGen.eTiposDeAlert.WARNING), Me.Page, Me.MyBody.ID)
                            End If

                            ' A new agenda whose first advance fails is deleted and its ids
                            ' cleared.
                            If TMP_Era_Nuevo Then
                                pAux.pAgenda.Delete("")
                                pAux.pAgenda.LimpiarIds()
                            End If
                            If InvalidarFaseActual Then
                                'Refrescar la pagina para forzar los datos.
                                Call Me.Refrescar(strMSGRET)
                            End If
                            Return False
                        Else

                            ' A branch marked SalirEnAvanceFase forces leaving the page after the
                            ' save, with no refresh.
                            If Me.pAuxBifSel.SalirEnAvanceFase Then
                                SalirDespuesDeGrabar = True
                                RefrescarTrasSalir = False
                            End If

                            ' Only AbrirTransaccionAntesDeAccion commits at this point. The two
                            ' closing modes keep the transaction open through the action.
                            If EsTransaccionCerrada And ModoTransaccionCerrada = False Then
                                cBD.CommitTransaction()
                                cCom.Log("Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "]-->Commit Transaction", "TRAZA")
                                EsTransaccionCerrada = False
                            End If
                        End If
                    End If
                    ' The branch selection is kept when advancing from a modal form. In every
                    ' other case it is cleared once the branch has been handled.
                    If Me.pAvanzandoFaseDesdeFormularioModal = False Then
                        Me.INFO_BIFURCACION_ID.Value = String.Empty
                    End If
                End If

                If IndCambioDeFase Then

                    Me.INFO_BIFURCACION_NOMBREFORM.Value = String.Empty
                    Me.INFO_BIFURCACION_READONLY.Value = String.Empty
                    Me.INFO_BIFURCACION_ID.Value = String.Empty
                    Dim col As Collection = Me.Proceso.CatalogFase.GetRolesDeLaFase
                    If col IsNot Nothing Then
                        If col.Contains(CStr(cCom.MiContratoId)) Then
                            EsProcesoTrasAvanzar = True
                        End If
                    End If
                    If cCom.EsVisible("AGENDA_ALERT_AVANZARFASE") Then
                        sMsj = cCom.GetWord("¬Se han guardado los datos y se ha avanzado de fase")
                    End If


                    ' A branch's own success message, when it has one, replaces the generic
                    ' advance message.
                    If pAuxBifSel IsNot Nothing Then
                        If cUtilCadena.IsNull(pAuxBifSel.MsjOK) = False Then
                            sMsj = cCom.GetWord(pAuxBifSel.MsjOK)
                        End If
                    End If
                    ' Unless the configuration remembers tabs across phase advances, the form's
                    ' saved tab state is removed.
                    If cCom.Habilitado("CONFIG_PROCESO_RECORDAR_TAB_AVANCE_FASE") = False Then
                        cInfoTabsVisiblesParaControlFormulario.RemoveTab(pControlFormulario, Me)
                    End If
                    Me.EjecutarAccion(strMSGRET, ArrResultados, BIFRET)
                Else
                    Me.INFO_BIFURCACION_ID.Value = String.Empty
                End If

                ' CerrarTransaccionDespuesDeAccion commits here, and so does
                ' CerrarTransaccionEnResultados when the action gives no results to run.
                If (EsTransaccionCerrada And (ModoTransaccionCerrada) And (EjecutoResultados = False Or ArrResultados Is Nothing)) Then
                    'ESte IF me aseguran que se ha ejecutado el bloque de código en donde se ejecuta la accion predeterminada
                    cBD.CommitTransaction()
                    cCom.Log("Avanzando Fase (Despues de Acción)[Agenda=" & pAux.pAgenda.IdAgenda & "]-->Commit Transaction", "TRAZA")
                    EsTransaccionCerrada = False

                End If
            ElseIf ConTransacciones And EsTransaccionCerrada Then
                cBD.CommitTransaction()
                EsTransaccionCerrada = False
            End If

            ' The reply box is emptied so a reply already stored is not posted again.
            Me.WUCResponderActividad.Respuesta = String.Empty


            ' Each result gets a new executor. Messages are appended and trimmed; for example, ""
            ' plus " Enviado" becomes "Enviado". The redirect URL and agenda id are overwritten on
            ' every pass, so the last executed result decides them, even when it is empty. An
            ' executor reporting Continuar as False stops the loop.
            If Not ArrResultados Is Nothing Then
                Dim GuardarDatosRedireccion As String = String.Empty
                Dim GuardarDatosIdAgenda As String = String.Empty

                cCom.Log("Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "]-->Ejecutando Resultados de la Accion:Inicio", "TRAZA")

                For Each leRes As cAccionResultadoCalculo In ArrResultados.Resultados
                    Dim ValorCalculado As String = String.Empty
                    Dim EJR As New cEjecutorDeFuncionesResultado_En_WFProceso_Al_AvanzarFase(cCom, Me.Page, pAux.pAgenda, pAbiertoEnNuevaVentana)

                    EJR.EjecutarFuncionResultado(leRes, True, ValorCalculado)
                    strMSGRET = strMSGRET & " " & EJR.MensajeDeInformacionAlUsuario
                    strMSGRET = strMSGRET.Trim
                    GuardarDatosRedireccion = EJR.URL2Redirect
                    GuardarDatosIdAgenda = EJR.IdAgenda2Redirect
                    ' An empty calculated value is only traced. A non-empty value is logged and
                    ' alerted as an error.
                    If cUtilCadena.IsNull(ValorCalculado) Then
                        cCom.Log("GuardarDatos (proceso:" & Me.Proceso.AgendaId & ").Resultados de La acción:" & leRes.TiPoFuncion.ToString, "TRAZA")
                    Else
                        cUtilMisc.LogErrorYAlert(Me, ValorCalculado, cCom, "GuardarDatos (proceso:" & Me.Proceso.AgendaId & ").Resultados de La acción:" & leRes.TiPoFuncion.ToString, Me, "MyBody")

                    End If


                    If EJR.Continuar = False Then Exit For
                Next

                If EsTransaccionCerrada And EjecutoResultados Then
                    'ESte IF me aseguran que se ha ejecutado el bloque de código en donde se ejecutan los resultados
                    cBD.CommitTransaction()
                    cCom.Log("Avanzando Fase (Después de Acción y Resultados)[Agenda=" & pAux.pAgenda.IdAgenda & "]-->Commit Transaction", "TRAZA")
                    EsTransaccionCerrada = False

                End If
                cCom.Log("Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "]-->Ejecutando Resultados de la Accion:Fin", "TRAZA")

                ' The pending message is queued under the target agenda's Session key, which can
                ' differ from the current agenda. Response.Redirect with True ends the response by
                ' throwing ThreadAbortException, which the empty Catch absorbs.
                If Not cUtilCadena.IsNull(GuardarDatosRedireccion) Then
                    Try
                        If Not cUtilCadena.IsNull(strMSGRET) Then
                            Session("UltimoMensaje" & GuardarDatosIdAgenda) = Session("UltimoMensaje" & GuardarDatosIdAgenda) & _
                            " alert('" & cUtilMisc.Cadena2Alert(strMSGRET) & "');  "
                        End If
                        Me.Response.Redirect(GuardarDatosRedireccion, True)
                    Catch ex As Exception

                    End Try
                    ' Under Mono this Catch may swallow the end of the response: the save ends here.
                    Return True
                End If
            End If

        Catch ex As Exception

            ' Any unexpected exception rolls back a still-pending transaction, alerts the user and
            ' returns False.
            If EsTransaccionCerrada Then
                cBD.rollbacktransaction()
            End If
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, cCom.GetWord("¬Error al guardar los datos del proceso."), Me, Me.MyBody.ID)
            Return False
        End Try


        ' The exit paths run only after the Try block ends without returning. A page in its own
        ' window gets onload script instead of a redirect.
        If SalirDespuesDeGrabar Then


            If pAbiertoEnNuevaVentana Then
                If RefrescarTrasSalir Then
                    ' RefrescarTrasSalir stays True only when the user holds a role in the new
                    ' phase. For example, a normal advance where the user has no role gives
                    ' SalirDespuesDeGrabar(0, ...).
                    RefrescarTrasSalir = IIf(EsProcesoTrasAvanzar, True, False)
                End If
                If Me.MyBody.Attributes.Item("onload") Is Nothing Then
                    Me.MyBody.Attributes("onload") = ""
                End If
                Me.MyBody.Attributes("onload") = Me.MyBody.Attributes("onload") & " ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(sMsj) & "');" & " SalirDespuesDeGrabar(" & IIf(RefrescarTrasSalir, "1", "0") & ",'" & cUtilMisc.Cadena2Alert(cCom.GetWord("¬El destinatario de la siguiente fase es usted ¿Desea salir del proceso? ")) & "');"
                If cUtilCadena.IsNull(strMSGRET) = False Then
                    Me.MyBody.Attributes("onload") = Me.MyBody.Attributes("onload") & " alert('" & cUtilMisc.Cadena2Alert(strMSGRET) & "');"
                End If
            Else
                ' A single-window page delegates the exit to
                ' pAux_SalirDeLaPagina_EnModoVentanaUnica, passing IndicadorDeRedirect through.
                Me.pAux_SalirDeLaPagina_EnModoVentanaUnica(IndicadorDeRedirect)

            End If
        ElseIf RefrescarPaginaDespuesDeGuardar Then

            ' Messages are queued in Session before redirecting. Only the confirmation is shown
            ' when strMSGRET is empty; otherwise an alert comes first.
            If cUtilCadena.IsNull(strMSGRET) Then
                Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) = Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) & " ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(sMsj) & "');"
            Else
                Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) = Session("UltimoMensaje" & pAux.pAgenda.IdAgenda) & " alert('" & cUtilMisc.Cadena2Alert(strMSGRET) & "'); ShowPantallaMensaje('" & cUtilMisc.Cadena2Alert(sMsj) & "'); "
            End If
            ' For example, agenda 42 in a single window without a token gives
            ' "./WFProceso.aspx?Id=42&navigate=1". A page opened from a token also gets "&tk="
            ' with the user's token.
            Dim strURLProceso As String = "./WFProceso.aspx?Id=" & pAux.pAgenda.IdAgenda & IIf(pAbiertoEnNuevaVentana, "", "&navigate=1") & IIf(Me.AbiertoDesdeToken, "&tk=" & cCom.MiToken, "")
            cCom.CrearCredencial(strURLProceso, "")
            ' Redirect with False lets the response finish normally instead of throwing.
            Me.Response.Redirect(strURLProceso, False)
            Return True
        End If

        ' With neither an exit nor a refresh requested, the method returns True, and sMsj and
        ' strMSGRET are not queued anywhere.
        Return True

    End Function

    ''' <summary>
    ''' True only when the control that creates modal forms is a
    ''' cControlFormularioAsociado_Bifurcacion and its modal form control exists. In every other
    ''' case, including a missing form control, it is False.
    ''' </summary>
    Protected ReadOnly Property pAvanzandoFaseDesdeFormularioModal() As Boolean
        Get


            If Me.pControlFormulario IsNot Nothing Then
                If Me.pControlFormulario.ControlParaCrearFormulariosModales IsNot Nothing Then
                    If TypeOf Me.pControlFormulario.ControlParaCrearFormulariosModales Is cControlFormularioAsociado_Bifurcacion Then
                        Return (Not DirectCast(pControlFormulario.ControlParaCrearFormulariosModales, cControlCampoConFormularioModal).MiControlFormularioModal Is Nothing)
                    End If

                End If

            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Always returns False, so callers can return its result directly. It rolls back whenever
    ''' Contransacciones is True, and every call in GuardarDatos comes before the first transaction
    ''' is committed. Passing DesmarcarBifurcacion as False keeps the branch selected.
    ''' </summary>
    Private Function Error_Al_GuardarDatos_O_AvanzarDeFase(ByVal Mensaje As String, ByVal EraNuevo As Boolean, ByVal Contransacciones As Boolean, ByVal DesmarcarBifurcacion As Boolean) As Boolean
        If Not cUtilCadena.IsNull(Mensaje) Then cUtilMisc.LogErrorYAlert(Me, Mensaje, cCom, cCom.GetWord("¬Guardar Datos"), Me, "MyBody")
        If EraNuevo Then
            pAux.pAgenda.LimpiarIds()
        End If
        If Contransacciones Then cBD.rollbacktransaction()
        If DesmarcarBifurcacion Then
            Me.INFO_BIFURCACION_ID.Value = String.Empty
        End If
        Return False
    End Function
#End Region
End Class
