Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Script.Serialization

Imports _Apunte.ComunApunte
Imports _Apunte

Imports _Comunes

Partial Public Class WFProceso
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "variables y clases"

    'Para el autoguardado, almacenamos su posición en la pantalla. 

#End Region

    Public Sub Refrescar(ByVal MensajeAlert As String)
        Try

            ' The alert script is stored in Session under a key that includes IdAgenda, so a
            ' window showing a different activity does not pick it up. Cadena2Alert prepares the
            ' text for use inside the single-quoted alert call.
            Session("UltimoMensaje" & Me.pAux.pAgenda.IdAgenda) = " alert('" & cUtilMisc.Cadena2Alert(MensajeAlert) & "');"

            ' Passing False to Redirect does not end the response, so the rest of the page
            ' lifecycle still runs after this call.
            Response.Redirect(pURLRelativa(), False)
        Catch ex As Exception
        End Try
    End Sub


    Function BifurcacionSeleccionada() As String

        Try

            If Not Me.EsProceso Then
                'Si no es proceso estamos en modalidad Web2Guardar. Y Guardar no se tene que preocupar de bifurcaciones
                Return String.Empty
            End If


            Return BifurcacionSeleccionada_ModoPlan()


        Catch ex As Exception
            cUtilMisc.AddInfo2Exception(Me, ex, "BifurcacionSeleccionada")
            Response.End()
            Return String.Empty
        End Try

    End Function

    Function BifurcacionSeleccionada_ModoPlan() As String


        Try

            If Not (EsProceso) Then
                'Si no es proceso estamos en modalidad Web2Guardar. Y Guardar no se tene que preoucpar de bifurcaciones
                Return String.Empty
            End If

            '-----------------------------------
            'Dedido cual es el ID de la bifurcación
            '-----------------------------------
            Dim FaseActual As cCatalogProcesoFase
            FaseActual = Me.Proceso.CatalogFase(True)

            Dim IDbifurcacion As String
            ' The hidden field holds the prefix BIFURCACION followed by the id, for example
            ' "BIFURCACION17" becomes "17". An empty field yields an empty id, and the callers
            ' then treat that as no bifurcation chosen.
            IDbifurcacion = Me.INFO_BIFURCACION_ID.Value.Replace("BIFURCACION", String.Empty)
            Return IDbifurcacion

        Catch ex As Exception
            cUtilMisc.AddInfo2Exception(Me, ex, "BifurcacionSeleccionada_Plan")
            Response.End()
            Return String.Empty
        End Try

    End Function

    Public Function EjecutarAccion(ByRef Mensaje As String, ByRef ResultadosAccion As cCalculoAccionResultados, _
                                   ByVal IdBifurcacionSeleccionada As String) As Boolean

        Try

            ' No bifurcation chosen is not an error. Nothing is executed and the result is still
            ' True.
            If String.IsNullOrEmpty(IdBifurcacionSeleccionada) Then
                Return True
            End If


            Dim Bifurcacion As New cCatalogProcesoRespuesta(Me.Proceso.CatalogProceso)

            ' If the id cannot be loaded, no action runs and True is still returned. Only an
            ' exception returns False, with its text in Mensaje.
            If Bifurcacion.Load(IdBifurcacionSeleccionada) Then
                'Ejecutamos la accion de la bifurcacion seleccionada por el usuario

                Me.Proceso.EjecutarAccion(Bifurcacion, ResultadosAccion, Mensaje)


            End If


            'Siempre, sea o no accion, esta bien:
            Return True

        Catch ex As Exception
            Mensaje = ex.Message
            cUtilMisc.LogExcepcionYAlert(Me, ex, Me.cCom, "EjecutarAccion", Me, MyBody.ID)
            Return False

        End Try

    End Function

    Private ReadOnly Property HayComentario() As Boolean
        Get
            'HayComentario: Las condiciones son:
            'Que exista algo en el area de texto
            'o bien yaHayRespondido o bien  AutoGuardarComentarioCargado

            If (pAux.YaHayRespuestasEnEstaFase) Then Return True

            ' A comment counts if answers already exist in this phase or the autosave hidden field
            ' has text. When that field is absent, only earlier answers count.
            If (Not WUCResponderajx Is Nothing) AndAlso cUtilCadena.IsNotNull(WUCResponderajx.Value) Then Return True

            Return False

        End Get

    End Property

    Public Function GuardarCambiosDeEstado(ByRef Mensaje As String, _
                                           ByRef IndCambioDeFase As Boolean, _
                                           ByRef ResultadosAccion As cCalculoAccionResultados, _
                                           ByVal BifurcacionSeleccionada As cCatalogProcesoRespuesta, _
                                           ByVal SeValidaElFormulario As Boolean, _
                                           ByVal SeEjecutaAccion As Boolean, _
                                           ByRef ERRFaltaComentarioObligatorio As Boolean, _
                                           ByRef InvalidarFaseActual As Boolean, _
                                           ByVal UsarEsteControlFormulario As cControlFormulario, _
                                           ByRef EsRolSeleccionablePendienteSeleccion As Boolean) As Boolean

        Try
            ' Both flags are reset first so that every early return leaves them False.
            ' EsRolSeleccionablePendienteSeleccion is only ever set to True here, so the caller
            ' must start it as False.
            ERRFaltaComentarioObligatorio = False
            InvalidarFaseActual = False

            ' With no bifurcation there is nothing to advance. IndCambioDeFase is left as the
            ' caller passed it.
            If BifurcacionSeleccionada Is Nothing Then
                Return True
            End If

            ' The form is validated before any rule runs, so a failed validation leaves the
            ' process untouched and Mensaje filled.
            If (SeValidaElFormulario) AndAlso (ValidarFormulario(Mensaje) = False) Then
                'ha faltado rellenar formulario y no avanza de fase
                Return False

            End If


            Dim predecirTrazaError As String

            ' The trace prefix is built from the phase before the advance. After a successful
            ' advance it is rebuilt at the bottom to show the new phase.
            predecirTrazaError = "Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "][Fase Actual=" & Proceso.CatalogFase.Texto & "(" & Proceso.CatalogFase.ID & ")][ Bifurcacion:" & BifurcacionSeleccionada.Id & "]-->"

            ' The flags RespondiendoCambioDeFase and pEsperandoRespuesta tell the next postback
            ' that the answer form was opened for this phase change. Mensaje is only filled when
            ' AGENDA_ALERT_COMENTARIO_OBLIGATORIO is visible, so the function can return False
            ' with an empty Mensaje.
            If (BifurcacionSeleccionada.ComentarioObligatorio) And (Not HayComentario) Then
                'FaltaComentarioObligatorio:
                'Se daba el caso danzante de avanzar de fase de un proceso en una fase manual en la que ya habiamos contestado
                'y posteriormente habiamos editado el comentario y borrado el texto.
                'En este caso, aunque ya hayamos respondido Proceso.PendeinteDeResponder = True y no puede avanzar
                pAux.RespondiendoCambioDeFase = True
                Dim Pregunta As String
                Pregunta = CStr(IIf(cUtilCadena.IsNull(BifurcacionSeleccionada.DescRespuesta), "¬Es necesario un comentario a su respuesta", BifurcacionSeleccionada.DescRespuesta))
                ExpandirFormularioRespuesta(Pregunta)
                pAux.pEsperandoRespuesta = True
                If (cCom.EsVisible("AGENDA_ALERT_COMENTARIO_OBLIGATORIO")) Then
                    Mensaje = cCom.GetWord(Pregunta)
                End If

                ERRFaltaComentarioObligatorio = True

                cCom.Log(predecirTrazaError & "Falta Comentario obligatorio. Se aborta el avance de fase", "TRAZA")
                Return False
            End If

            ' Keep this order: rules are initialised with the bifurcation, then run Antes,
            ' then the answer is validated, then Validar, then
            ' Destino. Formulas in later moments see values set by
            ' earlier ones.
            Me.Proceso.InicializaEjecucionDeReglas_(BifurcacionSeleccionada)

            Me.Proceso.EjecutarReglasXMomento(cRegla.eMomentoDeEjecucion.Antes)
            'Ejecutamos la Reglas de DESPUES DE validar respuesta:
            'Usadas para setear valores - Formulas. Estas reglas no pueden ejecutarse si no son formulas
            Dim f As cCatalogFormulario = Nothing
            ' Without a form control, ValidarRespuesta receives Nothing as the form.
            If (UsarEsteControlFormulario IsNot Nothing) Then f = UsarEsteControlFormulario.Formulario
            Mensaje = BifurcacionSeleccionada.ValidarRespuesta(f)

            ' A non-empty Mensaje from ValidarRespuesta means the answer is rejected. It is
            ' translated before returning False.
            If (cUtilCadena.IsNotNull(Mensaje)) Then
                Mensaje = cCom.GetWord(Mensaje)
                cCom.Log(predecirTrazaError & "Validacion de respuesta Error: " & Mensaje, "TRAZA")
                Return False
            Else
                cCom.Log(predecirTrazaError & "Validacion de respuesta OK", "TRAZA")
            End If

            Me.Proceso.EjecutarReglasXMomento(cRegla.eMomentoDeEjecucion.Validar)

            Dim ProximaFaseDelProceso As cCatalogProcesoFase
            ProximaFaseDelProceso = BifurcacionSeleccionada.CatalogFaseDestino(True)

            Me.Proceso.EjecutarReglasXMomento(cRegla.eMomentoDeEjecucion.Destino)

            ' These three role types need a person to be picked before the phase can change. The
            ' first call opens the employee selector and returns False. A later call, once
            ' pEmpleado_RolSelecionable is set, adds that contract to the role and carries on.
            If ProximaFaseDelProceso.Tipo_Rol.Tipo = eTipoRol.deSeleccionEnFaseGenerica_Por_Usuario_TipoEmpleadoEmpresa _
                Or ProximaFaseDelProceso.Tipo_Rol.Tipo = eTipoRol.deSeleccionEnFaseGenerica_por_Tipo_y_Por_Numero_de_contrato _
                Or ProximaFaseDelProceso.Tipo_Rol.Tipo = eTipoRol.deSeleccionEnFaseGenerica_Por_Consultor_Tipo Then

                '--- --- ---
                'No podemos continuar avanzando de fase:
                '--- --- ---
                'Para estos tipos de roles, hay que:
                'a) seleccione el usuario en el selector de empleados.
                'b) Cuando se haya seleccionado se hara Proceso.Pro_EstablecerRol_RolSeleccionable()
                'c) Una vez establececido el rol se continua con GuardarCambiosDeEstado

                'Para gestionar el avance de fase clonada hay que saber el estado actual del proceso no ha cambiado
                'primero se invalidan estos formularios

                Dim RolSeleccionado As cCatalogRolSeleccionable = DirectCast(ProximaFaseDelProceso.Tipo_Rol, cCatalogRolSeleccionable)

                ' A role that already has someone assigned skips the selector entirely.
                If RolSeleccionado.HayRol = False Then
                    '-------------------------------------------------
                    'Proceso avanza a una fase en la qual hay 
                    'publicar - consultar - publicar firmar (selección de rol)
                    '-------------------------------------------------
                    If pAux.pEmpleado_RolSelecionable Is Nothing Then

                        Select Case RolSeleccionado.Tipo
                            Case eTipoRol.deSeleccionEnFaseGenerica_Por_Usuario_TipoEmpleadoEmpresa

                                ' This case passes the role Id to the selector, while the other
                                ' two cases pass Id_Tipo.
                                Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SeleccionRol_paraCargarLlamadaApunte, CInt(RolSeleccionado.Id))
                                EsRolSeleccionablePendienteSeleccion = True

                            Case eTipoRol.deSeleccionEnFaseGenerica_por_Tipo_y_Por_Numero_de_contrato
                                Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.cargarTipoEmpleadoSeleccionRolUsuario, RolSeleccionado.Id_Tipo) 'Añadida seleccion de rol.
                                EsRolSeleccionablePendienteSeleccion = True

                            Case eTipoRol.deSeleccionEnFaseGenerica_Por_Consultor_Tipo

                                Expandir_SelectorDeEmpleados(cAuxProceso.eModoDeUsarElSelectorDeEmpleados.SeleccionRolConsultor, RolSeleccionado.Id_Tipo) 'Añadida seleccion de rol.
                                EsRolSeleccionablePendienteSeleccion = True

                        End Select
                        Return False
                    Else
                        'El usuario ha seleccionado rol a traves de "seleccion de empleados"

                        RolSeleccionado.AddContrato(pAux.pEmpleado_RolSelecionable.IDContrato, 1, Nothing)

                    End If
                End If
            End If

            '-----------------
            ' COMPROBAMOS SI hay documentos por firmar.
            '-----------------
            Dim DocumentosParaFirmar As Collection = BifurcacionSeleccionada.DocumentosParafirmar()
            ' While the bifurcation lists documents to sign, this call never advances the process.
            ' It either opens the signature form, or consumes a pending cancel flag once and
            ' returns False.
            If DocumentosParaFirmar.Count > 0 Then

                If pAux.CancelandoFirmaDocumentos Then
                    pAux.CancelandoFirmaDocumentos = False
                    Return False
                End If

                ExpandirFormularioDeFirmas(DocumentosParaFirmar)
                pAux.FirmandoDocumentos = True

                Return False
            End If


            'Intentamos avanzar proceso
            'Ejecuta la acción y luego actualiza al Tipo de Estado si se han cumplido las condiciones
            Dim pModificaFechaFAse As Boolean = False

            ' On success the selected employee is cleared so the next phase asks for its own role.
            ' YaHayRespuestasEnEstaFase is reset because answers from the old phase do not count
            ' in the new one.
            If Proceso.AvanzarProceso(BifurcacionSeleccionada, _
                                      IndCambioDeFase, _
                                      ResultadosAccion, _
                                      SeEjecutaAccion, _
                                      False, _
                                      Mensaje, _
                                      pModificaFechaFAse, _
                                      InvalidarFaseActual) Then

                'Forzamos la actualizacion del rol de la ficha
                pAux.pEmpleado_RolSelecionable = Nothing
                pAux.YaHayRespuestasEnEstaFase = False


                IndCambioDeFase = True


                predecirTrazaError = "Avanzando Fase [Agenda=" & pAux.pAgenda.IdAgenda & "][Fase Actual=" & Proceso.CatalogFase.Texto & "(" & Proceso.CatalogFase.ID & ")]-->"

                cCom.Log(predecirTrazaError & "Avance de fase OK", "TRAZA")

            Else
                cCom.Log(predecirTrazaError & "No se continua el avance de fase:" & Mensaje, "TRAZA")
            End If


            ' True is also returned when AvanzarProceso declines to advance. Callers must check
            ' IndCambioDeFase and Mensaje, not only the result.
            Return True

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, cCom.GetWord("¬Error al avanzar de fase."), Me, MyBody.ID)
            Return False

        End Try

    End Function

    Public Sub EliminarDatos()
        Try

            Dim IDAgenda As String = pAux.pAgenda.IdAgenda

            Dim Mensaje As String = ""
            ' Auditing happens only after a successful delete, and only when the activity is a
            ' process.
            If pAux.pAgenda.Delete(Mensaje, True) Then
                If Me.EsProceso Then
                    cAuditoria.LogAudit_Proceso_(cCom, _
                                                 Proceso, _
                                                 cAuditoria.eAuditoriaAccion.ProcesoEliminado, _
                                                 Nothing, _
                                                 pAux.Formulario, _
                                                 Nothing, _
                                                 Nothing)

                End If

                Mensaje = cCom.GetWord("¬La actividad ha sido eliminada")

                ' A separate window shows the message and redirects. In single-window mode the
                ' message is passed to the next page instead.
                If pAbiertoEnNuevaVentana Then
                    cUtilMisc.MensajeRedirect(Mensaje, Response, Session)
                Else
                    Dim IndRedirect As Boolean = False
                    pAux_SalirDeLaPagina_EnModoVentanaUnica(IndRedirect, " alert('" & cUtilMisc.Cadena2Alert(Mensaje) & "');")
                End If

            Else
                ' On a failed delete the alert is written and the response is ended, so no
                ' redirect follows.
                cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error al eliminar la actividad") & ":" & Mensaje, cCom, "WFProceso.EliminarDatos", Me, "MyBody")
                Response.End()
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                    cCom, "EliminarDatos " & cCom.GetWord("¬Error al eliminar la actividad"), Me, "MyBody")
            Response.End()
        End Try
    End Sub


    ''' <summary>
    ''' The message is queued for the next page before leaving. The new URL is obtained from the
    ''' session before LimpiarSesion removes this activity's entries.
    ''' </summary>
    Private Sub pAux_SalirDeLaPagina_EnModoVentanaUnica(ByRef IndicadorRedirect As Boolean, Optional ByVal Mensaje As String = Nothing)
        IndicadorRedirect = False
        If Mensaje IsNot Nothing Then
            cUtilMisc.MensajeParaLaSiguientePagina(Mensaje, Session)
        End If

        Dim RedirectURL As String = String.Empty
        RedirectURL = cUtilcomportamientoAlCerrarAgenda.SalirDeLaPagina_EnModoVentanaUnica_GetNewURL(cCom, Me.Agenda.IdAgenda, Me.Session)

        cUtilcomportamientoAlCerrarAgenda.LimpiarSesion(Me.Agenda.IdAgenda, Me.Session)

        IndicadorRedirect = True
        Response.Redirect(RedirectURL, False)
    End Sub

    Private Sub Paux_LimpiarSesion()
        cUtilcomportamientoAlCerrarAgenda.LimpiarSesion(Me.Agenda.IdAgenda, Me.Session)
    End Sub

    Private Sub PAux_SalirYCerrarLaPagina()
        Paux_LimpiarSesion()
        ' When the page was opened from a token, it also navigates to WFAbandon.aspx after trying
        ' to close the window.
        Me.MyBody.Attributes("onload") = CStr(" window.close();" & IIf(AbiertoDesdeToken, " location.href='./WFAbandon.aspx';", String.Empty))
    End Sub


    ''' <summary>
    ''' Success means Mensaje is empty after validation. Without a form control, the result depends
    ''' only on the Mensaje passed in.
    ''' </summary>
    Public Function ValidarFormulario(ByRef Mensaje As String) As Boolean
        Try

            If pControlFormulario IsNot Nothing Then
                pControlFormulario.ValidarFormulario(Mensaje, False, False)
            End If

            Return Mensaje = String.Empty

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ValidarFormulario", Me, "MyBody")
            Return False
        End Try

    End Function


    Public Function Web2Agenda() As Boolean
        Try

            Dim fechaHora As New cCIBFechaHora
            'Fecha
            If TFecha.Disabled = False Then
                '---------------------------------------------------
                ' Formatea texto introducido por el usuario a la fecha
                '----------------------------------------------------
                Dim FechaDate As Date
                ' The date must match the user's format and culture exactly. Any extra or missing
                ' part is rejected rather than guessed.
                If Date.TryParseExact(TFecha.Value, cCom.FormatoFecha, cCom.Cultura, System.Globalization.DateTimeStyles.None, FechaDate) = False Then
                    cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error: La fecha no es válida"), cCom, "Web2Agenda", Me, "MyBody")

                    Return False
                End If

                Dim fechaCIB As New cCIBFecha(FechaDate)
                If fechaCIB.IsNothing Then
                    cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error: La fecha no es válida"), cCom, "Web2Agenda", Me, "MyBody")
                    Return False
                End If
                fechaHora = New cCIBFechaHora(fechaCIB)
            Else

                ' When the date cannot be edited, the database's current time is used, converted
                ' to the user's time zone so it matches a typed hour.
                fechaHora = New cCIBFechaHora(cCom.BaseDatos.Now)
                fechaHora = cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(fechaHora, cCom)
            End If


            If Me.THoraHM.Disabled = False Then

                '---------------------------------------------------
                ' Formatea texto introducido por el usuario a Hora y minuto
                '----------------------------------------------------

                If cUtilCadena.IsNull(Me.THoraHM.Value) Then Me.THoraHM.Value = "00:00"
                Dim HoraDate As Date
                If cControlCampoFechaBase.MyTyparse_Hora(Me.cCom, Me.THoraHM.Value, HoraDate) = False Then

                    cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error: La hora no es válida"), cCom, "Web2Agenda", Me, "MyBody")
                    Return False
                End If

                fechaHora.Hora = HoraDate.Hour
                fechaHora.Minuto = HoraDate.Minute

            End If

            ' The time-zone conversion back to system time is only done when both date and hour
            ' are editable. With only the date editable, Fecha is stored at 00:00 and the hour is
            ' copied unconverted.
            If (TFecha.Disabled = False) And (THoraHM.Disabled = False) Then
                Dim fechaHoraCIB As cCIBFechaHora
                fechaHoraCIB = cUtilMisc.TimeZoneUsuario_A_TimezoneSistema(fechaHora, cCom)
                Me.pAux.pAgenda.Fecha = New cCIBFecha(fechaHoraCIB.Anio, fechaHoraCIB.Mes, fechaHoraCIB.Dia, fechaHoraCIB.Hora, fechaHoraCIB.Minuto)
                Me.pAux.pAgenda.Hora = New cCIBFecha
                Me.pAux.pAgenda.Hora.Hora = fechaHoraCIB.Hora
                Me.pAux.pAgenda.Hora.Minuto = fechaHoraCIB.Minuto
            ElseIf TFecha.Disabled = False Then
                Me.pAux.pAgenda.Fecha = New cCIBFecha(fechaHora.Anio, fechaHora.Mes, fechaHora.Dia, 0, 0, 0)
                Me.pAux.pAgenda.Hora.Hora = fechaHora.Hora
                Me.pAux.pAgenda.Hora.Minuto = fechaHora.Minuto

            End If

            'Duración
            If Me.TDurEstimadaHM.Disabled = False Then


                '---------------------------------------------------
                ' Formatea texto introducido por el usuario a Hora y minuto
                '----------------------------------------------------

                'FECHAREAL: dev8889 se envia en el caso de que venga en blanco la duración se envia un 00:00. cuando se pone directamente sin : (cagada)

                If cUtilCadena.IsNull(Me.TDurEstimadaHM.Value) Then Me.TDurEstimadaHM.Value = "00:00"

                Dim HoraDate As TimeSpan
                ' Appending ":00" makes "HH:mm" parse as hours, minutes and seconds. For example
                ' "01:30" becomes "01:30:00", which is 90 minutes. A bare "2" becomes "2:00",
                ' which is 120 minutes. An empty field gives 0.
                If System.TimeSpan.TryParse(Me.TDurEstimadaHM.Value & ":00", HoraDate) = False Then

                    cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error: La hora no es válida"), cCom, "Web2Agenda", Me, "MyBody")
                    Return False
                End If
                Me.pAux.pAgenda.DuracionEstimada = CInt(HoraDate.TotalMinutes)
            End If

            If Me.TAsunto.Disabled = False Then
                Me.pAux.pAgenda.Asunto = Me.TAsunto.Value


            End If

            If Me.Agenda.VerCabeceraCompleta Then
                If Me.DropDownListProyecto.Disabled = False Then
                    ' An empty project is accepted only if the activity already has one, and the
                    ' existing project is kept.
                    If cUtilCadena.IsNull(Me.DropDownListProyecto.Value) Then
                        If cUtilCadena.IsNull(pAux.pAgenda.IdProyecto) Then
                            cUtilMisc.LogErrorYAlert(Me, cCom.GetWord("¬Error: Es necesario seleccionar un proyecto"), cCom, "Web2Agenda", Me, "MyBody")
                            Return False
                        End If
                    Else
                        pAux.pAgenda.IdProyecto = Me.DropDownListProyecto.Value
                    End If
                End If
            End If



            If EsProceso Then

                ' A process page needs a loaded Proceso. Without a form control, nothing more is
                ' read and the call succeeds.
                If (EsProceso And Proceso Is Nothing) Then Return False



                If (pControlFormulario Is Nothing) Then Return True

                If (pControlFormulario.pFormulario IsNot Nothing) Then
                    If pControlFormulario.Web2Form() = False Then Return False
                End If
            Else
                If pControlFormulario.Web2Form() = False Then Return False
            End If


            'Ojo: Las reglas que querian almacenar el valor de las respuestas se han convertido a interaciones
            'Por lo tanto NO se pueden ya mas ejecutar NADA a al actualizar, sesolo al comprobar la accion.

            Return True

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, _
                           cCom.GetWord("¬Error al guardar los datos del proceso") & ". " & "Web2Agenda", Me, "MyBody")
            Return False
        End Try
    End Function

    Protected Sub TrataErrorRedirect(ByVal Mensaje As String)

        ' Only this activity's "WFProceso" entry is removed, not the whole session, because other
        ' windows may still be using theirs.
        If pParamIdAgenda IsNot Nothing And pParamIdAgenda <> "" Then
            'Se ha tomado como variable de seleccion parametro de la URL

            'No grabaremos nada en las variables de sesS. Como no podemos limpiar la session tendremos que anotar la llamada y meterla
            'en la session cuando tengamos el id.
            'Session("WF_Proceso")=Nothing  <-- No se puede hacer porque puede que tengamos otras ventanas abiertas. 
            'Esta variable solo se debe borrar cuando nos manden a la fase inicial.
            'Otra opcion podia ser borrar estas variables en el bulder. Pero entonces si que limpiariamos todas las variables
            Session.Remove("WFProceso" & pParamIdAgenda)
        End If

        cUtilMisc.LogError(cCom, Mensaje)
        cUtilMisc.MensajeRedirect(Mensaje, Response, Session, "WF_Proceso")

    End Sub

#Region " Botones para guardar datos"

    Protected Sub ImageButtonAceptar_Click(ByVal sender As Object, ByVal e As EventArgs)
        'BEGIN Guardamos Céulas en la agenda
        Try
            ' Set before saving so that ImageButtonGuardar_Click2 knows a save-and-exit is
            ' pending. It is cleared there only after a clean save.
            pAux.AuxGuardarYSalir = True
            Dim IndicadorRedirect As Boolean = False

            Dim GuardarDatosConErrores As Boolean = False
            Dim GuardarDatosExito As Boolean = Me.GuardarDatos(True, True, GuardarDatosConErrores, IndicadorRedirect)
            'El boton aceptar siempre fuerza el guardar

            If GuardarDatosExito And Not GuardarDatosConErrores Then
                If pAbiertoEnNuevaVentana Then
                    Me.PAux_SalirYCerrarLaPagina()
                Else
                    ' If GuardarDatos already redirected, a second redirect is skipped.
                    If IndicadorRedirect = False Then
                        pAux_SalirDeLaPagina_EnModoVentanaUnica(IndicadorRedirect)
                    End If

                End If
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ImageButtonAceptar_Click", Me, MyBody.ID)
        End Try
        'END Guardamos Céulas en la agenda
    End Sub

    Protected Sub ImageButtonGuardar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        'BEGIN Guardamos Céulas en la agenda
        Try
            GuardarDatos(False, True)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ImageButtonGuardar_Click", Me, MyBody.ID)
        End Try
        'END Guardamos Céulas en la agenda
    End Sub

    Protected Sub ButtonGuardar_Click(sender As Object, e As EventArgs)
        Try
            GuardarDatos(False, True)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ButtonGuardar_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ButtonAceptar_ModoPlantilla_Click(sender As Object, e As EventArgs)
        Try
            GuardarDatos(False, True)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ButtonAceptar_ModoPlantilla_Click", Me, MyBody.ID)
        End Try
    End Sub


    Protected Sub ButtonGuardarYAvanzarAunaFase_Click(sender As Object, e As EventArgs)
        Try


            ' The button ID is the fixed prefix plus the bifurcation id, for example
            ' "BTN_BIFURCACION_AVANZARFASE_MODO_PLANTILLA17" gives "17". It must be written to
            ' INFO_BIFURCACION_ID before GuardarDatos, because BifurcacionSeleccionada reads the
            ' id back from that field.
            Dim INFO_BIFURCACION_ID_chivato As String = DirectCast(sender, System.Web.UI.WebControls.Button).ID.Replace("BTN_BIFURCACION_AVANZARFASE_MODO_PLANTILLA", "")
            'Antes de guardar tenemos que grabar que queremos avanzar de fase.
            INFO_BIFURCACION_ID.Value = INFO_BIFURCACION_ID_chivato

            GuardarDatos(False, True)


        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ButtonGuardarYAvanzarAunaFase_Click", Me, MyBody.ID)
        End Try
    End Sub

    Protected Sub ImageButtonGuardar_Click2(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            If pAux.AuxGuardarYSalir Then
                Dim GuardarDatosConErrores As Boolean = False
                Dim IndicadorRedirect As Boolean = False
                Dim GuardarDatosExito As Boolean = Me.GuardarDatos(True, True, GuardarDatosConErrores, IndicadorRedirect)

                If GuardarDatosExito And Not GuardarDatosConErrores Then
                    ' The exit flag is cleared only on a clean save, so a failed save keeps the
                    ' exit pending for the next click.
                    pAux.AuxGuardarYSalir = False

                    If pAbiertoEnNuevaVentana Then
                        Me.PAux_SalirYCerrarLaPagina()
                    Else
                        If IndicadorRedirect = False Then
                            pAux_SalirDeLaPagina_EnModoVentanaUnica(IndicadorRedirect)
                        End If

                    End If
                End If



            Else
                GuardarDatos(False, True)
            End If
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ImageButtonGuardar_Click2", Me, MyBody.ID)
        End Try

    End Sub


    Protected Sub ImageButtonActualizarRespuesta_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Answers are reloaded only when AGENDA_RESPUESTAS is visible.
        If cCom.EsVisible("AGENDA_RESPUESTAS") = False Then
            Exit Sub
        End If
        Me.CargarRespuestas()
    End Sub

    Protected Sub ImageButtonImprimir_Click(sender As Object, e As EventArgs)
        Try
            Dim pLink As String = ("./WFProcesoPrint.aspx?id=" & Me.pAux.pAgenda.IdAgenda & "&print=1")
            ' A credential for the print link is only created when SEGURIDAD_CREDENCIALES is
            ' enabled.
            If cCom.Habilitado("SEGURIDAD_CREDENCIALES") Then
                cCredencial.CrearCredencial(cCom, pLink)
            End If
            cUtilMisc.AbrirVentanaCapada2_Concredencial(cCom, Me, pLink, cCom.GetWord("¬Imprimir") & " " & Me.pTituloPagina_, "toolbar=yes,menubar=yes,resizable=yes,scrollbars=yes,fullscreen=0,width=800,height=500")
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ImageButtonRefrescar_Click", Me, MyBody.ID)

        End Try
    End Sub

    Protected Sub ImageButtonRefrescar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' This activity's session entries are cleared first, so the reload rebuilds from
            ' stored data rather than from session state.
            cUtilcomportamientoAlCerrarAgenda.LimpiarSesion(Me.Agenda.IdAgenda, Me.Session)
            Response.Redirect(pURLRelativa())
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, _
                   cCom, "ImageButtonRefrescar_Click", Me, MyBody.ID)
        End Try
    End Sub

#End Region

    Protected Sub ImageButtonGuardarRespuesta_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        If cUtilCadena.IsNull(WUCResponderActividad.Respuesta) Then
            Exit Sub
        End If

        ' Other participants are marked as not having seen the activity, and the update date is
        ' refreshed, only when the answer was added.
        If pAux.pAgenda.AddRespuesta(WUCResponderActividad.Respuesta) Then
            Me.pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(True, False)

            pAuxActualizar_FechaDeActualizacion()
        End If
        WUCResponderActividad.Respuesta = String.Empty
        ' From here on HayComentario is True, so a later mandatory-comment check in this phase
        ' passes.
        pAux.YaHayRespuestasEnEstaFase = True

        CargarRespuestas()


    End Sub

    Protected Sub ImageButtonActualizardocumentosFirma_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

    End Sub

End Class
