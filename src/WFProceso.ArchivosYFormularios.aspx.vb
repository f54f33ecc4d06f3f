' Handles postback events for an agenda-based process page. These include adding a participant
' taken from a session value, uploading files to a temporary folder and attaching them to the
' agenda, deleting and opening attached files, and switching the form linked to a branch option.
' The handlers share state through pAux (agenda, temporary file, current form), pControlFormulario
' and the hidden INFO_ fields. When the relevant configuration flag is enabled and EsNuevo is
' False, new participants and files are written to the database at once. Otherwise they are only
' added to the agenda's in-memory collections. Handlers that change agenda data set INFO_Tocado to
' "1".
Option Strict Off
Option Explicit On

Imports _Apunte
Imports _Comunes
Imports _Comunes.cUtilCadena
Imports _Comunes.Utiles
Imports _UtilLDAP
Imports System.IO

Partial Public Class WFProceso
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the session entry "PROCESO_&lt;IdAgenda&gt;_INTERCAMBIO" as "contract|mode". For
    ''' example, "123|2" gives contract "123" and mode 2, while "123" alone leaves the mode at its
    ''' default.
    ''' </summary>
    Protected Sub pButtonResultadoAniadirParticipante_Click()
        Try
            Dim mLLamada As String = "PROCESO_" & pAux.pAgenda.IdAgenda & "_INTERCAMBIO"
            Dim mTemp As String() = Session(mLLamada).Split("|")
            Dim mIdContrato As String = mTemp(0)

            ' The mode is only taken when a second part exists and is numeric, so a value like
            ' "123|x" keeps the default mode.
            Dim mModo As eModoAgenda = Nothing : If mTemp.Length > 1 AndAlso IsNumeric(mTemp(1)) Then mModo = mTemp(1)

            Dim mEmpleado As New cEmpleado(cCom)
            ' If no employee matches the contract, the handler stops without any message and
            ' nothing is changed.
            If Not mEmpleado.LoadXContrato(mIdContrato) Then Exit Sub

            Dim mAgendaTrabajoN As cAgendaTrabajo
            Dim mColAgendaTrabajoN As Collection

            mColAgendaTrabajoN = New Collection

            mAgendaTrabajoN = New cAgendaTrabajo(cCom)
            mAgendaTrabajoN.IdAgenda = pAux.pAgenda.IdAgenda
            mAgendaTrabajoN.ContratoId = mEmpleado.IDContrato
            mAgendaTrabajoN.ParticipanteApell = mEmpleado.Apellidos
            mAgendaTrabajoN.ParticipanteNb = mEmpleado.Nombre
            mAgendaTrabajoN.IdContratoQuienIncorpora = cCom.MiContratoId
            mAgendaTrabajoN.QuienIncorporaNb = cCom.MiEmpleadoObject.Nombre
            mAgendaTrabajoN.QuienIncorporaApell = cCom.MiEmpleadoObject.Apellidos
            mAgendaTrabajoN.CuandoIncorpora = New cCIBFecha(cCom.BaseDatos.Now)
            mAgendaTrabajoN.Visto = False

            mAgendaTrabajoN.Modo = mModo

            ' The one-item collection is keyed by ContratoId because AddParticipantes receives
            ' participants in this keyed form.
            mColAgendaTrabajoN.Add(mAgendaTrabajoN, mAgendaTrabajoN.ContratoId)

            ' A contract that is already a participant is not added again, but the list is still
            ' reloaded and its row highlighted.
            If Not pAux.pAgenda.Participantes(False).Contains(mAgendaTrabajoN.ContratoId) Then
                Dim pSQL As String = String.Empty
                pAux.pAgenda.AddParticipantes(mColAgendaTrabajoN, pSQL)

                ' Immediate persistence needs both the configuration flag and an existing agenda.
                ' In that case the other participants are marked as not seen and the update date
                ' is refreshed.
                If cCom.Habilitado("CONFIG_AGENDA_GUARDAR_PARTICIPANTES_AL_INCORPORAR") And EsNuevo = False Then
                    mAgendaTrabajoN.Insert()

                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(True, False, False)
                    pAuxActualizar_FechaDeActualizacion()
                End If
            End If
            CargarListaParticipantes()
            TxtNuevoComoParticipante.Value = String.Empty

            ' Builds a jQuery call that adds the " active " class to the row
            ' TRParticipante_<ContratoId>, with the class name quoted in single quotes.
            Dim pScript As String = "$('#TRParticipante_" & mAgendaTrabajoN.ContratoId & "').addClass(" & Str2JavascriptParametro(" active ", "'") & " );"

            Controls.Add(fAux_Script(pScript))
            INFO_Tocado.Value = "1"
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonResultadoAniadirParticipante_Click", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when ComprobarSiFicheroEsDeUnTipoProhibido rejects the file name, and shows the
    ''' explanation it returns as an alert.
    ''' </summary>
    Protected Function Prohibido(ByVal Nombrefichero As String) As Boolean
        Dim mExplicacion As String = String.Empty

        If ComprobarSiFicheroEsDeUnTipoProhibido(cCom, Nombrefichero, mExplicacion) Then
            LogErrorYAlert(Me, mExplicacion, cCom, "Prohibido", Me, "MyBody")
            Return True
        Else
            Return False
        End If

    End Function
    Protected Sub ImageButtonAgregarFichero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonAgregarFichero.Click
        Try
            ' An empty FileName means no file was chosen, so nothing happens.
            If Me.FileUploadArchivoOld.FileName = String.Empty Then Exit Sub

            ' Deletes any temporary file left from an earlier upload that was never attached,
            ' before the new upload is checked.
            If Not pAux.pFicheroTemporal Is Nothing Then System.IO.File.Delete(pAux.pFicheroTemporal.RutaArchivoTemporal)

            If Prohibido(FileUploadArchivoOld.FileName) Then Exit Sub

            ' The temporary name is a 14-digit yyyyMMddHHmmss timestamp, an underscore and 20
            ' random characters, which keeps names unique across users.
            Dim mNameFile As String = DateTime.Now.ToString("yyyyMMddHHmmss") & "_" & cUtilCadena.RamdomString(20)
            ' The folder is TmpFiles under the application's physical path, with a backslash added
            ' only when the path does not already end in one.
            Dim mPathTempUser As String = Request.PhysicalApplicationPath + IIf(Request.PhysicalApplicationPath.EndsWith("\"), "", "\") + "TmpFiles\"
            ' Purges temporary files older than the age set in CONFIG_FILE_TIME_TMP_FILES before
            ' writing the new one.
            cUtilTmpFiles.BorrarFicherosAntiguos(mPathTempUser, cCom.Get_ConfigValue2("CONFIG_FILE_TIME_TMP_FILES"), "")


            ' FileMode.CreateNew throws instead of overwriting if a file with that name already
            ' exists.
            Dim mFs As New FileStream(mPathTempUser & mNameFile, FileMode.CreateNew, FileAccess.Write)
            mFs.Write(FileUploadArchivoOld.FileBytes, 0, FileUploadArchivoOld.FileBytes.Length)
            mFs.Close()

            pAux.pFicheroTemporal = New cAgendaArchivo(cCom)
            pAux.pFicheroTemporal.Nombre = FileUploadArchivoOld.FileName
            pAux.pFicheroTemporal.Descripcion = String.Empty
            pAux.pFicheroTemporal.Modificado = True
            pAux.pFicheroTemporal.IdContrato = cCom.MiContratoId
            pAux.pFicheroTemporal.QuienIncorporaApell = cCom.MiEmpleadoObject.Apellidos
            pAux.pFicheroTemporal.QuienIncorporaNb = cCom.MiEmpleadoObject.Nombre
            pAux.pFicheroTemporal.RutaArchivoTemporal = mPathTempUser & mNameFile
            pAux.pFicheroTemporal.Tamano = FileUploadArchivoOld.FileBytes.Length

            pAux.pFicheroTemporal.TipoOrigen = eTipoOrigenArchivo.AgendaTrabajo
            pAux.pFicheroTemporal.IdOrigen = pAux.pAgenda.IdAgenda

            ' When saving on upload is enabled for an existing agenda, the file is inserted and
            ' then keyed in Archivos by its new database Id.
            If cCom.Habilitado("CONFIG_AGENDA_GUARDAR_ARCHIVOS_AL_INCORPORAR") And EsNuevo = False Then
                If pAux.pFicheroTemporal.Insert Then
                    pAux.pAgenda.Archivos(False).Add(pAux.pFicheroTemporal, pAux.pFicheroTemporal.Id)
                    pAux.pAgenda.CambiarANoVistoRestoDeParticipantes(True, False, True)
                    pAuxActualizar_FechaDeActualizacion()
                Else
                    LogExcepcionYAlert(Me, New cCIBException, cCom, cCom.GetWord("¬Error al borrar el archivo", Nothing), Me, MyBody.ID)
                End If
            Else
                ' Otherwise the file is keyed by the hash code of its temporary path. That string
                ' is the key later used for deletion and opening, and the same path is not added
                ' twice.
                If Not pAux.pAgenda.Archivos(False).Contains(pAux.pFicheroTemporal.RutaArchivoTemporal.GetHashCode.ToString) Then
                    pAux.pAgenda.Archivos(False).Add(pAux.pFicheroTemporal, pAux.pFicheroTemporal.RutaArchivoTemporal.GetHashCode.ToString)
                End If
            End If

            CargarListaArchivos()

            ' Cleared because the file now belongs to the agenda's collection, so the delete step
            ' on the next upload must not remove it.
            pAux.pFicheroTemporal = Nothing

            INFO_Tocado.Value = "1"

        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ImageButtonAgregarFichero_Click", Me, MyBody.ID)

        End Try
    End Sub
    ''' <summary>
    ''' Gets the Archivos key from the clicked button's ID. For example, "BTNEliminarArchivo_57"
    ''' gives key "57", and keys that are not in the collection are ignored.
    ''' </summary>
    Friend Sub ButtonDeleteArchivo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            Dim mIdArchivo As String = CType(sender, WebControls.ImageButton).ID.Replace("BTNEliminarArchivo_", String.Empty)

            If Not pAux.pAgenda.Archivos(False).Contains(mIdArchivo) Then Exit Sub

            ' EsNuevo is passed on so the helper can treat files of an agenda that has not been
            ' saved yet differently.
            cAuxProceso.DeleteArchivo_Agenda(cCom, pAux.pAgenda, mIdArchivo, EsNuevo)
            CargarListaArchivos()

            INFO_Tocado.Value = "1"
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonDeleteArchivo_Click", Me, MyBody.ID)
        End Try
    End Sub
    ''' <summary>
    ''' The key of the file to open comes from the hidden field ButtonDFicheroH, which is filled on
    ''' the client side.
    ''' </summary>
    Protected Sub ButtonAbrirArchivo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            cAuxProceso.AbrirArchivo_Agenda(cCom, pAux.pAgenda, ButtonDFicheroH.Value, Me)
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "ButtonAbrirArchivo_Click", Me, MyBody.ID)
        End Try
    End Sub
    Protected Sub Borrame_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Acts only when the control that creates modals is a branch control, and closes the modal
    ''' only if GuardarDatos succeeds.
    ''' </summary>
    Protected Sub RadioButtonAvanzarDesdeFormularioDeFase_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If pControlFormulario.ControlParaCrearFormulariosModales Is Nothing Then Exit Sub

        If TypeOf pControlFormulario.ControlParaCrearFormulariosModales Is cControlFormularioAsociado_Bifurcacion Then
            Dim mControl As cControlFormularioAsociado_Bifurcacion = pControlFormulario.ControlParaCrearFormulariosModales
            If GuardarDatos(False, True, False, False) Then
                mControl.CerrarModal()
            End If
        End If

    End Sub
    ''' <summary>
    ''' The branch id is the button ID without its prefix. Its hidden field holds "form|readOnly",
    ''' so "Alta|w" opens form "Alta" as editable (mHide 0).
    ''' </summary>
    Protected Sub RadioButtonCambiarFormularioParaAvanzar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mIdCtrl As String = CType(sender, System.Web.UI.WebControls.Button).ID.Replace("BTN_BIFURCACION_CAMBIARFORMULARIO_", String.Empty)

        Dim mIdCtrlHiddenValue As String = "BTN_BIFURCACION_CAMBIARFORMULARIO_HIDDEN_" & mIdCtrl

        Dim mCtrlHidden As HtmlControls.HtmlInputHidden = Page.FindControl(mIdCtrlHiddenValue)

        If mCtrlHidden Is Nothing Then Exit Sub

        Dim mValor As String = mCtrlHidden.Value
        Dim mTemp As String() = mValor.Split("|")
        If mTemp.Length < 2 Then Exit Sub

        If EsProceso = False Then Exit Sub
        Dim mNombreForm As String = mTemp(0).Trim
        Dim mSoloLectura As String = mTemp(1).Trim

        Try
            ' Does nothing when the form and read-only values match the ones stored in the
            ' INFO_BIFURCACION_ fields. This handler reads those fields but never updates them.
            If mNombreForm <> INFO_BIFURCACION_NOMBREFORM.Value Or mSoloLectura <> INFO_BIFURCACION_READONLY.Value Then

                ' An empty form name or the literal "null" removes the form and saves. If saving
                ' fails, the branch list is reloaded with this branch selected.
                If cUtilCadena.IsNull(mNombreForm) Or mNombreForm.ToLower.Trim = "null" Then
                    DivDetalle_Formulario.Controls.Clear()
                    DivDetalle_Formulario.Style.Item("height") = "10px"

                    pControlFormulario = Nothing

                    If Not GuardarDatos(False, True, False, False) Then
                        CargarBifurcaciones2014(TengoControlDelProceso, pFaseAct, mIdCtrl, False)
                    End If

                    pAuxDesCargarFormulario()

                Else
                    Dim mHide As Integer = 0
                    If IsNumeric(mSoloLectura) Then
                        mHide = mSoloLectura
                    Else
                        ' A numeric read-only value is used as it is. Any non-numeric value other
                        ' than "w" counts as read-only (1).
                        mHide = IIf(mSoloLectura = "w", 0, 1)
                    End If


                    Dim mMensajeDeError As String = String.Empty
                    ' The current form's web values are copied into the form and saved before the
                    ' switch. A failure is shown as an alert, but the switch still goes ahead.
                    Dim mRes As Boolean = pControlFormulario.Web2Form(mMensajeDeError, False)

                    If mRes Then
                        mRes = pControlFormulario.SaveForm_(pAux.pAgenda.IdAgenda, mMensajeDeError, False, False, True, False, False)
                    End If
                    If Not mRes Then LogErrorYAlert(Me, mMensajeDeError, cCom, "RadioButtonCambiarFormularioYAvanzar_Click", Me, MyBody.ID)


                    If Proceso.Formularios.Contains(mNombreForm) Then
                        Dim mFormulario As cCatalogFormulario = Proceso.Formularios(mNombreForm)
                        ' Catalog forms that are not loaded up to InformacionCargada are loaded
                        ' for this agenda before they are attached.
                        If mFormulario.EstadoDecarga < cCatalogFormulario.eEstadoDeCargaDelFormulario.InformacionCargada Then
                            mFormulario.LoadXNombre(mNombreForm, Nothing, True, True, pAux.pAgenda.IdAgenda, String.Empty, True)
                        End If

                        pControlFormulario.pFormulario.FormularioAsociado = mFormulario

                        pAuxBifSel = New cCatalogProcesoRespuesta(Proceso.CatalogProceso)
                        ' The branch response is attached only if it loads for this id.
                        If pAuxBifSel.Load(mIdCtrl) Then
                            pControlFormulario.pFormulario.FormularioAsociado_Bifurcacion = pAuxBifSel
                        End If
                    End If

                    pControlFormulario.ConstruirFormularioModal(mNombreForm, pAux.pAgenda.IdAgenda, IIf(mHide = 0, False, True), True, pControlFormulario.ControlParaCrearFormulariosModales, True, String.Empty, String.Empty)

                End If
            End If
        Catch ex As Exception
            LogExcepcionYAlert(Me, ex, cCom, "RadioButtonCambiarFormularioYAvanzar_Click", Me, MyBody.ID)
        End Try
    End Sub
    Protected Sub RadioButtonCambiarFormulario_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The POST prefix is removed first because it contains the shorter prefix. In the other
        ' order, "BTN_BIFURCACION_CAMBIARFORMULARIO_POST_5" would become "POST_5" instead of "5".
        Dim mIdCtrl As String = CType(sender, WebControls.Button).ID.Replace("BTN_BIFURCACION_CAMBIARFORMULARIO_POST_", "").Replace("BTN_BIFURCACION_CAMBIARFORMULARIO_", "")

        Dim mIdCtrlHiddenValue As String = "BTN_BIFURCACION_CAMBIARFORMULARIO_HIDDEN_" & mIdCtrl

        Dim mCtrlHidden As HtmlControls.HtmlInputHidden = FindControl(mIdCtrlHiddenValue)

        If mCtrlHidden Is Nothing Then Exit Sub

        Dim mValor As String = mCtrlHidden.Value
        Dim mTemp As String() = mValor.Split("|")
        If mTemp.Length < 2 Then Exit Sub

        If EsProceso = False Then Exit Sub
        Dim mNombreForm As String = mTemp(0).Trim
        Dim mSoloLectura As String = mTemp(1).Trim

        ' The new choice is recorded in the INFO_BIFURCACION_ fields, so clicking the same
        ' selection again does nothing.
        If mNombreForm <> INFO_BIFURCACION_NOMBREFORM.Value Or mSoloLectura <> INFO_BIFURCACION_READONLY.Value Then

            ' An empty form name is stored as "null", which the comparison above and the check
            ' below both recognise.
            INFO_BIFURCACION_NOMBREFORM.Value = IIf(IsNull(mNombreForm), "null", mNombreForm)
            INFO_BIFURCACION_READONLY.Value = mSoloLectura
            INFO_BIFURCACION_ID.Value = mIdCtrl

            If cUtilCadena.IsNull(mNombreForm) Or mNombreForm.ToLower.Trim = "null" Then
                DivDetalle_Formulario.Controls.Clear()
                DivDetalle_Formulario.Style.Item("height") = "10px"

                pControlFormulario = Nothing

                If Not GuardarDatos(False, True, False, False) Then
                    CargarBifurcaciones2014(TengoControlDelProceso, pFaseAct, mIdCtrl, False)
                End If

                pAuxDesCargarFormulario()
            Else
                pAux.Formulario = Nothing

                If Proceso.Formularios.Contains(INFO_BIFURCACION_NOMBREFORM.Value) Then
                    pAux.Formulario = Proceso.Formularios(INFO_BIFURCACION_NOMBREFORM.Value)
                End If

                CargarBifurcaciones2014(TengoControlDelProceso, pFaseAct, mIdCtrl, True)
                ' Here the form is read-only only when the value is exactly "1". This differs from
                ' the "w" rule in RadioButtonCambiarFormularioParaAvanzar_Click.
                pAuxCargarFormulario(pAux.Formulario, IIf(mSoloLectura = "1", True, False), True, EsNuevo)
            End If
        End If
    End Sub
End Class
