' Builds the title, the type box and the branch ("bifurcación") controls for a process or activity
' page. CargarProcesoNuevo picks and loads the form for the initial phase, then calls
' CargarBifurcaciones2014. That method clears the bar containers and renders each visible branch
' through CargarBifurcaciones2014_Detalle_Item into the top, bottom or left container, according
' to the menu and branch position settings. Choices made in the browser come back through the
' hidden INFO_BIFURCACION_* fields and override the phase defaults. The page-level
' p_Hay_Controles_* flags record which bars received items, and they decide at the end which bars
' are shown. Agenda2Web covers activities that are not processes: it builds the type box from the
' agenda type and loads the activity's own form.
Imports System.Security.Permissions
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Imports _Apunte
Imports _Comunes


Partial Public Class WFProceso
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region "Cargar datos/ Recuperar datos"


    ''' <summary>
    ''' Sets the title bar to "Title: Process/Phase", using the initial phase when EsNuevoProceso is
    ''' True and the current catalog phase otherwise. It then writes the type box with the process
    ''' icon.
    ''' </summary>
    Protected Sub AniadirInformacion_ProcesoYFase(ByVal EsNuevoProceso As Boolean)
        pTituloPagina_ = pAux.pAgenda.Titulo

        Dim xFase As String
        Dim xProceso As String = String.Empty

        xFase = String.Empty
        xProceso = cCom.GetWord(Proceso.CatalogProceso.Nombre)
        If EsNuevoProceso Then
            xFase = _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Proceso.CatalogProceso.FaseInicial.Texto)
        Else
            xFase = _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, Proceso.CatalogFase.Texto)
        End If
        ' With title "Alta", process "Compras" and phase "Inicio" this gives "Alta:
        ' Compras/Inicio". An empty title drops the prefix, giving "Compras/Inicio".
        BarraPrincipal.TituloContenido = IIf(cUtilCadena.IsNull(pTituloPagina_), String.Empty, pTituloPagina_ & ": ") & xProceso & "/" & xFase

        ' The class list includes the catalog name of the agenda type, so styling follows the
        ' type, while the visible text is the HTML-encoded process name.
        TInfoFase.InnerHtml = "<span runat='server' style='display:block;'>" & cCom.GetWord("¬Tipo") & "</span>" & _
          "<span class=' PWiconoCss text " & cCom.CatalogAgenda.Nombre(Agenda.Tipo) & " form-control PWTextBox  PWTextBoxDisabled '" & _
                 "      style=""background-image:" & _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_proceso.gif", cCom) & "; min-width: 90px;"">" & cUtilCadena.Str2InnerHtmlEncode(xProceso) & "</span> "

    End Sub


    ''' <summary>
    ''' Returns at once for non-process pages.
    ''' </summary>
    Protected Sub CargarProcesoNuevo()
        If Not EsProceso Then Exit Sub
        Try
            ' The two pAux flags are one-shot: each wires its control's save callback and is then
            ' cleared, so the wiring happens only on the request where the flag was set.
            If pAux.RespondiendoCambioDeFase Then
                WUCResponderActividad.GuardarAlAceptar = True
                WUCResponderActividad.Metodo_Guardar = AddressOf ImageButtonGuardar_Click
                pAux.RespondiendoCambioDeFase = False
            End If

            If pAux.FirmandoDocumentos Then
                WUCFirmaDocumentos.Metodo_Guardar = AddressOf ImageButtonGuardar_Click2
                pAux.FirmandoDocumentos = False
            End If

            pFaseAct = Proceso.CatalogProceso.FaseInicial
            pAux.Formulario = Nothing
            ' A form name in the hidden field is used only if the process contains it; otherwise
            ' pAux.Formulario stays Nothing, with no fallback to the phase form. The phase form is
            ' used only when the field is empty.
            If INFO_BIFURCACION_NOMBREFORM.Value <> "" Then
                If Proceso.Formularios.Contains(INFO_BIFURCACION_NOMBREFORM.Value) Then
                    pAux.Formulario = Proceso.Formularios(INFO_BIFURCACION_NOMBREFORM.Value)
                End If
            Else
                pAux.Formulario = pFaseAct.Formulario
            End If

            Dim xAuxFormIsReadOnly As Boolean = False

            ' Without control of the process the form is always read-only. With control, the phase
            ' default applies unless the hidden field is set: "0" makes it editable and any other
            ' non-empty value makes it read-only.
            If TengoControlDelProceso Then
                xAuxFormIsReadOnly = pFaseAct.FormularioXParaLaFaseEnSoloLectura
                If INFO_BIFURCACION_READONLY.Value <> "" Then
                    xAuxFormIsReadOnly = IIf(INFO_BIFURCACION_READONLY.Value = "0", False, True)
                End If
            Else
                xAuxFormIsReadOnly = True
            End If

            If Not pAux.Formulario Is Nothing Then
                ' The form is rebuilt only when its trimmed, lower-cased name differs from the
                ' last one shown; " Pedido" after "pedido" does not reload.
                ' UltimoFormuladoMostrado must not be Nothing here because Trim is called on it.
                Dim xRecargarFormulario As Boolean = pAux.Formulario.Nombre.Trim.ToLower <> pAux.UltimoFormuladoMostrado.Trim.ToLower


                pAux.UltimoFormuladoMostrado = pAux.Formulario.Nombre.Trim.ToLower

                pAuxCargarFormulario(pAux.Formulario, xAuxFormIsReadOnly, xRecargarFormulario, True)


            Else
                ' Resetting to an empty string keeps the comparison above valid and forces a
                ' reload the next time any form is shown.
                pAux.UltimoFormuladoMostrado = ""
            End If

            ' Passes True for control of the process no matter what the TengoControlDelProceso
            ' member holds. Inside CargarBifurcaciones2014 the parameter shadows that member, but
            ' the Detalle helpers still read the member itself.
            CargarBifurcaciones2014(True, pFaseAct)

        Catch ex As Exception
            cUtilMisc.TrataExcepcion(Me, ex, cCom, "CargarProcesoNuevo", True)
        End Try
    End Sub
    Public ReadOnly Property ActividadSoloLectura() As Boolean
        Get
            If cCom.SUPERADMINISTRADOR Then
                Return False
            Else
                ' The activity is editable only by a super administrator or by its creator,
                ' compared by DNI.
                Return Not (pAux.pAgenda.Creador.DNI = cCom.MiDNI)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fills the type box for a non-process activity. The icon is picked by agenda type, and any
    ''' type not listed gets the generic activity icon.
    ''' </summary>
    Public Sub Agenda2Web()
        Dim xcssTipo As String = " PWiconoCss text " & cCom.CatalogAgenda.Nombre(Agenda.Tipo) & " form-control PWTextBox  PWTextBoxDisabled "
        Dim xcssUrlico As String = String.Empty

        Select Case Agenda.Tipo
            Case eCatalogAgenda.Envio
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_envio.gif", cCom)

            Case eCatalogAgenda.Llamada
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_llamada.gif", cCom)

            Case eCatalogAgenda.Proceso
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_proceso.gif", cCom)

            Case eCatalogAgenda.Reunion
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_reunion.gif", cCom)

            Case eCatalogAgenda.Visita
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_visita.gif", cCom)
            Case Else
                xcssUrlico = _Apunte.cAppIco.CSSUrlIcoXNombre("listaactiv_tipo_actividad.gif", cCom)

        End Select


        TInfoFase.InnerHtml = "<span runat='server' style='display:block;'>" & cCom.GetWord("¬Tipo") & "</span>" & _
                                   "<span class='" & xcssTipo & "' style=""background-image:" & xcssUrlico & "; min-width: 90px;"">" & cUtilCadena.Str2InnerHtmlEncode(cCom.GetWord(cCom.CatalogAgenda.Nombre(Agenda.Tipo))) & "</span> "

        ' pAux.Formulario takes the agenda's form even when it is Nothing, so stale process forms
        ' are not kept.
        pAux.Formulario = pAux.pAgenda.Formulario
        If Not pAux.pAgenda.Formulario Is Nothing Then
            ' Loading happens in two steps, and their order matters: an unloaded form is first
            ' loaded by name, and if that leaves only one XML node loaded, the second check
            ' completes its structure.
            If pAux.pAgenda.Formulario.EstadoDecarga = _Apunte.cCatalogFormulario.eEstadoDeCargaDelFormulario.SinCargar Then pAux.pAgenda.Formulario.LoadXNombre(pAux.pAgenda.Formulario.Nombre, Nothing, False, False, String.Empty, String.Empty, True)
            If pAux.pAgenda.Formulario.EstadoDecarga = _Apunte.cCatalogFormulario.eEstadoDeCargaDelFormulario.CargadoSoloUnNodoXML Then pAux.pAgenda.Formulario.CargarEstructuraFormulario(False, Nothing)


            ' Clearing first keeps repeated calls from stacking several form controls in the
            ' container.
            DivDatosDetalle_Formulario.Controls.Clear()

            pControlFormulario = cControlFormulario.GetApropiateControlFormulario(Me, pAux.pAgenda.Formulario, INFO_Tocado)
            pControlFormulario.MostrarBotonDeGrabar = False
            ' Read-only follows ActividadSoloLectura, so only the creator or a super administrator
            ' can edit.
            pControlFormulario.ConstruirControl(ActividadSoloLectura, 0, 0, False, False)

            pControlFormulario.Style("width") = "100%"
            pControlFormulario.Style("height") = "100%"

            DivDatosDetalle_Formulario.Controls.Add(pControlFormulario)

            ' The + binds tighter than &, so the height is computed as a number first: Altoform_
            ' 400 gives "430px".
            DivDatosDetalle_Formulario.Style("height") = "" & pControlFormulario.Altoform_ + 30 & "px"

            ' The title bar is changed only when the activity has a form.
            pTituloPagina_ = pAux.pAgenda.Titulo
            BarraPrincipal.TituloContenido = _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, pTituloPagina_)

        End If
    End Sub


#Region "Bifurcaciones 2014"

    ''' <summary>
    ''' Rebuilds the branch bars from scratch on every call. Non-process pages hide the bar and
    ''' switch off the toggle; for processes, every container and visibility flag is reset before
    ''' any item is added.
    ''' </summary>
    Protected Sub CargarBifurcaciones2014(ByVal TengoControlDelProceso As Boolean, ByRef Fase As cCatalogProcesoFase, Optional ByVal IdBifurcacionSeleccionada As String = "", Optional ByVal EsUnaRecarga As Boolean = False)
        Try
            If Not EsProceso Then
                cuartaBarra.Style("display") = "none"
                btn_bifurcaciones.Style("display") = "none"

                menu_proceso_bifurcaciones_onoffswitch.Checked = False

                Exit Sub
            End If
            cuartaBarra.Style("display") = "block"
            btn_bifurcaciones.Style("display") = "inline"

            DivDetalle_BifurcacionControlesOcultos.Controls.Clear()
            TRDetalle_PieFormulario.Controls.Clear()
            DivDetalle_PieFormularioFlotante.Style("display") = "none"

            menu_proceso_bifurcaciones.Controls.Clear()

            p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = False

            menu_proceso_bifurcaciones_bottom.Controls.Clear()

            p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom = False

            pContenedorBifurcacionesLateral.Controls.Clear()
            pContenedorBifurcacionesLateral.Style("display") = "none"

            p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left = False


            ' A phase without branches stops here with every container empty, and the final
            ' visibility pass is skipped.
            If Fase.Bifurcaciones Is Nothing Then Exit Sub

            Dim AuxBifurcacionesVisibles As Collection

            AuxBifurcacionesVisibles = Fase.Bifurcaciones_Visibles


            ' Branch items are built only when the caller has control. Otherwise only the action
            ' buttons and the no-validation list below are produced.
            If TengoControlDelProceso Then

                Dim AuxFormularioMostrado As String
                Dim AuxFormularioMostradoXDefecto As String

                Dim AuxFomulariosModoConsulta As Collection


                Dim xAuxFormIsReadOnly As Boolean

                AuxFormularioMostrado = String.Empty
                AuxFormularioMostradoXDefecto = String.Empty



                If Not Fase.Formulario Is Nothing Then
                    AuxFormularioMostrado = Fase.Formulario.Nombre
                End If
                AuxFormularioMostradoXDefecto = AuxFormularioMostrado


                ' The hidden field overrides the phase form, and the literal "null" means no form
                ' at all. For example, a phase form "Pedido" with the field set to "null" yields
                ' an empty default.
                If cUtilCadena.IsNotNull(INFO_BIFURCACION_NOMBREFORM.Value) Then
                    If INFO_BIFURCACION_NOMBREFORM.Value = "null" Then
                        AuxFormularioMostradoXDefecto = String.Empty
                    Else
                        AuxFormularioMostradoXDefecto = INFO_BIFURCACION_NOMBREFORM.Value
                    End If
                End If

                xAuxFormIsReadOnly = Fase.FormularioXParaLaFaseEnSoloLectura
                If cUtilCadena.IsNotNull(INFO_BIFURCACION_READONLY.Value) Then
                    xAuxFormIsReadOnly = IIf(INFO_BIFURCACION_READONLY.Value = "0", False, True)
                End If


                AuxFomulariosModoConsulta = Nothing

                ' The forms shown in consult mode come from the branch selected in the browser if
                ' that branch exists. Failing that they come from the phase, and finally from an
                ' empty collection, so the later comparison never receives Nothing.
                If INFO_BIFURCACION_ID.Value <> String.Empty Then
                    If Fase.Bifurcaciones.Contains(INFO_BIFURCACION_ID.Value) Then
                        Dim xBifurcacion As cCatalogProcesoRespuesta = DirectCast(Fase.Bifurcaciones(INFO_BIFURCACION_ID.Value), cCatalogProcesoRespuesta)
                        AuxFomulariosModoConsulta = xBifurcacion.FormulariosEnModoConsulta_("")
                    End If
                End If


                If AuxFomulariosModoConsulta Is Nothing Then
                    AuxFomulariosModoConsulta = Fase.FormulariosEnModoConsulta_
                End If
                If AuxFomulariosModoConsulta Is Nothing Then
                    AuxFomulariosModoConsulta = New Collection
                End If


                Dim xMostrarEnTop As Boolean = True


                Dim xCreadoControlHidden As Boolean = False

                Dim xMostrarEnBottom As Boolean = False
                Dim xMostrarEnLeft As Boolean = False

                ' A left menu puts the branches only in the left container. Otherwise they go top
                ' by default, bottom only for Derecha, and both for Ambas.
                If Me.PosicionMenu = _Apunte.cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Izquierda Then
                    xMostrarEnTop = False
                    xMostrarEnBottom = False
                    xMostrarEnLeft = True
                Else

                    If PosicionBifurcaciones = _Apunte.cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Derecha Then
                        xMostrarEnTop = False
                        xMostrarEnBottom = True
                    ElseIf PosicionBifurcaciones = _Apunte.cSysConfiguracionWeb.PosicionBifurcaciones.ePosicionBifurcaciones.Ambas Then
                        xMostrarEnTop = True
                        xMostrarEnBottom = True
                    End If
                End If
                cuartaBarra2.Style("display") = "none"
                If xMostrarEnTop Then
                    ' Both helpers always return True, so only the first call creates the hidden
                    ' marker and the per-branch hidden fields and buttons. With Ambas, the bottom
                    ' items therefore get no duplicate IDs.
                    If CargarBifurcaciones2014_Detalle_TopBottom(xCreadoControlHidden, String.Empty,
                        AuxBifurcacionesVisibles, AuxFormularioMostradoXDefecto, xAuxFormIsReadOnly,
                        AuxFomulariosModoConsulta, True) Then xCreadoControlHidden = True
                End If
                If xMostrarEnBottom Then
                    If CargarBifurcaciones2014_Detalle_TopBottom(xCreadoControlHidden, String.Empty,
                      AuxBifurcacionesVisibles, AuxFormularioMostradoXDefecto, xAuxFormIsReadOnly,
                      AuxFomulariosModoConsulta, False) Then xCreadoControlHidden = True
                End If
                If xMostrarEnLeft Then
                    If CargarBifurcaciones2014_Detalle_Left(xCreadoControlHidden,
                      AuxBifurcacionesVisibles, AuxFormularioMostradoXDefecto, xAuxFormIsReadOnly,
                      AuxFomulariosModoConsulta) Then xCreadoControlHidden = True
                End If
            End If

            ' '==================================================================
            Dim AuxListas As cCatalogProcesoBotones
            AuxListas = Nothing
            ' Buttons are taken from the process's current catalog phase, not from the Fase
            ' argument.
            If EsProceso Then AuxListas = Proceso.CatalogFase.ProcesoBotones Else AuxListas = Agenda.ProcesoBotones

            pAux.SListBotones = AuxListas.Get_SeccionesDeBotones

            ' Only the section of buttons meant for the branch bar is rendered here.
            CargarBotonesDinamicos2014_Acciones_EnBifurcaciones(pAux.SListBotones(cCatalogProcesoBoton.eBotonSeccion.eBotones_Botonera_Bifurcaciones))


            ' Final visibility depends on whether any item was added, and it overrides the "block"
            ' set at the start.
            If p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones Then
                cuartaBarra.Style("display") = "block"
                btn_bifurcaciones.Style("display") = "inline"
            Else
                cuartaBarra.Style("display") = "none"
                btn_bifurcaciones.Style("display") = "none"


            End If

            If p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom Then
                cuartaBarra2.Style("display") = "block"
            Else
                cuartaBarra2.Style("display") = "none"
            End If


            Chincheta()

            'instrucciones que cargan las bifurcaciones sin validacion
            For Each B As cCatalogProcesoRespuesta In Fase.Bifurcaciones_Visibles
                ' A branch skips validation when it is flagged to do so or has no form. Branch ids
                ' 3 and 7 give "[3][7]". The string is appended to, not reset, here.
                If B.OmitirValidacion Then
                    pBifurcacionesSinValidacion &= "[" & B.Id & "]"
                Else
                    If B.Formulario Is Nothing Then
                        pBifurcacionesSinValidacion &= "[" & B.Id & "]"
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any failure is logged and alerted on MyBody instead of being rethrown.
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarBifurcaciones2014", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Adds the hidden marker only on the first creating call, appends every item returned, and
    ''' removes the inline display style so the left container shows once it has an item. Always
    ''' returns True.
    ''' </summary>
    Protected Function CargarBifurcaciones2014_Detalle_Left(ByVal CreadoControl As Boolean, _
                                                               ByVal AuxBifurcacionesVisibles As Collection,
                                                               ByVal FormularioMostrado As String, ByVal AuxFormIsReadOnly As Boolean,
                                                               ByVal AuxFomulariosModoConsulta As Collection
                                                             ) As Boolean

        If TengoControlDelProceso And Not CreadoControl Then
            Dim CtrlHidden As New HtmlInputHidden
            CtrlHidden.ID = "ControlProcBIFURCACIesN"
            pContenedorBifurcacionesLateral.Controls.Add(CtrlHidden)
        End If

        For Each OBifurca As cCatalogProcesoRespuesta In AuxBifurcacionesVisibles
            Dim xBif As HtmlGenericControl = CargarBifurcaciones2014_Detalle_Item(OBifurca, CreadoControl, FormularioMostrado, AuxFormIsReadOnly, AuxFomulariosModoConsulta)
            If Not xBif Is Nothing Then
                pContenedorBifurcacionesLateral.Controls.Add(xBif)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Left = True
                pContenedorBifurcacionesLateral.Style.Remove("display")
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The hidden marker always goes into the top container, even for the bottom bar. Each item
    ''' sets the flag for its own bar. Always returns True.
    ''' </summary>
    Protected Function CargarBifurcaciones2014_Detalle_TopBottom(ByVal CreadoControl As Boolean, _
                                                                   ByVal xIdBloque As String, ByVal AuxBifurcacionesVisibles As Collection,
                                                               ByVal FormularioMostrado As String, ByVal AuxFormIsReadOnly As Boolean,
                                                               ByVal AuxFomulariosModoConsulta As Collection,
                                                               ByVal Top As Boolean
                                                           ) As Boolean

        If TengoControlDelProceso And Not CreadoControl Then
            Dim CtrlHidden As New HtmlInputHidden
            CtrlHidden.ID = "ControlProcBIFURCACIesN"
            menu_proceso_bifurcaciones.Controls.Add(CtrlHidden)
        End If

        For Each OBifurca As cCatalogProcesoRespuesta In AuxBifurcacionesVisibles
            Dim xBif As HtmlGenericControl = CargarBifurcaciones2014_Detalle_Item(OBifurca, CreadoControl, FormularioMostrado, AuxFormIsReadOnly, AuxFomulariosModoConsulta)
            If Top Then
                menu_proceso_bifurcaciones.Controls.Add(xBif)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = True
            Else
                menu_proceso_bifurcaciones_bottom.Controls.Add(xBif)
                p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones_Bottom = True
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds one branch as an li holding an anchor. On a creating call it also adds hidden fields
    ''' and buttons, with IDs suffixed by the branch Id, that the client script uses to decide
    ''' between advancing directly and first switching forms.
    ''' </summary>
    Public Function CargarBifurcaciones2014_Detalle_Item(ByVal B As cCatalogProcesoRespuesta, ByVal CreadoControl As Boolean,
                                                    ByVal FormularioMostrado As String, ByVal AuxFormIsReadOnly As Boolean,
                                                    ByVal AuxFomulariosModoConsulta As Collection) As HtmlGenericControl

        Dim B_ContPrincipal As New HtmlGenericControl("li")
        Dim B_BotonPrin As New HtmlAnchor
        B_BotonPrin.HRef = "#"
        B_ContPrincipal.Controls.Add(B_BotonPrin)

        If Not cUtilCadena.IsNull(B.MsjAyuda) Then
            B_ContPrincipal.Attributes("title") = cCom.GetWord(B.MsjAyuda)
        End If

        Dim xMsjconfirm As String = String.Empty
        Dim xPantallaEnEspera As String = " PantallaEnEspera(''); "
        ' A confirmed advance drops the wait-screen script and uses the branch's message, or a
        ' default question when none is set.
        If B.ConfirmarAvanceFase Then
            xPantallaEnEspera = String.Empty
            If cUtilCadena.IsNull(B.Msjconfirm) Then
                xMsjconfirm = cCom.GetWord("¬Ha seleccionado avanzar fase ¿Quiere continuar?")
            Else
                xMsjconfirm = cCom.GetWord(B.Msjconfirm)
            End If
        End If
        Dim CtrlHidden_Boton_NO_Postback As New HiddenField

        Dim CtrlHidden_Accion_confirm As New HiddenField

        Dim CtrlHidden_Boton_SinForm As New HiddenField


        If Not CreadoControl Then

            CtrlHidden_Boton_NO_Postback.Value = String.Empty
            CtrlHidden_Accion_confirm.Value = String.Empty
            CtrlHidden_Boton_SinForm.Value = String.Empty

            CtrlHidden_Boton_NO_Postback.ID = "BIFURCACIONESINFOCambia_" & B.Id

            CtrlHidden_Accion_confirm.ID = "BIFURCACIONESINFOConfirmarAvance_" & B.Id

            CtrlHidden_Boton_SinForm.ID = "BIFURCACIONESINFOCCambiaSinformulario_" & B.Id

            B_ContPrincipal.Controls.Add(CtrlHidden_Boton_NO_Postback)
            B_ContPrincipal.Controls.Add(CtrlHidden_Accion_confirm)
            B_ContPrincipal.Controls.Add(CtrlHidden_Boton_SinForm)

            ' The li is parked in the top container here. When the caller adds it to another
            ' container, ASP.NET moves it there from this parent.
            menu_proceso_bifurcaciones.Controls.Add(B_ContPrincipal)
            ' The client reads "1" to ask for confirmation before advancing, and "0" to advance
            ' without asking.
            CtrlHidden_Accion_confirm.Value = IIf(B.ConfirmarAvanceFase, "1", "0")
        End If
        Dim AuxFormIsDinamico As Boolean = False
        Dim AuxNomForm As String = String.Empty
        If Not B.InfoFormulario Is Nothing Then
            AuxFormIsDinamico = B.InfoFormulario.DynaFormSoloLectura
            AuxNomForm = B.InfoFormulario.DynaFormNombreForm
        End If

        If Not CreadoControl Then


            CtrlHidden_Boton_NO_Postback.Value = "0"


            Dim auxHid As New HtmlInputHidden
            auxHid.ID = "BTN_BIFURCACION_CAMBIARFORMULARIO_HIDDEN_" & B.Id

            ' Encoded as "name|flag": a dynamic read-only form "Pedido" gives "Pedido|1", and a
            ' branch without a form gives "|0".
            auxHid.Value = AuxNomForm & "|" & IIf(AuxFormIsDinamico, "1", "0")
            DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxHid)

            ' A form switch is needed when the names differ (ignoring case), the read-only flags
            ' differ, or the two sets of consult-mode forms differ. Otherwise the same form can
            ' simply be advanced.
            If (FormularioMostrado.ToLower <> AuxNomForm.ToLower) Or (AuxFormIsDinamico <> AuxFormIsReadOnly) Or (Not pCompararColeccionDeformularios(AuxFomulariosModoConsulta, B.FormulariosEnModoConsulta_(""))) Then
                Dim auxBotPostback As New Button
                Dim auxBotNOPostback As New Button
                auxBotPostback.ID = "BTN_BIFURCACION_CAMBIARFORMULARIO_" & B.Id
                auxBotPostback.Style("display") = "none"

                auxBotNOPostback.ID = "BTN_BIFURCACION_CAMBIARFORMULARIO_POST_" & B.Id
                auxBotNOPostback.Style("display") = "none"

                ' With the setting off, both hidden buttons post back to server handlers: one
                ' switches form to advance, the other advances from the phase form.
                If Not cCom.Habilitado("CONFIG_PROCESO_BIFURCACION_CAMBIOFORM") Then

                    AddHandler auxBotPostback.Click, AddressOf RadioButtonCambiarFormularioParaAvanzar_Click
                    AddHandler auxBotNOPostback.Click, AddressOf RadioButtonAvanzarDesdeFormularioDeFase_Click

                    DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBotPostback)
                    DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBotNOPostback)

                    CtrlHidden_Boton_NO_Postback.Value = "1"
                    CtrlHidden_Boton_SinForm.Value = IIf(cUtilCadena.IsNull(AuxNomForm), "1", "0")

                Else
                    AddHandler auxBotPostback.Click, AddressOf RadioButtonCambiarFormulario_Click
                    DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBotPostback)
                    DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBotNOPostback)

                    ' With the setting on, the client script checks for confirmation, and on
                    ' acceptance it clicks the POST button through jQuery. The POST button gets no
                    ' server handler in this branch.
                    auxBotPostback.Attributes("onclick") = xPantallaEnEspera &
                        " ComprobarSiConfirmarAvanceEnCambioformularioXBifurcacion(" &
                            cUtilCadena.Str2JavascriptParametro(AuxNomForm, "'") & "," &
                              cUtilCadena.Str2JavascriptParametro(B.Id, "'") & "," &
                            cUtilCadena.Str2JavascriptParametro(cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(xMsjconfirm), "'") & _
                             ",null ," & cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Aceptar"), "'") & "," &
                             cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Cancelar"), "'") & _
                            ", null , " & cUtilCadena.Str2JavascriptParametro("$('#" & auxBotNOPostback.ID & "').click();", "'") &
                    " );"
                    CtrlHidden_Boton_NO_Postback.Value = "1"
                    ' "1" marks a branch with no form name, telling the client there is no form to
                    ' switch to.
                    CtrlHidden_Boton_SinForm.Value = IIf(cUtilCadena.IsNull(AuxNomForm), "1", "0")

                End If
            Else
                ' Same form: the plain input button has no server event, and "return false" keeps
                ' the POST button from posting when clicked directly.
                Dim auxBot As New HtmlInputButton
                Dim auxBotNOPostback As New Button
                auxBot.ID = "BTN_BIFURCACION_CAMBIARFORMULARIO_" & B.Id
                auxBot.Style("display") = "none"

                auxBotNOPostback.ID = "BTN_BIFURCACION_CAMBIARFORMULARIO_POST_" & B.Id
                auxBotNOPostback.Style("display") = "none"

                auxBot.Attributes("onclick") = ""

                AddHandler auxBotNOPostback.Click, AddressOf RadioButtonCambiarFormulario_Click
                auxBotNOPostback.OnClientClick = "return false"
                DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBot)

                DivDetalle_BifurcacionControlesOcultos.Controls.Add(auxBotNOPostback)
            End If
        End If

        Dim Auxicono As String = String.Empty
        Dim Cad As String = String.Empty

        ' Splits the text into icon and caption; only the caption is shown, and InnerText encodes
        ' it.
        _Apunte.cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, B.Texto, Auxicono, Cad)
        B_BotonPrin.InnerText = Cad

        ' The anchor is the visible trigger, passing the branch Id and confirmation message to the
        ' client-side advance function.
        B_BotonPrin.Attributes("onclick") = "AvanzarFaseDesdeBifurcacion('" & B.Id & "','" & cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(cCom.GetWord(xMsjconfirm)) & "', null," &
            cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Aceptar"), "'") & "," &
            cUtilCadena.Str2JavascriptParametro(cCom.GetWord("¬Cancelar"), "'") &
            ",null ); "

        If Not cUtilCadena.IsNull(B.MsjAyuda) Then
            ' Tooltips open to the right when the menu is on the left; otherwise the default
            ' position is used.
            cUtilMisc.faux_set_tooltip(Me, B_ContPrincipal, cCom.GetWord(B.MsjAyuda), IIf(PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Izquierda, cUtilMisc.TooltipPosition.right, Nothing), "")

        End If
        Return B_ContPrincipal
    End Function

    Private Sub Btn_CambiaBifurcacion_Click(sender As Object, e As EventArgs)
        Try


        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ImageButtonResponder_Click", Me, MyBody.ID)

        End Try
    End Sub

    ''' <summary>
    ''' Order-insensitive comparison by count and by form name: {A,B} against {B,A} is True, and
    ''' {A,B} against {A,C} is False. cforms2 must be keyed by form name, because Contains checks
    ''' keys, and neither argument may be Nothing.
    ''' </summary>
    Private Function pCompararColeccionDeformularios(ByVal cforms1 As Collection, ByVal cforms2 As Collection) As Boolean

        If cforms1.Count <> cforms2.Count Then
            Return False
        End If

        For Each f As _Apunte.cCatalogFormulario In cforms1
            If Not cforms2.Contains(f.Nombre) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#End Region
End Class
