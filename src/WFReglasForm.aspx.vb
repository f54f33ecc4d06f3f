' Renders the rule-engine rules as an HTML table and handles deleting a rule, unlinking it from a
' phase answer, and changing its order. Page_Load checks the feature flags. CargarReglas then
' writes the header row, loads the rules into pAux.pListaReglas and fills TBodyReglas either flat
' (CargarReglasSimple) or grouped by process and phase (CargarReglasXBifurcacion), both through
' ReglaRow. The rows, ImageButtons and order inputs are created dynamically during Load on every
' request, so a postback must rebuild them with the same IDs for the click handlers to fire and
' for the posted order value to be found. Each handler parses the rule ID back out of a control ID
' and calls the rule's own operation. It then removes the matching row, or clears the body and
' rebuilds the whole table.
Option Strict Off
Option Explicit On 

Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports _Apunte
Imports _Comunes

Partial Public Class WFReglasForm
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Per-request holder for the state this page shares. It carries pb_Com, which Page_Load sets
    ''' and MiCom reads, and the rule collection that CargarReglas fills. That collection is looked
    ''' up by rule ID in the grouped view and in every click handler.
    ''' </summary>
    Protected pAux As cWFReglasFormAux_ = New cWFReglasFormAux_

    '────────────────────────────────
    ' PREFERENCIAS DEL USUARIO
    '────────────────────────────────

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing

    ''' <summary>
    ''' Runs on every request, postbacks included, so the table and its dynamic buttons exist again
    ''' before their Click events are raised. The common-area object must be prepared first, because
    ''' the permission checks and every translated label come from it.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        MyBody.Attributes.Remove("onload")

        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/Paginas/JSReglasForm.js", True, False, False, 0, True)

        ' There are two gates: the rule-engine feature must be enabled, and editing must be
        ' enabled unless the user is superadministrator. Failing either one empties form1 so
        ' nothing of the page renders, then redirects with a translated message. In that case the
        ' table is never built.
        If Not MiCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS") Then
            form1.Controls.Clear()
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado"), Response, Session, "WFReglaEdicionForm.aspx", True, 0, False)
        ElseIf Not MiCom.SUPERADMINISTRADOR AndAlso Not MiCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_EDICION") Then
            form1.Controls.Clear()
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado"), Response, Session, "WFReglaEdicionForm.aspx", True, 0, False)
        Else
            CargarCabeceraInfo()
            CargarReglas()
        End If

    End Sub

    Protected ReadOnly Property MiCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    Protected Sub CargarCabeceraInfo()
        ' The translated title is used for both the browser title and the visible heading, so the
        ' two always match.
        Me.Header.Title = MiCom.GetWord("¬Definicion de reglas")
        WFReglasForm_Cabecera.InnerText = Header.Title
    End Sub

    ''' <summary>
    ''' Rebuilds the header row, reloads the rules and fills the body. The click handlers also call
    ''' it to rebuild after clearing TBodyReglas. The header cells are cleared here so repeated
    ''' calls don't duplicate columns. Exceptions are logged and alerted instead of breaking the
    ''' page.
    ''' </summary>
    Protected Sub CargarReglas()

        Try
            WFReglasForm_ThReglas.Attributes("class") = " PWTableHeader "

            ' These ten header cells must stay in step with the ten cells ReglaRow adds per rule:
            ' action button, state, rule ID (blank header), order input, name, type, result,
            ' verdict, execution moment and data source. The group rows also take their ColSpan
            ' from this count.
            WFReglasForm_ThReglas.Cells.Clear()
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Estado"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(String.Empty, String.Empty, " PWTableCellHeader ", "th"))

            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Orden"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Nombre"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Tipo"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Resultado"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Dictamen"), String.Empty, " PWTableCellHeader ", "th"))

            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Tipo de ejecución"), String.Empty, " PWTableCellHeader ", "th"))
            WFReglasForm_ThReglas.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Origen de datos"), String.Empty, " PWTableCellHeader ", "th"))

            '=================================================================================
            pAux.pListaReglas = cReglasMotor.CargarReglas(MiCom)

            ' The grouped view has its own feature flag; without it, rules are listed one row each
            ' in collection order.
            If MiCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_VISTABIFURCACION") Then
                CargarReglasXBifurcacion()
            Else
                CargarReglasSimple()
            End If

            Button_NuevaReglaSpan.Attributes("title") = MiCom.GetWord("¬Añadir")
            Button_NuevaReglaTxt.InnerText = MiCom.GetWord("¬Añadir nueva regla")
            Button_NuevaReglaSpan.Attributes("class") = " btn btn-default PWButton "

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, "CargarReglas", Me, MyBody.ID)
        End Try

    End Sub

    ''' <summary>
    ''' Flat view with one row per rule. Because Nothing is passed as the grouping entry, ReglaRow
    ''' never offers the unlink button here, only delete for rules not in use.
    ''' </summary>
    Protected Sub CargarReglasSimple()

        Try
            'Renovar el estado de la tabla de Reglas
            Dim bTonoDePar As Boolean = False
            Dim i As Integer = 0

            For Each lRg As cRegla In pAux.pListaReglas
                i = i + 1
                Dim TR_Regla As New HtmlTableRow

                ' Row IDs are TRRGL_ plus the rule ID, and a row whose ID already exists is
                ' skipped, so a rule is never shown twice. The counter i has already advanced for
                ' a skipped rule, and it feeds the order input ID.
                Dim lTRId As String = "TRRGL_" & lRg.ID
                If Not Me.TBodyReglas.FindControl(lTRId) Is Nothing Then
                    Continue For
                End If
                ' Alternates the stripe class: the first row gets PWTableRow1, the second
                ' PWTableRow2, and so on.
                bTonoDePar = Not bTonoDePar
                TR_Regla.ID = lTRId
                Me.ReglaRow(Nothing, lRg, TR_Regla, bTonoDePar, i)

            Next

        Catch ex As Exception
            MiCom.TrataError(ex.Message, "CargarReglasXBifurcacion")
        End Try

    End Sub

    ''' <summary>
    ''' Grouped view. Walks the grouping list built from the loaded rules and writes a process
    ''' header row when the process ID changes, then a phase header row when the answer ID changes,
    ''' then the rule row. Because the row ID includes the group's IDFase, the same rule can get a
    ''' row under several groups.
    ''' </summary>
    Protected Sub CargarReglasXBifurcacion()

        Try
            'Renovar el estado de la tabla de Reglas

            Dim lListaOrdenada As ArrayList = cReglasMotor.CargarAgrupacionReglas(MiCom, pAux.pListaReglas)

            Dim bTonoDePar As Boolean = False
            Dim lIDProceso As String = String.Empty
            Dim lIDFase As String = String.Empty
            Dim i As Integer = 0

            For Each lRg_AG As cReglasMotor.cReglaParaAgrupacion In lListaOrdenada
                Dim lRg As cRegla = Nothing
                ' Grouping entries whose rule is not in the loaded collection are skipped, with no
                ' row and no header.
                If pAux.pListaReglas.Contains(lRg_AG.IdRegla) Then
                    lRg = CType(pAux.pListaReglas(lRg_AG.IdRegla), cRegla)
                Else
                    Continue For
                End If

                i = i + 1
                Dim TR_Regla As New HtmlTableRow

                ' The row ID is TRRGL_, the IDFase, an underscore and the rule ID; for example,
                ' fase 5 and rule 12 give TRRGL_5_12. A duplicate in the same IDFase is skipped
                ' before any header row is written, so it never produces an empty group header.
                Dim lTRId As String = "TRRGL_" & lRg_AG.IDFase & "_" & lRg.ID
                If Not Me.TBodyReglas.FindControl(lTRId) Is Nothing Then
                    Continue For
                End If
                Dim bMostrarCabeceraProceso As Boolean = False
                ' Headers are written when consecutive entries differ, so each run of entries with
                ' the same process shares one header, and a process that reappears later gets
                ' another. The label comes from the rule's CatalogProcesoNB, and the stripes
                ' restart with each group.
                If lIDProceso <> lRg_AG.IDProceso Then
                    Dim trProceso As New HtmlTableRow

                    trProceso.Attributes("class") = " PWTableRowAgrupado "
                    Dim td0 As HtmlTableCell = cUtilMisc.NewHtmlCell(MiCom.GetWord("¬Proceso") & ": " & MiCom.GetWord(lRg.CatalogProcesoNB), "", " PWTableCell ", "td")
                    ' Spanning the header row's cell count makes the group row cross all ten
                    ' columns.
                    td0.ColSpan = WFReglasForm_ThReglas.Controls.Count
                    td0.Attributes("class") = " PWTableCellAgrupada  PWTableCellAgrupada1"
                    trProceso.Cells.Add(td0)

                    Me.TBodyReglas.Controls.Add(trProceso)

                    lIDProceso = lRg_AG.IDProceso
                    bTonoDePar = False
                    bMostrarCabeceraProceso = True
                End If

                ' A phase header is written when the answer ID changes or right after a new
                ' process header, so each process starts its own phase groups. Entries with a null
                ' answer ID get no phase header and display under the previous one.
                If (lIDFase <> lRg_AG.IDRespuesta Or bMostrarCabeceraProceso) And cUtilCadena.IsNull(lRg_AG.IDRespuesta) = False Then
                    Dim trFase As New HtmlTableRow
                    trFase.Attributes("class") = " PWTableRowAgrupado "

                    ' The label is the translated phase name, plus ': ' and the translated branch
                    ' name when there is one. If the result is empty, the translated 'Sin
                    ' Aplicaciones' text is shown instead.
                    Dim strFase As String = MiCom.GetWord(lRg_AG.FaseNB) & IIf(String.IsNullOrEmpty(lRg_AG.BifurcacionNB), "", ": " & MiCom.GetWord(lRg_AG.BifurcacionNB))
                    Dim td0 As HtmlTableCell = cUtilMisc.NewHtmlCell(IIf(String.IsNullOrEmpty(strFase), MiCom.GetWord("¬Sin Aplicaciones"), strFase), "", " PWTableCell ", "td")
                    td0.ColSpan = WFReglasForm_ThReglas.Controls.Count
                    td0.Attributes("class") = " PWTableCellAgrupada  PWTableCellAgrupada2"
                    td0.Style("padding-left") = "30px"
                    trFase.Cells.Add(td0)

                    Me.TBodyReglas.Controls.Add(trFase)

                    lIDFase = lRg_AG.IDRespuesta
                    bTonoDePar = False
                End If

                bTonoDePar = Not bTonoDePar
                TR_Regla.ID = lTRId
                Me.ReglaRow(lRg_AG, lRg, TR_Regla, bTonoDePar, i)

            Next

        Catch ex As Exception
            MiCom.TrataError(ex.Message, "CargarReglasXBifurcacion")
        End Try

    End Sub

    ''' <summary>
    ''' Appends TR to the body, then fills it with the ten cells that match the header. RgAG_ is
    ''' Nothing in the flat view, Par selects the stripe class, and Cont keeps the order input's ID
    ''' unique when one rule has several rows.
    ''' </summary>
    Protected Sub ReglaRow(
        RgAG_ As cReglasMotor.cReglaParaAgrupacion,
        Rg As cRegla,
        TR As HtmlTableRow,
        Par As Boolean,
        Cont As Integer
        )

        ' Unlinking is offered only in the grouped view, for an entry with an answer ID. It takes
        ' precedence over delete, so such a row shows unlink whether or not the rule is in use.
        Dim lDesligable As Boolean = Not RgAG_ Is Nothing AndAlso String.IsNullOrEmpty(RgAG_.IDRespuesta) = False

        Me.TBodyReglas.Controls.Add(TR)

        ' Clicking anywhere on the row opens the editor for this rule; the order cell stops this
        ' event so editing the order doesn't navigate away.
        TR.Attributes("onclick") = "javascript:location.href='./WFReglaEdicionForm.aspx?id=" & Rg.ID & "';"
        TR.Style("cursor") = "pointer"
        TR.Attributes("class") = IIf(Par, " PWTableRow PWTableRow1 ", " PWTableRow PWTableRow2 ")

        '────────────────────────────────
        ' TRASH
        '  
        Dim TD_Trash As HtmlTableCell = cUtilMisc.NewHtmlCell(String.Empty, "", " PWTableCell ", "td")
        TD_Trash.InnerHtml = String.Empty
        TD_Trash.Style("cursor") = "default"
        TR.Cells.Add(TD_Trash)
        If lDesligable Then
            Dim ContenedorBotonDesligar As New HtmlGenericControl("span")
            Dim ImageButtonDesligar As New ImageButton
            ContenedorBotonDesligar.Controls.Add(ImageButtonDesligar)

            ContenedorBotonDesligar.Style("width") = "30px"
            ContenedorBotonDesligar.Style("min-width") = "30px"

            ContenedorBotonDesligar.Attributes("class") = " btn btn-default PWButton "

            ImageButtonDesligar.Style("cursor") = "pointer"
            ' The ID packs answer and rule as RGLDl_<answer>_<rule>. ImageButtonDesligar_Click
            ' splits it on underscores, so it only round-trips when neither ID contains one. If
            ' the client confirm returns false, the postback is cancelled.
            ImageButtonDesligar.ID = "RGLDl_" & RgAG_.IDRespuesta & "_" & Rg.ID
            ImageButtonDesligar.ToolTip = MiCom.GetWord("¬Desligar Regla")
            ImageButtonDesligar.ImageUrl = cAppIco.UrlIcoXNombre("regla_desligar_tabla.gif", MiCom)
            ImageButtonDesligar.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Se va desligar la ejecución de la regla de la fase ") & " " & MiCom.GetWord(RgAG_.FaseNB) & " " & _
                MiCom.GetWord("¬Esta operación no podrá deshacerse"), "'") & ")"
            ' The handler is attached on every rebuild. Since the row is recreated in Page_Load
            ' with the same ID, the click posted back is routed here.
            AddHandler ImageButtonDesligar.Click, AddressOf ImageButtonDesligar_Click

            TD_Trash.Controls.Add(ContenedorBotonDesligar)
            ' The cell width is the configured button width plus 10, which is 30px with the
            ' default of 20.
            TD_Trash.Style("width") = (Ancho_Boton + 10).ToString & "px"
            TD_Trash.Style("max-width") = (Ancho_Boton + 10).ToString & "px"
            TD_Trash.Style("horizontal-align") = "center"
            TD_Trash.Style("vertical-align") = "top"
            TD_Trash.Style("padding-top") = "4px"
            TD_Trash.Attributes("title") = MiCom.GetWord("¬Desligar Regla")
        ElseIf Rg.EnUso = False Then
            Dim ContenedorBotonEliminar As New HtmlGenericControl("span")
            Dim ImageButtonEliminar As New ImageButton
            ContenedorBotonEliminar.Controls.Add(ImageButtonEliminar)

            ContenedorBotonEliminar.Style("width") = "30px"
            ContenedorBotonEliminar.Style("min-width") = "30px"

            ContenedorBotonEliminar.Attributes("class") = " btn btn-default PWButton "

            ImageButtonEliminar.Style("cursor") = "pointer"
            ' The ID is RGLDl_ plus the rule ID; ImageButtonEliminar_Click removes the prefix to
            ' recover the collection key.
            ImageButtonEliminar.ID = "RGLDl_" & Rg.ID
            ImageButtonEliminar.ToolTip = MiCom.GetWord("¬Eliminar regla")
            ImageButtonEliminar.ImageUrl = cAppIco.UrlIcoXNombre("regla_delete_tabla.gif", MiCom)
            ImageButtonEliminar.OnClientClick = "return confirm(" & cUtilCadena.Str2JavascriptParametro(MiCom.GetWord("¬Se va borrar la regla.") & " " & _
                MiCom.GetWord("¬Esta operación no podrá deshacerse"), "'") & ")"
            AddHandler ImageButtonEliminar.Click, AddressOf ImageButtonEliminar_Click

            TD_Trash.Controls.Add(ContenedorBotonEliminar)
            TD_Trash.Style("width") = (Ancho_Boton + 10).ToString & "px"
            TD_Trash.Style("max-width") = (Ancho_Boton + 10).ToString & "px"
            TD_Trash.Style("horizontal-align") = "center"
            TD_Trash.Style("vertical-align") = "top"
            TD_Trash.Style("padding-top") = "4px"
            TD_Trash.Attributes("title") = MiCom.GetWord("¬Eliminar regla")
        End If

        '────────────────────────────────
        ' ESTADO DE LA REGLA
        '  
        TD_Trash = cUtilMisc.NewHtmlCell(String.Empty, "", " PWTableCell ", "td")
        Dim image As New HtmlImage
        TD_Trash.Style("width") = "30px"
        TD_Trash.Style("min-width") = "30px"
        TD_Trash.Style("max-width") = "30px"
        ' The enabled state picks both the icon and the translated tooltip.
        image.Src = cAppIco.UrlIcoXNombre(IIf(Rg.Estado, "regla_habilitada.gif", "regla_deshabilitada.gif"), MiCom)
        image.Attributes("title") = MiCom.GetWord(IIf(Rg.Estado, "¬Activo", "¬Inactivo"))
        TD_Trash.Attributes("title") = MiCom.GetWord(IIf(Rg.Estado, "¬Activo", "¬Inactivo"))
        image.Attributes("class") = " PWicono PWicono_app_celda_tabla "
        image.Style("cursor") = "default"

        TD_Trash.Controls.Add(image)
        ' Sets the width to the button width plus 2, 22px by default, overriding the 30px width
        ' and max-width set above; min-width stays 30px.
        TD_Trash.Style("width") = (Ancho_Boton + 2).ToString & "px"
        TD_Trash.Style("max-width") = (Ancho_Boton + 2).ToString & "px"
        TD_Trash.Style("horizontal-align") = "center"
        TD_Trash.Style("vertical-align") = "top"
        TD_Trash.Style("padding-top") = "4px"
        TR.Cells.Add(TD_Trash)

        '────────────────────────────────
        ' ORDEN
        '  
        TD_Trash = cUtilMisc.NewHtmlCell(String.Empty, "", " PWTableCell ", "td")

        TD_Trash.Style("width") = "30px"
        TD_Trash.Style("min-width") = "30px"
        TD_Trash.Style("max-width") = "30px"
        ' Shows the rule ID under the blank header column; the order value itself is in the next
        ' cell's input.
        TD_Trash.InnerText = Rg.ID
        TR.Cells.Add(TD_Trash)

        TD_Trash = New HtmlTableCell
        TD_Trash.Attributes("class") = " PWTableCell "
        ' Keeps clicks in the input from reaching the row's navigation handler.
        TD_Trash.Attributes("onclick") = "javascript:StopEvent(event);"

        Dim inputText As New HtmlInputText
        TD_Trash.Controls.Add(inputText)
        inputText.Style("width") = "40px"
        inputText.Style("max-width") = "40px"
        inputText.Value = Rg.Orden.ToString
        ' IDs look like IOrden3_12 for the third row showing rule 12. ButtonRenumerar_Click reads
        ' the part after the underscore as the rule ID and finds this input again by its full ID.
        inputText.ID = "IOrden" & Cont.ToString & "_" & Rg.ID
        ' On change, the input's ID is stored in the hidden field and the hidden button is
        ' clicked, which posts back to ButtonRenumerar_Click.
        inputText.Attributes("onchange") = "javascript:document.getElementById('HDRenumerar').value=this.id; document.getElementById('BTRenumerar').click(); "

        TR.Cells.Add(TD_Trash)

        '────────────────────────────────
        ' NOMBRE
        '  
        TR.Cells.Add(cUtilMisc.NewHtmlCell(Rg.Nombre, "", " PWTableCell ", "td"))

        '────────────────────────────────
        ' TIPO 
        '  
        TD_Trash = cUtilMisc.NewHtmlCell(String.Empty, "", " PWTableCell ", "td")
        image = New HtmlImage
        TD_Trash.Style("width") = "30px"
        TD_Trash.Style("min-width") = "30px"
        TD_Trash.Style("max-width") = "30px"

        ' Only the two assignment types get an icon. For any other type Src stays empty and the
        ' image is left out below, though the cell still gets a tooltip from the type name.
        Select Case Rg.TipoRegla
            Case cRegla.eTipoRegla.asignacionDirecta
                image.Src = cAppIco.UrlIcoXNombre("regla_asignacion.gif", MiCom)
            Case cRegla.eTipoRegla.asignacionIncremental
                image.Src = cAppIco.UrlIcoXNombre("regla_incremental.gif", MiCom)
        End Select
        image.Attributes("title") = MiCom.GetWord("¬" & Rg.TipoRegla.ToString)
        TD_Trash.Attributes("title") = MiCom.GetWord("¬" & Rg.TipoRegla.ToString)
        image.Attributes("class") = " PWicono PWicono_app_celda_tabla "
        image.Style("cursor") = "default"

        If Not cUtilCadena.IsNull(image.Src) Then
            TD_Trash.Controls.Add(image)
        End If

        TD_Trash.Style("width") = (Ancho_Boton + 2).ToString & "px"
        TD_Trash.Style("max-width") = (Ancho_Boton + 2).ToString & "px"
        TD_Trash.Style("horizontal-align") = "center"
        TD_Trash.Style("vertical-align") = "top"
        TD_Trash.Style("padding-top") = "4px"
        TR.Cells.Add(TD_Trash)

        '────────────────────────────────
        ' Name Objeto Resultado
        '  
        TR.Cells.Add(cUtilMisc.NewHtmlCell(Rg.ObjetoResultadoNB, "", " PWTableCell ", "td"))

        '────────────────────────────────
        ' Name Objeto dictamen
        '  
        TR.Cells.Add(cUtilMisc.NewHtmlCell(Rg.ObjetoDictamenNB, "", " PWTableCell ", "td"))

        '────────────────────────────────
        ' momento de ejecucion
        TR.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord(Rg.strMomentoEjecucionRegla()), "", " PWTableCell ", "td"))

        ' Shows the title with the type in brackets when a type exists; for example, title Ventas
        ' with type SQL gives 'Ventas (SQL)'. The combined text is then passed through
        ' translation.
        Dim lNombre As String = Rg.OrigenDeDatosTitulo
        If String.IsNullOrEmpty(Rg.OrigenDeDatosTipo) = False Then
            lNombre &= " (" & Rg.OrigenDeDatosTipo & ")"
        End If

        TR.Cells.Add(cUtilMisc.NewHtmlCell(MiCom.GetWord(lNombre), "", " PWTableCell ", "td"))

    End Sub

    ''' <summary>
    ''' Button width in pixels from configuration, with 20 passed as the fallback and also returned
    ''' when the common area is Nothing. CInt converts the Double value to an Integer.
    ''' </summary>
    ReadOnly Property Ancho_Boton() As Integer
        Get
            If MiCom Is Nothing Then
                Return 20
            Else
                Return CInt(MiCom.Get_ConfigValue2DoubleValue("CONFIG_SIZECONVERSION_ANCHOBOTON", 20))
            End If
        End Get
    End Property

    Protected Sub ImageButtonCopiar_Click(sender As Object, e As ImageClickEventArgs)
        Try
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, "ImageButtonCopiar_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after Page_Load has rebuilt the table and reloaded the rules, so the collection and
    ''' this sender exist again. A failed Delete is logged and alerted, but execution still
    ''' continues to the row removal or rebuild below.
    ''' </summary>
    Protected Sub ImageButtonEliminar_Click(sender As Object, e As ImageClickEventArgs)
        Try
            Dim lIDRegla As String = CType(sender, ImageButton).ID.Replace("RGLDl_", "")
            If pAux.pListaReglas Is Nothing Then
                Exit Sub
            End If

            Dim lRegla As cRegla = CType(pAux.pListaReglas(lIDRegla), cRegla)

            Dim lStrError As String = String.Empty
            If lRegla.Delete(lStrError) = False Then
                cUtilMisc.LogErrorYAlert(Me, lStrError, MiCom, "ImageButtonEliminar_Click", Me, MyBody.ID)
            End If

            ' This ID is only produced in the grouped view for a rule with an empty IDFase. If no
            ' row is found, the table is built again without the rule.
            Dim bro As Control = Me.TBodyReglas.FindControl("TRRGL__" & lIDRegla)
            If bro IsNot Nothing Then
                TBodyReglas.Controls.Remove(bro)
            Else
                ' The body is cleared first because CargarReglas skips rows whose IDs already
                ' exist; otherwise the old rows would stay as they were.
                TBodyReglas.Controls.Clear()
                CargarReglas()
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, "ImageButtonEliminar_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Splits RGLDl_&lt;answer&gt;_&lt;rule&gt; into three parts; for example, RGLDl_7_12 gives
    ''' answer 7 and rule 12. An ID with fewer parts does nothing. After Desligar, the handler looks
    ''' for row TRRGL_&lt;answer&gt;_&lt;rule&gt;. If no row has that ID, the body is cleared and
    ''' rebuilt.
    ''' </summary>
    Protected Sub ImageButtonDesligar_Click(sender As Object, e As ImageClickEventArgs)

        Try
            Dim lID As String = CType(sender, ImageButton).ID
            Dim lIDs As String() = lID.Split(New Char() {"_"c})
            If lIDs.Length < 3 Then
                Exit Sub
            End If

            Dim lIDRespuesta As String = lIDs(1)
            Dim lIDRegla As String = lIDs(2)
            If pAux.pListaReglas Is Nothing Then
                Exit Sub
            End If

            Dim lRegla As cRegla = CType(pAux.pListaReglas(lIDRegla), cRegla)

            Dim lStrError As String = String.Empty
            If lRegla.Desligar(lIDRespuesta, lStrError) = False Then
                cUtilMisc.LogErrorYAlert(Me, lStrError, MiCom, "ImageButtonDesligar_Click", Me, MyBody.ID)
            End If

            Dim bro As Control = Me.TBodyReglas.FindControl("TRRGL_" & lIDRespuesta & "_" & lIDRegla)
            If bro IsNot Nothing Then
                TBodyReglas.Controls.Remove(bro)
            Else
                TBodyReglas.Controls.Clear()
                CargarReglas()
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, "ImageButtonDesligar_Click", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Reads which input changed from HDRenumerar; for example, IOrden3_12 splits into IOrden3 and
    ''' 12, so rule 12 is renumbered. The input is then found by its full ID among the controls
    ''' rebuilt in Page_Load, and its Value holds the text that was posted.
    ''' </summary>
    Protected Sub ButtonRenumerar_Click(sender As Object, e As EventArgs) Handles BTRenumerar.Click
        Try
            Dim lID As String = HDRenumerar.Value
            Dim lIDs As String() = lID.Split(New Char() {"_"c})
            If lIDs.Length <= 1 Then
                Exit Sub
            End If

            Dim lIDRegla As String = lIDs(1)
            Dim lRegla As cRegla = CType(pAux.pListaReglas(lIDRegla), cRegla)
            If lRegla Is Nothing Then
                Exit Sub
            End If
            Dim lBid As HtmlControls.HtmlInputText = CType(Me.Page.FindControl(HDRenumerar.Value), HtmlControls.HtmlInputText)
            If lBid Is Nothing Then
                cUtilMisc.LogErrorYAlert(Me, "¬Se ha producido un error no determinado", MiCom, "ButtonRenumerar_Click", Me, MyBody.ID)
                Exit Sub
            End If

            Dim lValor As String = lBid.Value
            ' Non-numeric text puts the current order back into the box and changes nothing.
            ' Numeric text is converted with CInt, which rounds any fraction to an integer.
            If IsNumeric(lValor) = False Then
                lBid.Value = lRegla.Orden.ToString
                Exit Sub
            End If

            Dim lStrError As String = String.Empty
            ' On success, the whole table is rebuilt from freshly loaded rules so every row shows
            ' the stored order. On failure, the box gets the old order back and the error is
            ' alerted.
            If lRegla.Renumerar(CInt(lValor), lStrError) Then
                Me.TBodyReglas.Controls.Clear()
                CargarReglas()
            Else
                lBid.Value = lRegla.Orden.ToString
                cUtilMisc.LogErrorYAlert(Me, lStrError, MiCom, "ImageButtonDesligar_Click", Me, MyBody.ID)
            End If

        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, MiCom, "ButtonRenumerar_Click", Me, MyBody.ID)
        End Try

    End Sub

#Region "cWFReglasFormAux_"

    ''' <summary>
    ''' Serializable container for the page state: the inherited members, including the pb_Com used
    ''' above, plus the rule collection.
    ''' </summary>
    <Serializable()> _
    Protected Class cWFReglasFormAux_
        Inherits cAuxPage_
        Public pListaReglas As Collection = Nothing
    End Class
#End Region

End Class
