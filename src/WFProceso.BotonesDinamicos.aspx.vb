' Builds the process or activity page's tab panels, header data block, localized labels and icons,
' and dynamic buttons. Visualizacion picks the visible panel from the tab state kept in
' HiddenVistaProcMemoriaEstado across postbacks, then calls
' CargarBotonesAdicionalesParaVisualizarYOcultarElementos, which can write
' INFO_DivDatosActividad_Visible before Visualizacion reads it. CargarBotonesdinamicos2014 takes
' the button catalog of the current phase (process mode) or of the activity and stores its
' sections in pAux.SListBotones. It hands the section list to CargarBotonesDinamicos2014_Secciones
' and the control list to CargarBotonesDinamicos2014_Controles. Predefined buttons go to a builder
' chosen by IdTipo; custom buttons go through generic builders and are registered in
' pDynamicTabButtons under their hidden button's ID.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Microsoft.VisualBasic
Imports _Apunte
Imports _Comunes

Partial Public Class WFProceso
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState



    '12/07/2013
    '   Cargaremos nuevo juego de botones tras la carga de los botones dinamicos (los dinamicos personalizados)

#Region "atributos de clase"

    ''' <summary>
    ''' Tab state values compared with HiddenVistaProcMemoriaEstado.Value to decide which panel gets
    ''' display block; the same field also holds the process, data and participants values used
    ''' below.
    ''' </summary>
    Private Const CONSTabButtonActividadArch As String = "TabButtonActividadArch"
    Private Const CONSTabButtonSeguimiento As String = "TabButtonSeguimiento"
    Private Const CONSTabButtonRespuestas As String = "TabButtonRespuestas"

#End Region

    ''' <summary>
    ''' Works out the tab to show, sets each panel's display, moves the activity data block into the
    ''' visible panel, and fills labels, icons, styles and client scripts; any exception is logged
    ''' and alerted, and the remaining steps of the method are skipped.
    ''' </summary>
    Protected Sub Visualizacion()
        Try

            ' The hidden field carries the chosen tab across postbacks; on a first load it is
            ' normally empty and the mode defaults below apply.
            Dim vTabButtonEstado As String = HiddenVistaProcMemoriaEstado.Value
            ' The process tab is only meaningful in process mode, so an activity falls back to the
            ' data tab, and the field is rewritten so later postbacks start from the corrected
            ' value.
            If vTabButtonEstado = CONSTabButtonActividadProceso And Not EsProceso Then
                vTabButtonEstado = CONSTabButtonActividadDatos
                HiddenVistaProcMemoriaEstado.Value = CONSTabButtonActividadDatos
            End If

            ' True only on the first load, with at least one unread response and the config flag
            ' enabled; for example three unread responses on the initial GET with the flag on make
            ' the responses tab override any stored tab.
            Dim vEsMostrarTabRespuestasPorReciente As Boolean = _
                Not IsPostBack _
                And pAux.ContadorDeRespuestasSinLeer > 0 _
                And cCom.Habilitado("CONFIG_AGENDA_VER_RESPUESTAS_POR_DEFECTO")
            If vEsMostrarTabRespuestasPorReciente Then
                vTabButtonEstado = CONSTabButtonRespuestas
                HiddenVistaProcMemoriaEstado.Value = CONSTabButtonRespuestas
            End If

            ' Empty state means the main tab of the mode: the form panel in process mode, the data
            ' panel otherwise, and the other mode's panel is always hidden; for example EsProceso
            ' False with an empty state shows the data panel and hides the form panel.
            If EsProceso Then
                If vTabButtonEstado = "" Then vTabButtonEstado = CONSTabButtonActividadProceso
                TDVistaProcForm.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonActividadProceso, "block", "none"), String)
                TDVistaProcDatos.Style("display") = "none"
            Else
                If vTabButtonEstado = "" Then vTabButtonEstado = CONSTabButtonActividadDatos
                TDVistaProcDatos.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonActividadDatos, "block", "none"), String)
                TDVistaProcForm.Style("display") = "none"
            End If

            ' Each remaining panel is shown only when the state equals its constant, so a stored
            ' value that matches no constant leaves every panel hidden.
            TDVistaProcResp.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonRespuestas, "block", "none"), String)
            TDVistaProcPart.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonActividadParticipantes, "block", "none"), String)
            TDVistaProcArch.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonActividadArch, "block", "none"), String)
            TDVistaProcSeg.Style("display") = CType(IIf(vTabButtonEstado = CONSTabButtonSeguimiento, "block", "none"), String)

            ' Runs after the panel styles are set; in the left menu layout it may fill
            ' INFO_DivDatosActividad_Visible, which the block below reads.
            CargarBotonesAdicionalesParaVisualizarYOcultarElementos()

            'Hay modos en los que un invitado que solo vea las respuesta, no visualizará la mayor parte de la cabecera
            If Agenda.VerCabeceraCompleta Then
                ' The display comes from the hidden field before it is defaulted to block below,
                ' so on a first render an empty value yields an empty display style and the block
                ' default only applies to later requests.
                WFProceso_DivDatosActividad.Style("display") = INFO_DivDatosActividad_Visible.Value
                If EsProceso Then
                    ' Clearing the placeholder before adding leaves the activity data div as its
                    ' only child, inside whichever panel the mode shows.
                    TDVistaProcForm_DatosActividad.Controls.Clear()
                    TDVistaProcForm_DatosActividad.Controls.Add(WFProceso_DivDatosActividad)
                Else
                    TDVistaProcDatos_DatosActividad.Controls.Clear()
                    TDVistaProcDatos_DatosActividad.Controls.Add(WFProceso_DivDatosActividad)
                End If
                If INFO_DivDatosActividad_Visible.Value = String.Empty Then INFO_DivDatosActividad_Visible.Value = "block"
            Else
                ' Without the full header the stored state is forced to none, so the data block
                ' stays hidden on later requests too.
                INFO_DivDatosActividad_Visible.Value = "none"
            End If

            ' Texts are resolved through GetWord with the keys written in Spanish and prefixed by
            ' ¬.
            WUCResponderActividad.TxtCabecera = cCom.GetWord("¬Responder")
            WUCResponderActividad.TxtAceptar = cCom.GetWord("¬Aceptar")
            WUCResponderActividad.TxtCancelar = cCom.GetWord("¬Cancelar")
            WUCResponderActividad.IcoCancelar = cAppIco.UrlIcoXNombre("campoform_cancel_desde_form.gif", cCom)
            WUCResponderActividad.CssBotones = " btn btn-default PWButton "

            txtDatosActiv_DuracionEstimada.InnerText = cCom.GetWord("¬Duración")
            txtDatosActiv_Estado.InnerText = cCom.GetWord("¬Estado")
            cUtilMisc.faux_set_tooltip(Me, txtDatosActiv_Estado, cCom.GetWord("¬Indicar la duracion real de la actividad"))

            ' The date label mentions the hour only when the header is configured to require
            ' hours.
            If CabeceraAgenda_Requiere_Indicar_Horas Then
                txtDatosActiv_Fecha.InnerText = cCom.GetWord("¬Fecha y hora")
            Else
                txtDatosActiv_Fecha.InnerText = cCom.GetWord("¬Fecha")
            End If

            txtDatosActiv_Proyecto.InnerText = cCom.GetWord("¬Proyecto")
            cUtilMisc.faux_set_tooltip(Me, txtDatosActiv_Proyecto, cCom.GetWord("¬Buscar proyecto por nombre de proyecto, cliente o código"))

            TxtListCliente.Attributes("placeholder") = cCom.GetWord("¬Buscar proyecto por nombre de proyecto, cliente o código")

            ' The session cleanup control is added only to pages opened in a new window and only
            ' when the config flag is enabled.
            If pAbiertoEnNuevaVentana AndAlso cCom.Habilitado("CONFIG_LIMPIAR_SESSION_CONTIMEOUT") Then
                Me.MyBody.Controls.Add(cLimpiarVariablesDeSesionEnDesuso.CreateControl(Me.pAux.vSesionName, cCom))
            End If

            btn_bifurcaciones.Attributes("title") = cCom.GetWord("¬Bifurcaciones")
            ' Rules are appended with &=, giving the bifurcation button its normal and hover
            ' background icons through CSS on its control ID.
            DynamicStyles.InnerHtml &= "#" & btn_bifurcaciones.ID & " { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_bifurcaciones.png", cCom) & "'); } "
            DynamicStyles.InnerHtml &= "#" & btn_bifurcaciones.ID & ":hover { background-image:url('" & cAppIco.UrlIcoXNombre("cabecera_boton_bifurcaciones_hover.png", cCom) & "'); } "
            DivCapaMensaje_ImgCerrar.Src = cAppIco.UrlIcoXNombre("mensaje_cerrar.gif", cCom)

            WFProceso_ImageButtonCabecera_Guardar.ImageUrl = cAppIco.UrlIcoXNombre("save.gif", cCom)
            WFProceso_ImageButtonCabecera_Cancelar.ImageUrl = cAppIco.UrlIcoXNombre("adduser.gif", cCom)


            ' Defined as global JavaScript functions so client script can get the resolved URLs of
            ' the up and down icons.
            Dim vScriptProcAux As String = "function f_proceso_get_icono_up() { return '" & cAppIco.UrlIcoXNombre("mini_up.gif", cCom) & "';} "
            Dim vScriptProcAuxA As String = "function f_proceso_get_icono_down() { return '" & cAppIco.UrlIcoXNombre("mini_Down.gif", cCom) & "';} "
            Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(vScriptProcAux))
            Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(vScriptProcAuxA))

        Catch ex As Exception

            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Visualizacion", Me, "MyBody")

        End Try


    End Sub

    ''' <summary>
    ''' Hides the activity data div and removes its child controls.
    ''' </summary>
    Protected Sub pPonerEnModoMultiusos()
        WFProceso_DivDatosActividad.Style("display") = "none"
        WFProceso_DivDatosActividad.Controls.Clear()

    End Sub

#Region "BOTONES 2014"

    ''' <summary>
    ''' Adds the icon that toggles the activity data block, but only when the full header is shown;
    ''' its placement depends on the menu position.
    ''' </summary>
    Public Sub CargarBotonesAdicionalesParaVisualizarYOcultarElementos()

        If Agenda.VerCabeceraCompleta Then

            Dim vImgIconoVisibilidadDatosActividad As New HtmlControls.HtmlImage
            vImgIconoVisibilidadDatosActividad.ID = "IconoVisibilidadDatosActividad"

            cUtilMisc.faux_set_tooltip(Me, vImgIconoVisibilidadDatosActividad, cCom.GetWord("¬Desplegar datos de actividad"), cUtilMisc.TooltipPosition.Bottom, "")

            If PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Left Then
                ' In the left layout an empty stored state becomes block when there is no agenda
                ' id (null or "0") and otherwise stays empty; for example pParamIdAgenda "0" gives
                ' "block", while "15" keeps it empty.
                If cUtilCadena.IsNull(INFO_DivDatosActividad_Visible.Value) Then
                    INFO_DivDatosActividad_Visible.Value = CType(IIf(cUtilCadena.IsNull(pParamIdAgenda) Or pParamIdAgenda = "0", "block", INFO_DivDatosActividad_Visible.Value), String)
                End If
                WFProceso_DivDatosActividad.Style("display") = INFO_DivDatosActividad_Visible.Value
                vImgIconoVisibilidadDatosActividad.Attributes("class") = " PWicono PWicono_app_float "
            Else
                ' In the toolbar layout the icon is given a click handler that calls
                ' VisibilidadDatosActividad and is added to the sections block.
                vImgIconoVisibilidadDatosActividad.Attributes("class") = " PWicono PWicono_app_toolbar "
                vImgIconoVisibilidadDatosActividad.Attributes("onclick") = "javascript:VisibilidadDatosActividad();"
                bloque_proceso_secciones.Controls.Add(vImgIconoVisibilidadDatosActividad)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Picks the button catalog (the phase's in process mode, the activity's otherwise) and builds
    ''' the section and control buttons from it; failures are logged and alerted and leave whatever
    ''' was built before them.
    ''' </summary>
    Public Sub CargarBotonesdinamicos2014()

        Try

            Dim vCatalogProcesoBotones As cCatalogProcesoBotones = Nothing

            If EsProceso Then
                vCatalogProcesoBotones = Proceso.CatalogFase.ProcesoBotones
            Else
                vCatalogProcesoBotones = Agenda.ProcesoBotones
            End If

            ' The sections are kept in pAux.SListBotones, looked up by eBotonSeccion, and each
            ' value is cast to a SortedList of button groups.
            pAux.SListBotones = vCatalogProcesoBotones.Get_SeccionesDeBotones()

            If pAux.SListBotones.Contains(cCatalogProcesoBoton.eBotonSeccion.Seccion) Then
                CargarBotonesDinamicos2014_Secciones(CType(pAux.SListBotones(cCatalogProcesoBoton.eBotonSeccion.Seccion), SortedList))
            End If

            If pAux.SListBotones.Contains(cCatalogProcesoBoton.eBotonSeccion.Control) Then
                CargarBotonesDinamicos2014_Controles(CType(pAux.SListBotones(cCatalogProcesoBoton.eBotonSeccion.Control), SortedList))
            End If

            If EsProceso Then
                ' el formulario podría tener visibilidad, en cambio el proceso no tendría sentido
                CargarFormulariosConsulta(Me.Proceso.CatalogFase)
            End If

            ' The form control gets ButtonCancelar_Click as the delegate it calls to close the
            ' window.
            If pControlFormulario IsNot Nothing Then
                pControlFormulario.DelegadoParaCerrarVentana = AddressOf ButtonCancelar_Click
            End If
            ' The toolbar is rebuilt from the catalog on each call, so its view state is not kept.
            DivToolBar.EnableViewState = False
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarBotonesdinamicos2014", Me, "MyBody")
        End Try

    End Sub

    ''' <summary>
    ''' Clears the section menu for the current layout and builds the predefined section tabs in
    ''' ascending key order; custom buttons and types not listed below are skipped.
    ''' </summary>
    Public Sub CargarBotonesDinamicos2014_Secciones(ByVal SeccionSecciones As System.Collections.SortedList)
        Dim vCabControl As Control = Nothing

        If PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Left Then
            vCabControl = menu_proceso_secciones_left
            menu_proceso_secciones_left.Controls.Clear()

        Else
            vCabControl = menu_proceso_secciones
            menu_proceso_secciones.Controls.Clear()
            ' In the top layout of process mode the bifurcation button is put back first, since
            ' clearing the menu removed it.
            If EsProceso Then
                menu_proceso_secciones.Controls.Add(btn_bifurcaciones)
            End If
        End If

        Dim kkfor As Integer
        Dim vBotonItem As cCatalogProcesoBoton
        ' The loop variable is an Integer, so the list keys must convert to Integer; each value is
        ' iterated as a group of cCatalogProcesoBoton.
        For Each kkfor In SeccionSecciones.Keys
            For Each vBotonItem In SeccionSecciones(kkfor)
                If vBotonItem.EsbotonPredefinido Then
                    Select Case vBotonItem.IdTipo
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Proceso
                            ConstruirSeccionProceso(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Datos
                            ConstruirSeccionDatos(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Fases
                            ConstruirSeccionFases(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Participantes
                            ConstruirSeccionParticipantes(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Archivos
                            ConstruirSeccionArchivos(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Seguimiento
                            ConstruirSeccionSeguimiento(vBotonItem, vCabControl)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Seccion_Respuestas
                            ConstruirSeccionRespuestas(vBotonItem, vCabControl)
                    End Select
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Builds the assume, delegate and add-delegate bifurcation buttons and the custom bifurcation
    ''' buttons; a Nothing list exits at once.
    ''' </summary>
    Public Sub CargarBotonesDinamicos2014_Acciones_EnBifurcaciones(ByVal SeccionAcciones As System.Collections.SortedList)
        '12/07/2013
        '   Cargaremos nuevo juego de botones tras la carga de los botones dinamicos (los dinamicos personalizados)
        '   - Controlaremos si esta lleno el contenedor de botones para diferenciar los botones de fases 
        '     de las bifurcaciones directas (asumir y delegar) o las respuestas

        Try

            If SeccionAcciones Is Nothing Then Exit Sub

            Dim vCabControl As HtmlControls.HtmlGenericControl

            vCabControl = Nothing

            ' Only the left layout clears its container; in the top layout buttons are appended to
            ' whatever menu_proceso_bifurcaciones already holds.
            If PosicionMenu = cSysConfiguracionWeb.PosicionSecciones.ePosicionSecciones.Left Then
                vCabControl = pContenedorAsumirDelegarLateral
                pContenedorAsumirDelegarLateral.Controls.Clear()
            Else
                vCabControl = menu_proceso_bifurcaciones
            End If

            Dim kkfor As Integer
            Dim vBotonItem As cCatalogProcesoBoton
            For Each kkfor In SeccionAcciones.Keys
                For Each vBotonItem In SeccionAcciones(kkfor)
                    If vBotonItem.EsbotonPredefinido Then
                        Select Case vBotonItem.IdTipo
                            Case cCatalogProcesoBoton.eBotonPredefinido.BifAsumir
                                ConstruirBotonBifurcacionAsumir(vBotonItem)
                            Case cCatalogProcesoBoton.eBotonPredefinido.BifDelegar
                                ConstruirBotonBifurcacionDelegar(vBotonItem)
                            Case cCatalogProcesoBoton.eBotonPredefinido.Btn_aniadir_delegado
                                ConstruirBotonBifurcacionAniadirDelegado(vBotonItem)
                        End Select
                    Else

                        ' Custom buttons get a hidden postback Button whose ID comes from the
                        ' type, for example IdTipo 7 gives "bifctrlcustom7", so two entries of the
                        ' same type share one ID.
                        Dim vControlHidden As New Button
                        vControlHidden.ID = "bifctrlcustom" & CInt(vBotonItem.IdTipo)
                        Dim vBotonVisible As HtmlControls.HtmlGenericControl = ConstruirBotonBifurcacionBase(vBotonItem, vControlHidden)

                        If Not vBotonVisible Is Nothing Then

                            ' Registration happens only when the base builder returned a visible
                            ' element, and the Contains check keeps one entry per hidden ID.
                            If Not pDynamicTabButtons.Contains(vControlHidden.ID) Then
                                pDynamicTabButtons.Add(vBotonItem, vControlHidden.ID, Nothing, Nothing)
                            End If

                            ' Placement follows Bifurcaciones_Left rather than PosicionMenu, and
                            ' the flag for visible bifurcation controls is set only in the top
                            ' layout.
                            If Bifurcaciones_Left Then

                                pContenedorAsumirDelegarLateral.Controls.Add(vBotonVisible)

                            Else

                                menu_proceso_bifurcaciones.Controls.Add(vBotonVisible)

                                If Bifurcaciones_Top Then
                                    p_Hay_Controles_Visibles_En_La_Barra_De_Bifurcaciones = True
                                End If

                            End If

                        End If

                    End If
                Next
            Next

            ' The lateral container is hidden when nothing was added, whatever the layout.
            If pContenedorAsumirDelegarLateral.Controls.Count <= 0 Then
                pContenedorAsumirDelegarLateral.Style("display") = "none"
            End If


        Catch ex As Exception

            ' Exceptions here are logged and alerted. Buttons added before the failure stay on the
            ' page.
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CargarBotonesDinamicos2014_Acciones_EnBifurcaciones", Me, Me.MyBody.ID)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the action buttons: predefined types go to their builders and custom types go through
    ''' ConstruirBotonBaseXSeccion, which chooses their container by section.
    ''' </summary>
    Public Sub CargarBotonesDinamicos2014_Controles(ByVal SeccionControles As System.Collections.SortedList)

        ' The four lateral containers are cleared only when actions go on the left; otherwise they
        ' keep what they held before this call.
        If Acciones_Left Then
            pContenedorAccionesProcesoLateral.Controls.Clear()
            pContenedorAccionesRespuestaLateral.Controls.Clear()
            pContenedorAccionesParticipantesLateral.Controls.Clear()
            pContenedorAccionesDocumentoLateral.Controls.Clear()
        End If

        'Si hay elemetos arriba se debera cargar aqui
        Dim kkfor As Integer
        Dim vBotonItem As cCatalogProcesoBoton
        Dim vCabControl As HtmlControls.HtmlGenericControl

        For Each kkfor In SeccionControles.Keys
            For Each vBotonItem In SeccionControles(kkfor)
                vCabControl = Nothing
                If vBotonItem.EsbotonPredefinido Then
                    Select Case vBotonItem.IdTipo
                        Case cCatalogProcesoBoton.eBotonPredefinido.openNewWin '20
                            ConstruirBotonAbrirEnNuevaVentana(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.aceptar_form '1
                            ConstruirBotonAceptar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.grabar_form
                            ConstruirBotonGuardar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.refrescar_form
                            ConstruirBotonRefrescar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.eliminar_form
                            ConstruirBotonEliminar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.cancelar_form
                            ConstruirBotonCancelar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.imprimir_form
                            ConstruirBotonImprimir(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Responder
                            ConstruirBotonResponder(vBotonItem, cCatalogProcesoBoton.eBotonPredefinido.Responder)
                        Case cCatalogProcesoBoton.eBotonPredefinido.ResponderAlCreador
                            ConstruirBotonResponder(vBotonItem, cCatalogProcesoBoton.eBotonPredefinido.ResponderAlCreador)
                        Case cCatalogProcesoBoton.eBotonPredefinido.ResponderATodos
                            ConstruirBotonResponder(vBotonItem, cCatalogProcesoBoton.eBotonPredefinido.ResponderATodos)
                        Case cCatalogProcesoBoton.eBotonPredefinido.anterior
                            ConstruirBotonAnterior(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.siguiente
                            ConstruirBotonSiguiente(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Add_Siguiente_Paso
                            ConstruirBotonAniadirSiguiente(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.BifAsumir
                            ConstruirBotonAsumir(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.BifDelegar
                            ConstruirBotonDelegar(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Btn_aniadir_delegado
                            ConstruirBotonAniadirDelegado(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.AniadirParticipante
                            ConstruirBotonAniadirParticipante(vBotonItem, cCatalogProcesoBoton.eBotonPredefinido.AniadirParticipante)
                        Case cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante
                            ConstruirBotonAniadirParticipante(vBotonItem, cCatalogProcesoBoton.eBotonPredefinido.NotificarParticipante)
                        Case cCatalogProcesoBoton.eBotonPredefinido.marca_posit
                            ConstruirBotonMarca(vBotonItem)
                        Case cCatalogProcesoBoton.eBotonPredefinido.Add_Document_Res
                            ConstruirBotonAniadirDocumento(vBotonItem)
                    End Select
                Else
                    ' Creamos los contenedores para montar el boton dinamicamente
                    Dim vControlHidden As New Button

                    ' Custom buttons pair a visible span with a hidden Button whose ID is
                    ' "cabctrlcustom" plus the type number, and they are built without icons.
                    Dim vControlVisible As New HtmlControls.HtmlGenericControl("span")

                    ConstruirBotonBaseXSeccion(vBotonItem, vControlVisible, vControlHidden, "cabctrlcustom" & CInt(vBotonItem.IdTipo), String.Empty, String.Empty)
                End If
            Next
        Next

        ' Any lateral container left empty is hidden, so a section without actions shows no empty
        ' box.
        If pContenedorAccionesProcesoLateral.Controls.Count <= 0 Then
            pContenedorAccionesProcesoLateral.Style("display") = "none"
        End If

        If pContenedorAccionesRespuestaLateral.Controls.Count <= 0 Then
            pContenedorAccionesRespuestaLateral.Style("display") = "none"
        End If

        If pContenedorAccionesParticipantesLateral.Controls.Count <= 0 Then
            pContenedorAccionesParticipantesLateral.Style("display") = "none"
        End If

        If pContenedorAccionesDocumentoLateral.Controls.Count <= 0 Then
            pContenedorAccionesDocumentoLateral.Style("display") = "none"
        End If

    End Sub

    ''' <summary>
    ''' The section is taken from the button, with Workflow as the default. Buttons without a
    ''' section go through ConstruirBotonBase. All others are built for the side panel and placed in
    ''' the container for their section; any other section goes to the process container.
    ''' </summary>
    Protected Function ConstruirBotonBaseXSeccion(ByVal B As cCatalogProcesoBoton, _
                         ByRef aBotonVisible As HtmlControls.HtmlGenericControl, _
                         ByRef aBotonHidden As Button, _
                         ByVal IdParaBoton As String, _
                         Optional ByVal NombreIcono As String = "", _
                         Optional ByVal NombreIconoHover As String = "") As Boolean

        ' Returns True only on the Workflow path when the button is built. The side-panel path
        ' returns False even after it adds the button.
        Dim vSeccion As cCatalogProcesoBoton.eBotonSeccion = Me.Acciones_Donde_XXX_TePongo(B, cCatalogProcesoBoton.eBotonSeccion.Workflow)
        ' Element returned by the side-panel builder; Nothing means the button was not built and
        ' nothing is registered or placed.
        Dim vBotonAdicionalVisible As HtmlControls.HtmlGenericControl

        Select Case vSeccion
            Case cCatalogProcesoBoton.eBotonSeccion.Workflow
                ' On the Workflow path the button is registered only when ConstruirBotonBase
                ' reports success; otherwise control falls through to the final False.
                If ConstruirBotonBase(B, aBotonVisible, aBotonHidden, IdParaBoton, NombreIcono, NombreIconoHover) Then
                    ' Entries sharing a hidden ID, such as two custom buttons of the same type,
                    ' are registered only once.
                    If Not pDynamicTabButtons.Contains(aBotonHidden.ID) Then
                        pDynamicTabButtons.Add(B, aBotonHidden.ID, Nothing, Nothing)
                    End If
                    Return True
                End If
            Case Else
                vBotonAdicionalVisible = ConstruirBotonBase_Lateral(B, aBotonVisible, aBotonHidden, IdParaBoton)
                If vBotonAdicionalVisible Is Nothing Then
                    Return False
                Else
                    If Not pDynamicTabButtons.Contains(aBotonHidden.ID) Then
                        pDynamicTabButtons.Add(B, aBotonHidden.ID, Nothing, Nothing)
                    End If
                    ' The section picks the lateral container; for example Respuestas goes to the
                    ' responses container, and any section not listed goes to the process
                    ' container.
                    Select Case vSeccion
                        Case cCatalogProcesoBoton.eBotonSeccion.Participantes
                            pContenedorAccionesParticipantesLateral.Controls.Add(vBotonAdicionalVisible)
                        Case cCatalogProcesoBoton.eBotonSeccion.Respuestas
                            pContenedorAccionesRespuestaLateral.Controls.Add(vBotonAdicionalVisible)
                        Case cCatalogProcesoBoton.eBotonSeccion.Documentos
                            pContenedorAccionesDocumentoLateral.Controls.Add(vBotonAdicionalVisible)
                        Case Else
                            pContenedorAccionesProcesoLateral.Controls.Add(vBotonAdicionalVisible)
                    End Select
                End If
        End Select

        Return False

    End Function

#End Region

End Class
