' Renders one or more agendas as read-only HTML for printing, for a quick preview, as a simple
' standalone page or as an e-mail body. Some of these agendas carry a process. Page_Load reads the
' presentation mode from the query string and loads each requested agenda, taking it from a
' session-cached WFProceso object when a single id is given and loading it by id otherwise. For
' each agenda it calls Agenda2Html, which builds one table and fills it section by section through
' the *2Html methods and the Aux* table helpers. Toolbar and reply actions are hidden server
' buttons, recreated on every load and clicked from client script; their handlers change the
' agenda, then clear and rebuild the content. Page fields hold the shared state: the current
' agenda aAgenda, the mode Modo, the Mail flag and the set of ids already rendered.
Option Strict Off
Option Explicit On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient

Imports _Comunes

Imports _Apunte
Imports System.Web.HttpContext
Imports System.Web
Imports System.Collections.Generic

''' <summary>
''' Página distinta a WFProceso, para mandar a imprimir, previsualizar, y poder hacer cosas rápidas sin tener que abrir el proceso.
''' Hay 3 modos
''' </summary>
''' <remarks></remarks>
Partial Public Class WFProcesoPrint
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Id de la agenda activa.
    ''' </summary>
    ''' <remarks></remarks>
    Protected pIdsDeAgenda() As String = Nothing

    ''' <summary>
    ''' Id's de las agendias impresas al HTML. Al añadir una agenda al codigo HTML, una vez, no se vuelve a añadir.
    ''' </summary>
    ''' <remarks></remarks>
    Protected pIdsDeAgendaImpresas As New Collection

    ''' <summary>
    ''' Objeto de acceso a las preferencias del usuario
    ''' </summary>
    ''' <remarks></remarks>
    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

    ''' <summary>
    ''' Returned by cUtilMisc.PrepararPagina_ at the start of Page_Load and used by almost every
    ''' method for visibility checks, configuration values and GetWord translation; Page_Unload
    ''' hands it to cUtilMisc.SalirDeLaPagina. Code that runs before that assignment, or after
    ''' PrepararPagina_ fails, sees Nothing.
    ''' </summary>
    Private cCom As _Apunte.cComunArea

    ''' <summary>
    ''' La Agenda a ver.
    ''' </summary>
    ''' <remarks></remarks>
    Private aAgenda As _Apunte.cAgenda = Nothing

    ''' <summary>
    ''' Modo en el que se esta presentando el Template, En el caso de que este activo el Template.
    ''' </summary>
    ''' <remarks>Todas las páginas son expanded al imprimir</remarks>
    Protected Modo As cAuxProceso.eModoPresentacionProceso = cAuxProceso.eModoPresentacionProceso.Impresion

    ''' <summary>
    ''' True only when the query string has print=2. The page stays in print mode, but CrearBotonera
    ''' routes the print button to a postback that opens the preview through a token
    ''' (MandarAImprimirConToken) instead of calling window.print, and Page_Load does not add the
    ''' automatic print script for it.
    ''' </summary>
    Protected VistaDesdePlanCliente As Boolean = False
    ''' <summary>
    ''' Determina si la Agenda se esta viendo en formato mail.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Mail As Boolean = False

    ''' <summary>
    ''' Determina si las secciones estaran o no visibles en html, o serán solo para imprimir.
    ''' </summary>
    ''' <remarks></remarks>
    Protected VerContactos As Boolean
    Protected VerFormulario As Boolean
    ''' <summary>
    ''' The section flags are filled in Page_Load from cCom.EsVisible; each *2Html method returns at
    ''' once when its flag is False, so a hidden section is left out of the HTML altogether rather
    ''' than rendered collapsed.
    ''' </summary>
    Protected VerFases As Boolean
    Protected VerRespuestas As Boolean
    Protected VerParticipantes As Boolean
    Protected VerArchivos As Boolean


    ''' <summary>
    ''' Respuestas2Html replaces this with a textarea that has the fixed ID WFProcesoPrintRespuesta
    ''' whenever the reply form is built, so on a postback the posted text is loaded into the new
    ''' instance before Btn_AceptarRespuesta_Click reads its InnerText.
    ''' </summary>
    Protected TBRespuesta As HtmlTextArea = New HtmlTextArea
    ''' <summary>
    ''' Respuestas
    ''' </summary>
    ''' <remarks></remarks>
    Protected TRespuestas As HtmlTable = New HtmlTable
    ''' <summary>
    ''' Reference date for unread replies: it starts as a fresh cALVAVEXFecha and ComprobarAcceso
    ''' replaces it with the current participant's FUltAcc; Respuestas2Html passes it to
    ''' GenerarPreviewWebMensajes. ComprobarAcceso must therefore run before Respuestas2Html, which
    ''' is the order Agenda2Html keeps.
    ''' </summary>
    Protected Fecha_AnteriorAcceso As cALVAVEXFecha = New cALVAVEXFecha

    ''' <summary>
    ''' Builds the whole page on every request, postbacks included, because the sections and the
    ''' hidden server buttons are created in code and must exist again for their click events to be
    ''' raised; handlers such as Marca, Visto or Btn_AceptarRespuesta_Click run after this method
    ''' and rebuild the content themselves.
    ''' </summary>
    Protected Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Mode choice: print=1 or print=2 gives Impresion, otherwise preview=1 gives
            ' PrimerVistazo, otherwise PaginaSimple. An absent parameter compares unequal to "1",
            ' so a request with only ?id=5 ends up in PaginaSimple.
            If Request.QueryString("print") = "1" Or Request.QueryString("print") = "2" Then
                Modo = cAuxProceso.eModoPresentacionProceso.Impresion
                'Si es 1, no es desde un boton de preview en plan cliente, luego puedo hacer window.close
                VistaDesdePlanCliente = (Request.QueryString("print") = "2")
            ElseIf Request.QueryString("preview") = "1" Then
                Modo = cAuxProceso.eModoPresentacionProceso.PrimerVistazo
            Else
                Modo = cAuxProceso.eModoPresentacionProceso.PaginaSimple
            End If

            ' mail=1 overrides whatever the print or preview parameters chose and forces
            ' Impresion, so e-mail output never gets the toolbar or the reply form; the Mail flag
            ' also switches every Aux helper to inline styles.
            Mail = (Request.QueryString("mail") = "1")
            If Mail Then Modo = cAuxProceso.eModoPresentacionProceso.Impresion

            If Mail Then
                MyBody.Attributes("style") = "line-height: 1.5; font-family:OpenSans, ""Helvetica Neue"", Helvetica, Arial, Verdana,sans-serif; font-size:13px; font-weight: 500; color:#333333; background:#fff; width:100%;"
            End If

            ' Must run before the visibility checks below and before any section is built, since
            ' all of them go through cCom; the script path passed here is loaded for the page.
            Me.cCom = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, False, "./JsLibs/Paginas/JSProcesoPrint.js", False, False, True, 0, Not Mail)
            '///Determinar las secciones visibles
            Me.VerContactos = cCom.EsVisible("AGENDA_CONTACTOS")
            Me.VerFormulario = True 'En realidad da igual
            Me.VerFases = cCom.EsVisible("AGENDA_PROCESO_FASES")
            Me.VerRespuestas = cCom.EsVisible("AGENDA_RESPUESTAS")
            Me.VerParticipantes = cCom.EsVisible("AGENDA_PARTICIPANTES")
            Me.VerArchivos = cCom.EsVisible("AGENDA_DOCUMENTOS")

            ' The id parameter may hold a comma-separated list; for example, id=5,7 yields two
            ' ids.
            Dim Id As String = IIf(Request.QueryString("id") Is Nothing, String.Empty, Request.QueryString("id")).trim
            pIdsDeAgenda = Id.Split(",".ToCharArray)

            ' More than one id always forces print mode, whatever the query string asked for:
            ' id=5,7&preview=1 renders both agendas one after the other in Impresion mode, with
            ' page breaks between them.
            If pIdsDeAgenda.Length > 1 Then Modo = cAuxProceso.eModoPresentacionProceso.Impresion

            ' In print mode or from the client plan, the overflow style is removed from the
            ' content container, so the content is not held in a scrolling box.
            If Me.Impresion Or Me.VistaDesdePlanCliente Then
                'Control Vertical
                Me.content.Style.Remove("overflow")
            End If

            Dim Id_ As String
            ' Each id is trimmed, so id=5, 7 also works. aAgenda is reset on each pass; after the
            ' loop it holds the last agenda loaded, and that agenda is the one marked as seen and
            ' passed to ProcesoPrint_AjustarDeInicio.
            For i As Integer = 0 To pIdsDeAgenda.Length - 1
                Id_ = pIdsDeAgenda(i).Trim
                aAgenda = Nothing

                ' The session cache is consulted only when there is a single id. The cached object
                ' is read late-bound through its pAgenda member under Option Strict Off, and an
                ' exception while reading it is swallowed, so the code falls through to loading by
                ' id below.
                If pIdsDeAgenda.Length = 1 Then
                    Dim OBJ As Object = Session("WFProceso" & Id_)  'No uso aqui el ThisSession porque estoy recogiendo agendas de otro sistema.

                    'La obtención de la agenda no pasa por la propia agenda WF, sino que pasa por el workflow WFProceso.ascx/cs, ya que debe estar preparada con y sin finalizar.
                    Try
                        If Not OBJ Is Nothing Then
                            aAgenda = OBJ.pAgenda
                            ' The cached agenda was stored by an earlier request, so ReAbrir is
                            ' called on its database object before the rendering queries it.
                            aAgenda.MiCom.BaseDatos.ReAbrir()
                        End If
                    Catch ex As Exception

                    End Try
                End If

                ' Fallback for several ids, a missing session entry or a failed read: a new
                ' cAgenda bound to this request's cCom is loaded by id, and when LoadXId returns
                ' False its UltimoError text is shown through MensajeRedirect.
                If aAgenda Is Nothing Then
                    aAgenda = New _Apunte.cAgenda(cCom)
                    If Not aAgenda.LoadXId(Id_) Then
                        Dim msg As String = aAgenda.UltimoError
                        Call cUtilMisc.MensajeRedirect(msg, Response, Session, "", True, 0, False)
                    End If
                End If

                If Not aAgenda Is Nothing Then
                    ' Ultimo is True only for the last index, so each agenda except the last gets
                    ' a page break after it. Example with id=3,8,9: agendas 3 and 8 get
                    ' page-break-after, agenda 9 does not.
                    Call Agenda2Html((i = pIdsDeAgenda.Length - 1))
                End If
            Next

            ' Only print=1 opens the browser print dialog automatically; print=2 and mail=1 render
            ' the print layout without it.
            If Request.QueryString("print") = "1" Then
                'Si lleva este parametro, es porque la pagina se abre para imprimir directamente.
                Me.Controls.Add(cUtilMisc.fAux_Script("window.print();"))
            End If

            'Visto
            If Not Page.IsPostBack And Not Me.Mail Then
                ' Marking as seen happens only on the first load and never for the mail rendering.
                ' It applies to aAgenda, which after the loop is the last agenda loaded.
                cAuxProceso.MarcarcomoVisto(aAgenda, Me, True)
            End If

            ' Runs after all agendas are built; with several ids, only the last agenda's id
            ' reaches this client call.
            MyBody.Controls.Add(cUtilMisc.fAux_Script("ProcesoPrint_AjustarDeInicio('" & aAgenda.IdAgenda & "');"))
        Catch ex As Exception
            ' An exception here is logged and alerted into MyBody; whatever was added to the page
            ' before the failure is still rendered.
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the general visibility key is off. Otherwise the query string parameter
    ''' named by Prop decides through Str2Bool, with False as its default, and a missing parameter
    ''' means True. Example: with the key visible and no such parameter in the URL, the result is
    ''' True.
    ''' </summary>
    Protected Function pAuxEvlProp(ByVal Prop As String, ByVal configVisibilidadGeneral As String) As Boolean
        If Not cCom.EsVisible(configVisibilidadGeneral) Then Return False

        If Not cUtilCadena.IsNull(Request.QueryString(Prop)) Then
            Return cUtilCadena.Str2Bool(Request.QueryString(Prop), False)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Default property that takes an agenda, so Me(x) and EsProceso(x) are the same call. It is
    ''' True exactly when the agenda is not Nothing and has a Proceso; Fases2Html and
    ''' DatosFormulario2Html use it to tell process agendas from plain ones.
    ''' </summary>
    Default Protected ReadOnly Property EsProceso(ByVal aAgenda As _Apunte.cAgenda) As Boolean
        Get
            If aAgenda Is Nothing Then
                Return False
            Else
                Return Not aAgenda.Proceso Is Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing both for a missing agenda and for an agenda without a process, so a caller
    ''' needs only one Nothing check.
    ''' </summary>
    Protected ReadOnly Property Proceso(ByVal aAgenda As _Apunte.cAgenda) As _Apunte.cProceso
        Get
            If aAgenda Is Nothing Then
                Return Nothing
            Else
                Return aAgenda.Proceso
            End If
        End Get
    End Property

    ''' <summary>
    ''' Impresion, PrimerVistazo and PaginaSimple each compare Modo with one value. Modo starts as
    ''' Impresion and Page_Load assigns only these three values, so exactly one of the three
    ''' properties is True at any time.
    ''' </summary>
    Protected ReadOnly Property Impresion() As Boolean
        Get
            Return Modo = cAuxProceso.eModoPresentacionProceso.Impresion
        End Get
    End Property

    Protected ReadOnly Property PrimerVistazo() As Boolean
        Get
            Return Modo = cAuxProceso.eModoPresentacionProceso.PrimerVistazo
        End Get
    End Property

    Protected ReadOnly Property PaginaSimple() As Boolean
        Get
            Return Modo = cAuxProceso.eModoPresentacionProceso.PaginaSimple
        End Get
    End Property

    ''' <summary>
    ''' Runs for each agenda before it is drawn. When the user is not yet a participant, the value
    ''' of CONFIG_AGENDA_INCORPORAR_A_AGENDA decides: never shows a not-found message through
    ''' MensajeRedirect, ask and always both add the current user as a participant, and any other
    ''' value does nothing. For an existing participant, the method only keeps the last access date
    ''' used for counting unread replies.
    ''' </summary>
    Protected Sub ComprobarAcceso()
        If aAgenda.ParticipanteActual Is Nothing Then
            'Comprobar el valor del config CONFIG_AGENDA_INCORPORAR_A_AGENDA

            Dim ConfiguracionAlAbrirProceso As String = cCom.Get_ConfigValue2("CONFIG_AGENDA_INCORPORAR_A_AGENDA").ToLower.Trim

            Select Case ConfiguracionAlAbrirProceso
                Case "never"
                    Call cUtilMisc.MensajeRedirect("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Response, Session, "ComprobarAcceso", True, 0, False)
                Case "ask", "always"
                    aAgenda.AniadirComoParticipanteAlUsuarioActual()

            End Select
        Else
            Me.Fecha_AnteriorAcceso = New cALVAVEXFecha(aAgenda.ParticipanteActual.FUltAcc)
        End If
    End Sub

    ''' <summary>
    ''' Draws the field aAgenda, not a parameter, into PWProcesoPrintContenido. The access check
    ''' runs before the duplicate test, so a repeated id still goes through ComprobarAcceso but is
    ''' drawn once. The Contains test matters because Collection.Add throws on a key that is already
    ''' present.
    ''' </summary>
    Protected Sub Agenda2Html(ByVal Ultimo As Boolean)

        Try
            Call ComprobarAcceso()

            If pIdsDeAgendaImpresas.Contains(aAgenda.IdAgenda) Then Exit Sub 'Ya se ha impreso.
            pIdsDeAgendaImpresas.Add(aAgenda.IdAgenda, aAgenda.IdAgenda)

            ' The container class follows the mode: the print class for Impresion, the preview
            ' class for both PrimerVistazo and PaginaSimple. With several agendas, each call sets
            ' the same value again.
            If Me.Impresion Then
                Me.PWProcesoPrintContenido.Attributes("class") = " PWPrint "
            Else
                Me.PWProcesoPrintContenido.Attributes("class") = " PWPrimerVistazo "
            End If

            ' The layout is one row of three cells: two margin cells, 30px wide in print and 5px
            ' otherwise, around TCCont, which holds TCont. Every section helper appends rows to
            ' TCont in a fixed order: header, contacts, form data, phases, replies, documents,
            ' participants. Each helper adds its own spacer, header row and content row.
            Dim TGen As HtmlTable
            Dim TGenRow As HtmlTableRow
            Dim TCCont, TCIzq, TCDer As HtmlTableCell 'TCDer solo para cerrar el DIV del lado.
            Dim TCont As HtmlTable
            'La tabla general, donde irán las partes.

            TGen = New HtmlTable
            TGen.Width = "100%"
            TGen.Border = 0
            TGen.CellPadding = 0
            TGen.CellSpacing = 0

            TGenRow = New HtmlTableRow
            TCIzq = New HtmlTableCell
            TCCont = New HtmlTableCell
            TCDer = New HtmlTableCell

            TCIzq.Width = IIf(Me.Impresion, "30px", "5px")
            TCDer.Width = IIf(Me.Impresion, "30px", "5px")

            TGenRow.Cells.Add(TCIzq)
            TGenRow.Cells.Add(TCCont)
            TGenRow.Cells.Add(TCDer)
            TGen.Rows.Add(TGenRow)

            TCont = New HtmlTable
            TCont.Width = "100%"
            TCont.Border = 0
            TCont.CellPadding = 0
            TCont.CellSpacing = 0
            TCCont.Controls.Add(TCont)

            'A partir de aquí las partes del template

            'Cabecera.
            Call CabeceraAgenda2Html(aAgenda, TCont)

            'Contactos
            Call Contactos2Html(aAgenda, TCont)

            'Formulario.
            If aAgenda.Proceso Is Nothing Then
                ' Form data comes from the agenda's own form when there is no process, and from
                ' the current phase's form otherwise; both paths end in DatosFormulario2Html.
                Call DatosAgenda2Html(aAgenda, TCont)

            Else
                'Campos del Formulario del proceso
                Call DatosProceso2Html(aAgenda, TCont)

            End If

            'Fases
            Call Fases2Html(aAgenda, TCont)

            'Respuestas
            Call Respuestas2Html(aAgenda, TCont)

            'Archivos adjuntos.
            Call Archivos2Html(aAgenda, TCont)

            'Participantes.
            Call Participantes2Html(aAgenda, TCont)

            ' The page break goes on the outer table of every agenda except the last, so printing
            ' several agendas starts each one on a new page.
            If Not Ultimo Then
                TGen.Style("page-break-after") = "always"
            End If

            ' TGen is attached to the page before the closing separator is appended; because TCont
            ' sits inside TGen, the separator still renders at the end of this agenda.
            Me.PWProcesoPrintContenido.Controls.Add(TGen)

            'Línea separadora
            Call AuxAddNewFullTcellSep(TCont, " PWSeparadorPrimerVistazo ")

        Catch ex As Exception
            ' A failure that escapes the section helpers' own handlers stops the rest of this
            ' agenda only; the loop in Page_Load goes on with the next id.
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Agenda2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a full-width spacer row whose single cell spans two columns, matching the label and
    ''' value columns of the section tables. In mail the row gets a fixed 5px inline height;
    ''' otherwise the CSS class sets its look, the preview separator by default. The cell is
    ''' returned so Respuestas2Html can reuse a spacer as the hidden container of its reply form.
    ''' </summary>
    Private Function AuxAddNewFullTcellSep(ByRef T As HtmlTable, Optional ByVal cssClass As String = " PWSeparadorPrimerVistazo ") As HtmlTableCell
        Dim Row As HtmlTableRow = New HtmlTableRow
        Dim cel As HtmlTableCell = New HtmlTableCell
        Row.Cells.Add(cel)
        Row.VAlign = "top"
        T.Rows.Add(Row)

        cel.Width = "100%"
        cel.ColSpan = 2
        If Mail Then
            Row.Style("height") = "5px"
        Else
            Row.Attributes("class") = cssClass
        End If

        Return cel
    End Function

    ''' <summary>
    ''' Añade una sección al reporte.
    ''' </summary>
    ''' <param name="T"></param>
    ''' <param name="IdSeccion">Id de la sección</param>
    ''' <param name="Display">Determina si lleva asociado que pueda ocultarse la sección al hacer click en la cabecera.</param>
    ''' <param name="Activa">Determina si debe poder desplegarse (Si Display es true)</param>
    ''' <param name="Texto">Texto a mostrar</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AuxAddNewFullTcell(ByRef T As HtmlTable, ByVal IdSeccion As String, ByVal Display As Boolean, ByVal Activa As Boolean, ByVal Texto As String) As HtmlTableCell

        ' Builds a section header row and returns its cell so that callers can add their own
        ' buttons or links to it.
        Dim Row As HtmlTableRow = New HtmlTableRow
        Dim cel As HtmlTableCell = New HtmlTableCell
        Row.Cells.Add(cel)
        Row.VAlign = "top"
        T.Rows.Add(Row)

        cel.Width = "100%"
        If Not Mail Then
            ' State class: Activa False gives PWEmpty whatever Display is, and Activa True gives
            ' PWOpen when Display is True and PWClose otherwise. Example: Participantes2Html with
            ' no participants passes Activa False, so the header is PWEmpty and gets no click
            ' handler.
            cel.Attributes("class") = " PWSeccionPrimerVistazo " & IIf(Activa, IIf(Display, " PWOpen ", " PWClose "), " PWEmpty ")
            ' The row takes IdSeccion as its ID and the cell takes IdSeccion plus Head. Most
            ' callers name the matching content row from AuxAddInnerTable IdSeccion plus Content,
            ' for example WFProcesoPrintFases and WFProcesoPrintFasesContent. The click handler
            ' passes the agenda id and IdSeccion to ProcesoPrint_OcultarSeccion.
            If Not cUtilCadena.IsNull(IdSeccion) Then
                Row.ID = IdSeccion
                cel.ID = IdSeccion & "Head"
                If Activa Then
                    Row.Attributes("onclick") = "javascript:ProcesoPrint_OcultarSeccion('" & Me.aAgenda.IdAgenda & "','" & IdSeccion & "');"
                    cel.Style("cursor") = "pointer"
                End If
            End If
            ' The caret span is added before the text, so it renders to the left of the title;
            ' mail headers get no caret.
            Dim span As HtmlGenericControl = New HtmlGenericControl("span")
            span.Attributes("class") = "caret"
            cel.Controls.Add(span)
            span.Style("width") = "3px"
            span.Style("max-width") = "3px"
        Else
            ' Mail headers use fixed inline colours and padding instead of the section classes,
            ' and they get no id and no click handler, so they cannot be collapsed.
            cel.Style("background-color") = "#296489"
            cel.Style("color") = "#fff"
            cel.Style("font-weight") = "bold"
            cel.Style("font-size") = "14px"
            cel.Style("padding") = "4px 4px 4px 15px"
            Row.Style("border-radius") = "4px" 'Si quieres cambiar el radio, tambien se lo tienes que meter a la celda, sobre padding 5px 5px 5px 7px;border-radius:4px;
        End If

        ' The text goes in through InnerText, so it is HTML-encoded here; callers pass it already
        ' translated.
        Dim d As HtmlGenericControl = New HtmlGenericControl()
        cel.Controls.Add(d)
        d.InnerText = Texto

        AuxAddNewFullTcell = cel
    End Function

    ''' <summary>
    ''' Adds the content row of a section and returns a nested table for the caller to fill. Display
    ''' False sets display:none on the row, so the section starts collapsed, while an empty display
    ''' value leaves it visible. In mail, the class is dropped in favour of a white background,
    ''' padding and full width on the nested table.
    ''' </summary>
    Private Function AuxAddInnerTable(ByRef T As HtmlTable, ByVal cssClass As String, ByVal IdSeccion As String, ByVal Display As Boolean) As HtmlTable
        Dim ITable As HtmlTable = New HtmlTable
        ITable.Border = 0
        ITable.CellPadding = 0
        ITable.CellSpacing = 0

        Dim Row As HtmlTableRow = New HtmlTableRow
        Dim cel As HtmlTableCell = New HtmlTableCell
        Row.Cells.Add(cel)
        Row.VAlign = "top"
        Row.Style("display") = IIf(Display, String.Empty, "none")
        T.Rows.Add(Row)

        cel.Width = "100%"
        If Not Mail Then 'Hay porque cambiar todo el cel y separarlo.
            cel.Attributes("class") = cssClass
        Else
            ITable.Style("background-color") = "#ffffff"
            ITable.Style("padding") = "5px" 'Margen entre borde y contenido.
            ITable.Style("width") = "100%"
            ITable.Attributes.Remove("class")
        End If
        If Not cUtilCadena.IsNull(IdSeccion) Then
            Row.ID = IdSeccion
        End If

        cel.Controls.Add(ITable)
        AuxAddInnerTable = ITable
    End Function

    ''' <summary>
    ''' Añade un td nuevo a la tabla Tr.
    ''' </summary>
    ''' <param name="Tr"></param>
    ''' <param name="Contenido"></param>
    ''' <param name="AsHtml">Determina si se introducira como html o como texto, </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AuxNewCell(ByRef Tr As HtmlTableRow, ByVal Contenido As String, _
                                Optional ByVal AsHtml As Boolean = False, Optional ByVal CSSClass As String = Nothing, Optional ByVal Colspan As Integer = 1, Optional ByVal Width As String = Nothing) As HtmlTableCell
        ' Every value, data included, goes through cCom.GetWord before it is shown. With AsHtml
        ' the result is written as raw markup, so callers must encode user text themselves, as the
        ' header and contact code does with HtmlEncode; without AsHtml, InnerText does the
        ' encoding.
        Dim cel As HtmlTableCell = New HtmlTableCell

        If AsHtml Then
            cel.InnerHtml = cCom.GetWord(Contenido, Nothing)
        Else
            cel.InnerText = cCom.GetWord(Contenido, Nothing)
        End If

        cel.Style("vertical-align") = "top"
        ' In mail, the presence of a CSS class marks a label cell: labels become bold and are
        ' fixed at 250px, while value cells get only the base inline layout. Outside mail, the
        ' class is applied as given.
        If Not Mail Then
            If Not cUtilCadena.IsNull(CSSClass) Then cel.Attributes("class") = CSSClass
        Else
            cel.Style("display") = "table-cell"
            cel.Style("margin") = "2px 2px 2px 10px"
            cel.Style("text-align") = "left"
            If Not cUtilCadena.IsNull(CSSClass) Then  'Los label vienen con clase.
                cel.Style("font-weight") = "bold"
                cel.Style("max-width") = "250px"
                cel.Style("width") = "250px"
            End If
        End If

        If Colspan > 1 Then
            cel.ColSpan = Colspan
        End If

        ' Width is applied after the mail label width, so an explicit Width overrides the 250px.
        If Not cUtilCadena.IsNull(Width) Then
            cel.Style("width") = Width
        End If

        Tr.Cells.Add(cel)
        AuxNewCell = cel
    End Function

    ''' <summary>
    ''' The row is added to T straight away, so rows appear in the order of the calls.
    ''' </summary>
    Private Function AuxNewTableRow(ByRef T As HtmlTable) As HtmlTableRow
        Dim Tr As HtmlTableRow = New HtmlTableRow
        T.Rows.Add(Tr)
        Tr.VAlign = "top"
        AuxNewTableRow = Tr
    End Function


    ''' <summary>
    ''' Modifica la url para poder servirla por mail, de forma que funcione sin estar logeado el usuario.
    ''' </summary>
    ''' <param name="aURL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CambiaURLParaMail(ByVal aURL As String) As String
        ' Absolute URLs are handed to the Uri overload. A relative URL only has the page name
        ' swapped, without regard to case, and navigate and ntk appended, which expects it to
        ' carry a query string already: ./WFProcesoPrint.aspx?id=5 becomes
        ' ./WFProceso.aspx?id=5&navigate=1&ntk=1.
        Dim adress As Uri = Nothing
        If Uri.TryCreate(aURL, UriKind.Absolute, adress) Then
            Return CambiaURLParaMail(adress)
        Else
            Return Replace(aURL, "wfprocesoprint.aspx", "WFProceso.aspx", , , CompareMethod.Text) & "&navigate=1&ntk=1"
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the link for the full process page. The origin is AbsoluteUri with PathAndQuery
    ''' removed; then ntk=1 and mail=1 are removed, the page name is swapped and a single ntk=1 is
    ''' appended, so the parameter is never doubled. Example:
    ''' /app/WFProcesoPrint.aspx?id=5&amp;mail=1&amp;ntk=1 becomes
    ''' /app/WFProceso.aspx?id=5&amp;ntk=1 on the same host.
    ''' </summary>
    Protected Function CambiaURLParaMail(ByVal aURL As Uri) As String
        'Without AbsolutePath
        Dim Url As String = aURL.AbsoluteUri.Replace(aURL.PathAndQuery, String.Empty)
        Dim PathAndQuery As String = aURL.PathAndQuery
        PathAndQuery = Replace(Replace(Replace(PathAndQuery, "&ntk=1", String.Empty, , , CompareMethod.Text), "&mail=1", String.Empty, , , CompareMethod.Text), "wfprocesoprint.aspx", "WFProceso.aspx", , , CompareMethod.Text)

        Return Url & PathAndQuery & "&ntk=1"
    End Function

    ''' <summary>
    ''' Genera las lineas de cabecera
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub CabeceraAgenda2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)
        ' The header section holds the title row, then either the mail access link or the toolbar,
        ' then an always expanded table of label and value rows. Labels use the print or preview
        ' label class, which AuxNewCell also reads as the mark of a label cell in mail.
        Try
            Call AuxAddNewFullTcellSep(TGen)

            ' Display and Activa are both True, so outside mail the header starts open and
            ' collapses when clicked.
            Dim Cel As HtmlTableCell = AuxAddNewFullTcell(TGen, "WFProcesoPrintCab", True, True, cCom.GetWord(aAgenda.Titulo, Nothing))

            If Mail Then
                ' The link points back to this same request, rewritten for the full process page;
                ' its target is the agenda title, which acts as the window name.
                Dim url As String = CambiaURLParaMail(Request.Url)
                Dim AHRef As HtmlAnchor = New HtmlAnchor
                AHRef.HRef = url
                AHRef.Target = aAgenda.Titulo
                AHRef.InnerText = cCom.GetWord("¬Pulse para acceder", Nothing)
                AHRef.Style("cursor") = "pointer"
                AHRef.Style("background-color") = "#7ab32c"
                AHRef.Style("color") = "#fff"
                AHRef.Style("float") = "right"
                AHRef.Style("margin-left") = "40px"
                AHRef.Style("margin-right") = "40px"
                AHRef.Style("padding") = "3px"
                AHRef.Style("border-radius") = "4px"
                AHRef.Style("text-decoration") = "none"

                Cel.Controls.Add(AHRef)
            Else
                ' Outside mail, the toolbar is placed in the header cell after the title.
                Call CrearBotonera(Cel)
            End If

            ' The content table id here is WFProcesoPrintCabeceraAgenda, not the header id plus
            ' Content.
            Dim CCabecera As HtmlTable = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintCabeceraAgenda", True)

            Dim FAgenda As String = cCom.CatalogAgenda.Nombre(aAgenda.Tipo)
            Dim CGen As HtmlTableRow = Nothing
            Dim sfecha As String = String.Empty

            ' The client and project rows appear only when VerCabeceraCompleta is set; the subject
            ' row further down also needs CONFIG_TITULO_ACTIVIDAD_ES_ASUNTO to be disabled.
            If aAgenda.VerCabeceraCompleta Then
                'Cliente
                CGen = AuxNewTableRow(CCabecera)
                AuxNewCell(CGen, cCom.GetWord("¬Cliente", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                AuxNewCell(CGen, cCom.GetWord(aAgenda.NbCliente, Nothing))

                'Proyecto
                CGen = AuxNewTableRow(CCabecera)
                AuxNewCell(CGen, cCom.GetWord("¬Proyecto", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                AuxNewCell(CGen, cCom.GetWord(aAgenda.NBProyecto, Nothing))
            End If

            'Asunto. 
            'Solo si el config CONFIG_TITULO_ACTIVIDAD_ES_ASUNTO esta desactivado. Vease cAgenda.Titulo
            If Not cCom.Habilitado("CONFIG_TITULO_ACTIVIDAD_ES_ASUNTO") And aAgenda.VerCabeceraCompleta Then
                CGen = AuxNewTableRow(CCabecera)
                AuxNewCell(CGen, cCom.GetWord("¬Asunto", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                AuxNewCell(CGen, aAgenda.Asunto)
            End If

            'Id
            CGen = AuxNewTableRow(CCabecera)
            AuxNewCell(CGen, cCom.GetWord("¬Id", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
            AuxNewCell(CGen, aAgenda.IdAgenda)

            'Fecha
            CGen = AuxNewTableRow(CCabecera)
            AuxNewCell(CGen, cCom.GetWord("¬Fecha", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))

            ' The date line shows the date in the user's format, then the hour truncated and
            ' padded to two digits, the minute padded to two digits, then the weekday name.
            ' Example: hour 9 and minute 5 give 09:05 after the date.
            sfecha = aAgenda.Fecha.ToString(cCom.FormatoFecha) & " " & Format(Math.Truncate(aAgenda.Hora.Hora), "00") & ":" & Format(aAgenda.Hora.Minuto, "00") & " " & aAgenda.Fecha.ToString("dddd")
            AuxNewCell(CGen, sfecha)

            'Autor.
            CGen = AuxNewTableRow(CCabecera)
            AuxNewCell(CGen, cCom.GetWord("¬Creador", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
            AuxNewCell(CGen, aAgenda.NombreCompletoCreador)

            'Fecha ACT
            CGen = AuxNewTableRow(CCabecera)
            AuxNewCell(CGen, cCom.GetWord("¬Fecha actualización", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
            ' A missing update date leaves the value cell blank instead of being formatted.
            If cALVAVEXFecha.IsNothingOrNull(aAgenda.Fact) Then
                AuxNewCell(CGen, String.Empty)
            Else
                AuxNewCell(CGen, aAgenda.Fact.ToString(cCom.FormatoFechaHora) & " " & aAgenda.Fact.ToString("dddd"))
            End If

            'Fecha CREACION
            CGen = AuxNewTableRow(CCabecera)
            AuxNewCell(CGen, cCom.GetWord("¬Fecha creación", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
            AuxNewCell(CGen, aAgenda.FNew.ToString(cCom.FormatoFechaHora) & " " & aAgenda.FNew.ToString("dddd"))

            If aAgenda.VerCabeceraCompleta Then
                If Not aAgenda.EsProceso Then
                    'Duracion
                    CGen = AuxNewTableRow(CCabecera)
                    ' Duration rows appear only in full headers of agendas without a process. The
                    ' estimate is shown only when Minutos is zero or less and an estimate exists.
                    ' Both values are split at 100 into the two parts of the display, so 130 shows
                    ' as 1:30.
                    If aAgenda.Minutos <= 0 And aAgenda.DuracionEstimada > 0 Then
                        AuxNewCell(CGen, cCom.GetWord("¬Dur. Est", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                        AuxNewCell(CGen, (aAgenda.DuracionEstimada \ 100).ToString & ":" & (aAgenda.DuracionEstimada Mod 100))
                    Else
                        AuxNewCell(CGen, cCom.GetWord("¬Duración", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                        AuxNewCell(CGen, (aAgenda.Minutos \ 100).ToString & ":" & (aAgenda.Minutos Mod 100))
                    End If
                End If
            End If

            ' Origin link: the current request URL is reused with every occurrence of id= plus the
            ' current id swapped for the previous agenda's id, without regard to case, so
            ' parameters such as print or preview carry over to the linked page.
            If Not aAgenda.Anterior Is Nothing Then
                CGen = AuxNewTableRow(CCabecera)

                AuxNewCell(CGen, cCom.GetWord("¬Origen", Nothing) & ":", True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))

                'Esta llamarada de Replace, pretende cambiar el id de la actividad del request por el id de la actividad anterior.
                Dim URL As String = Replace(Request.Url.ToString, "id=" & aAgenda.IdAgenda, "id=" & aAgenda.Anterior.IdAgenda.Trim, , , CompareMethod.Text)
                Dim Titulo As String = aAgenda.Anterior.Titulo
                ' Outside mail the window name gets a pre. prefix. The title is attribute-encoded
                ' for target and HTML-encoded in the link text, and the href goes through
                ' Str2JavascriptParametro with a single quote.
                If Not Mail Then Titulo = "pre." & Titulo
                If Mail Then URL = CambiaURLParaMail(URL)

                Dim ANTERIOR As String = "<a  target='" & HttpUtility.HtmlAttributeEncode(Titulo) & "'" & IIf(Mail, String.Empty, "class=' text-links PWLink '") & " href=" & cUtilCadena.Str2JavascriptParametro(URL, "'") & ">" & HttpUtility.HtmlEncode(aAgenda.Anterior.Fecha.ToString(cCom.FormatoFechaHora) & " - " & aAgenda.Anterior.Titulo) & "</a>"
                AuxNewCell(CGen, ANTERIOR, True)
            End If

            ' Each next agenda gets its own row. The label, Siguiente or Siguientes (plural when
            ' there is more than one), appears only on the first row, because ST is emptied after
            ' it. Example with three next agendas: the label sits on the first row and the two
            ' rows below have blank label cells.
            If Not aAgenda.Siguientes(False) Is Nothing AndAlso aAgenda.Siguientes(False).Count > 0 Then
                Dim ST As String = IIf(aAgenda.Siguientes(False).Count > 1, cCom.GetWord("¬Siguientes", Nothing), cCom.GetWord("¬Siguiente", Nothing)) & ":"
                Dim SIGUIENTES As String

                For Each ag As _Apunte.cAgenda In aAgenda.Siguientes(False)
                    CGen = AuxNewTableRow(CCabecera)
                    AuxNewCell(CGen, ST, True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo"))
                    ' The same id swap as the origin link, here targeting each next agenda's id.
                    Dim URL As String = Replace(Request.Url.ToString, "id=" & aAgenda.IdAgenda, "id=" & ag.IdAgenda.Trim, , , CompareMethod.Text)
                    Dim TARGET As String = String.Empty

                    If Mail Then URL = CambiaURLParaMail(URL)
                    SIGUIENTES = "<a " & IIf(Mail, String.Empty, "class=' text-links PWLink '") & " href=" & cUtilCadena.Str2JavascriptParametro(URL, "'") & ">" & HttpUtility.HtmlEncode(ag.Fecha.ToString(cCom.FormatoFechaHora) & " - " & ag.Titulo) & "</a>"
                    AuxNewCell(CGen, SIGUIENTES, True)
                    ST = String.Empty
                Next
            End If

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "CabeceraAgenda2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Cont is read for the flag and read-state buttons. Those buttons therefore need a current
    ''' participant, and they are built only for one and outside print mode.
    ''' </summary>
    Protected Sub CrearBotonera(ByVal Td As HtmlTableCell)
        ' All toolbar buttons are spans placed inside one PWPrimerVistazoBarra span in the header
        ' cell.
        Dim Parte As HtmlGenericControl = New HtmlGenericControl("span")
        Parte.Attributes("class") = " PWPrimerVistazoBarra "
        Td.Controls.Add(Parte)

        Dim Cont As _Apunte.cAgendaTrabajo = aAgenda.ParticipanteActual


        'Botonera
        'Imprimir
        Dim ImprimirBtn As HtmlGenericControl = New HtmlGenericControl("span")
        'Utilizamos la misma clase que se muestra en la seccion de previos de la edicion express / quick viewers edit de planes
        ImprimirBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewImprimirBtn "
        ImprimirBtn.Attributes("title") = cCom.GetWord("¬Imprimir", Nothing)
        Parte.Controls.Add(ImprimirBtn)
        ' In direct print mode (print=1, or several ids, but not print=2), the print button calls
        ' window.print on the client and sets WFProcesoPrintOmitir1 around the call. Otherwise it
        ' clicks a hidden server Button, which posts back; the handler then opens a new window,
        ' through MandarAImprimirConToken for print=2 and through MandarAImprimir in the other
        ' modes.
        If Impresion And Not VistaDesdePlanCliente Then
            ImprimirBtn.Attributes("onclick") = "StopEvent(event); WFProcesoPrintOmitir1=true; window.print(); WFProcesoPrintOmitir1=false;"
        Else
            ' Hidden server buttons are recreated on every request with the same fixed ID, so the
            ' client script finds them with getElementById and the postback reaches the handler
            ' attached with AddHandler.
            Dim ImprimirBtn_ As Button = New Button
            ImprimirBtn_.ID = "ProcesoPrint_BtnImprimir"
            ImprimirBtn_.Style("display") = "none"
            If Me.VistaDesdePlanCliente Then
                AddHandler ImprimirBtn_.Click, AddressOf MandarAImprimirConToken
            Else
                AddHandler ImprimirBtn_.Click, AddressOf MandarAImprimir
            End If
            form.Controls.Add(ImprimirBtn_)
            ImprimirBtn.Attributes("onclick") = "javascript:StopEvent(event);document.getElementById('" & ImprimirBtn_.ID & "').click();"
        End If

        ' The follow, read, open and close buttons are all left out in print mode.
        If Not Impresion Then
            'MarcarSeguimiento
            If cCom.EsVisible("LISTAACTIVIDADES_MARCASEGUIMIENTO") AndAlso Cont IsNot Nothing Then
                Dim MarcaBtn_ As Button = New Button
                MarcaBtn_.ID = "ProcesoPrint_BtnMarcar"
                MarcaBtn_.Style("display") = "none"
                AddHandler MarcaBtn_.Click, AddressOf Marca
                form.Controls.Add(MarcaBtn_)
                Dim MarcaBtn As HtmlGenericControl = New HtmlGenericControl("span")
                ' The activo class and the tooltip follow the current Marca value, so after Marca
                ' flips it and rebuilds the content, the button shows the new state.
                MarcaBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewMarcaBtn " & IIf(Cont.Marca, "activo", String.Empty)
                MarcaBtn.Attributes("onclick") = "javascript:document.getElementById('" & MarcaBtn_.ID & "').click();"
                MarcaBtn.Attributes("title") = IIf(Cont.Marca, cCom.GetWord("¬Quitar marca de seguimiento", Nothing), cCom.GetWord("¬Añadir marca de seguimiento", Nothing))
                Parte.Controls.Add(MarcaBtn)
            End If

            'MarcarLeido
            If (cCom.EsVisible("LISTAACTIVIDADES_MARCARCOMOLEIDO") Or cCom.EsVisible("LISTAACTIVIDADES_MARCARCOMONOLEIDO")) AndAlso Cont IsNot Nothing Then
                Dim VistoBtn_ As Button = New Button
                VistoBtn_.ID = "ProcesoPrint_BtnVisto"
                VistoBtn_.Style("display") = "none"
                AddHandler VistoBtn_.Click, AddressOf Visto
                form.Controls.Add(VistoBtn_)
                Dim VistoBtn As HtmlGenericControl = New HtmlGenericControl("span")
                VistoBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewVistoBtn " & IIf(Cont.Visto, "activo", String.Empty)
                VistoBtn.Attributes("onclick") = "javascript:document.getElementById('" & VistoBtn_.ID & "').click();"
                VistoBtn.Attributes("title") = IIf(Cont.Visto, cCom.GetWord("¬Marcar como no leido", Nothing), cCom.GetWord("¬Marcar como leido", Nothing))
                Parte.Controls.Add(VistoBtn)
            End If

            'Abrir proceso
            If PaginaSimple Then
                ' Only in PaginaSimple: navigates this same window to the full process page, with
                ' CrearCredencial called for that URL first.
                Dim AbrirBtn As HtmlGenericControl = New HtmlGenericControl("span")
                AbrirBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewAbrirCompletaBtn "
                Dim url As String = "./WFProceso.aspx?id=" & aAgenda.IdAgenda
                cCom.CrearCredencial(url, "")
                AbrirBtn.Attributes("onclick") = "javascript:location.href='" & url & "';"
                AbrirBtn.Attributes("title") = cCom.GetWord("¬Abrir", Nothing)
                Parte.Controls.Add(AbrirBtn)
            End If

            'AbrirEnNuevaventana
            If PrimerVistazo Then
                ' Only in PrimerVistazo: posts back through a hidden button, and Abrir then opens
                ' the agenda as a simple page in a new window.
                Dim AbrirBtnNew As Button = New Button
                AbrirBtnNew.ID = "ProcesoPrint_BtnAbrir"
                AbrirBtnNew.Style("display") = "none"
                AddHandler AbrirBtnNew.Click, AddressOf Abrir
                form.Controls.Add(AbrirBtnNew)

                Dim AbrirBtn As HtmlGenericControl = New HtmlGenericControl("span")
                AbrirBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewNuevaVentanaBtn "
                AbrirBtn.Attributes("onclick") = "javascript:document.getElementById('" & AbrirBtnNew.ID & "').click();"
                AbrirBtn.Attributes("title") = cCom.GetWord("¬Abrir en nueva ventana", Nothing)
                Parte.Controls.Add(AbrirBtn)
            End If

            'Cerrar pagina.
            If PaginaSimple Then
                ' Only on the simple page, which is opened in a window of its own.
                Dim CerrarBtn As HtmlGenericControl = New HtmlGenericControl("span")
                CerrarBtn.Attributes("class") = " btn btn-plan navbar-btn PWPreviewCerrarBtn "
                CerrarBtn.Attributes("onclick") = "window.close();"
                CerrarBtn.Attributes("title") = cCom.GetWord("¬Cerrar", Nothing)
                Parte.Controls.Add(CerrarBtn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Crea las secciones de los contactos.
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub Contactos2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)
        ' Contacts section, built only when it is visible and the agenda has contacts; header and
        ' content start collapsed because Display is False. Each contact adds a name row, then
        ' optional phone, fax and e-mail and address rows, then a blank spacer row.
        Try
            If Not Me.VerContactos Then Exit Sub

            If Not aAgenda.Contactos(False) Is Nothing AndAlso aAgenda.Contactos(False).Count > 0 Then
                Call AuxAddNewFullTcellSep(TGen)

                Call AuxAddNewFullTcell(TGen, "WFProcesoPrintContact", False, True, cCom.GetWord("¬Contactos", Nothing))

                Dim CCabecera As HtmlTable = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintContactContent", False)

                Dim CGen As HtmlTableRow = Nothing
                Dim STelefono As String
                For Each C As _Apunte.cAgendaContacto In aAgenda.Contactos(False)
                    ' Name and position are encoded here because the cell is filled as HTML.
                    ' Example: a contact with a position yields a label such as Name [Position].
                    STelefono = HttpUtility.HtmlEncode(C.NombreCompleto)
                    If Not cUtilCadena.IsNull(C.NbPuesto) Then STelefono &= " [" & HttpUtility.HtmlEncode(C.NbPuesto) & "]"
                    CGen = AuxNewTableRow(CCabecera)
                    AuxNewCell(CGen, STelefono, True, IIf(Impresion, " PWLabel print", " PWLabel primerVistazo")).ColSpan = 2

                    STelefono = String.Empty
                    ' The phone label appears once when either number exists, and the mobile is
                    ' joined with a comma only when a landline precedes it. Example: Telefono 911
                    ' and Movil 600 give the label followed by 911, 600, while Movil 600 alone
                    ' gives the label followed by 600.
                    If Not cUtilCadena.IsNull(C.Telefono) Or Not cUtilCadena.IsNull(C.Movil) Then
                        STelefono &= cCom.GetWord("¬Teléfono", Nothing) & ":"
                    End If
                    If Not cUtilCadena.IsNull(C.Telefono) Then STelefono &= HttpUtility.HtmlEncode(C.Telefono)
                    If Not cUtilCadena.IsNull(C.Movil) Then STelefono &= IIf(cUtilCadena.IsNull(C.Telefono), String.Empty, ", ") & HttpUtility.HtmlEncode(C.Movil)

                    If Not cUtilCadena.IsNull(C.Fax) Then STelefono &= " " & cCom.GetWord("¬Fax", Nothing) & ":" & HttpUtility.HtmlEncode(C.Fax)

                    ' The e-mail is attribute-encoded inside the mailto href and HTML-encoded as
                    ' the link text.
                    If Not cUtilCadena.IsNull(C.eMail) Then STelefono &= "&nbsp;" & "<a class=' text-links PWLink '" & " href='" & HttpUtility.HtmlAttributeEncode("mailto:" & C.eMail) & "'>" & HttpUtility.HtmlEncode(C.eMail) & "</a>"

                    If Not cUtilCadena.IsNull(STelefono) Then
                        CGen = AuxNewTableRow(CCabecera)
                        AuxNewCell(CGen, STelefono, True).ColSpan = 2
                    End If

                    ' The address row is written as text, not HTML, so InnerText encodes the
                    ' address.
                    If Not cUtilCadena.IsNull(C.Direccion) Then
                        CGen = AuxNewTableRow(CCabecera)
                        AuxNewCell(CGen, cCom.GetWord("¬Dirección", Nothing) & ":" & C.Direccion).ColSpan = 2
                    End If

                    CGen = AuxNewTableRow(CCabecera)
                    AuxNewCell(CGen, "&nbsp;", True)
                    AuxNewCell(CGen, "&nbsp;", True)
                Next

                ' Unlike CampoFormulario2Html, this applies the mail table styling to the contact
                ' table whether or not Mail is set.
                cAuxProceso.Preview_TableStyleForMailIt(CCabecera)

            End If
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Contactos2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Crea las secciones de los participantes.
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub Participantes2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)

        Try
            ' Participants section: when visible, the header is always added, with the count in
            ' brackets and a click handler only when there are participants. The content row
            ' starts open only in print mode, and cAuxProceso.CargarListaParticipantes fills the
            ' list into a single cell.
            If Not VerParticipantes Then Exit Sub

            Call AuxAddNewFullTcellSep(TGen)

            Call AuxAddNewFullTcell(TGen, "WFProcesoPrintParticipantes", False, (aAgenda.Participantes(False).Count > 0), cCom.GetWord("¬Participantes", Nothing) & IIf(aAgenda.Participantes(False).Count > 0, " (" & aAgenda.Participantes(False).Count.ToString & ")", String.Empty))

            Dim CCabecera As HtmlTable = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintParticipantesContent", Impresion)

            Dim row As New HtmlTableRow
            CCabecera.Rows.Add(row)
            cAuxProceso.CargarListaParticipantes(cCom, aAgenda, AuxNewCell(row, String.Empty), Modo, Mail, String.Empty)

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Participantes2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Crea las secciones de fases.
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub Fases2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)

        Try
            ' The phases section needs visibility, a process and a loaded phase history. Its title
            ' joins the translated process name and the current phase text with a slash, for
            ' example Alta / Revisión. It starts open only in print, and CargaHistoricoFases fills
            ' one cell, receiving a flag that is True on the first load.
            If Not VerFases Then Exit Sub

            If Not EsProceso(aAgenda) Then Exit Sub
            If aAgenda.Proceso Is Nothing Then Exit Sub
            If aAgenda.Proceso.HistorialProceso(False) Is Nothing Then Exit Sub

            Dim Titulo As String = cCom.GetWord(aAgenda.Proceso.CatalogProceso.Nombre, Nothing) & " / " & cCom.GetWord(aAgenda.Proceso.CatalogFase(False).Texto, Nothing)
            Dim OpenFases As Boolean = Impresion

            Call AuxAddNewFullTcellSep(TGen)

            Call AuxAddNewFullTcell(TGen, "WFProcesoPrintFases", OpenFases, True, Titulo)

            Dim CCabecera As HtmlTable = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintFasesContent", OpenFases)

            Dim row As New HtmlTableRow
            CCabecera.Rows.Add(row)
            cAuxProceso.CargaHistoricoFases(cCom, aAgenda, aAgenda.Proceso.CatalogFaseId, AuxNewCell(row, String.Empty), Modo, Mail, Not Page.IsPostBack)
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Fases2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Crea las secciones de archivos.
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub Archivos2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)

        Try

            If Not VerArchivos Then Exit Sub

            ' Documents section: when visible, the header is always added, active only when there
            ' are files and with the count in brackets. With no files, the method returns right
            ' after the header and leaves no content row. The content starts open only in print
            ' mode.
            Dim TieneArch As Boolean = Me.aAgenda.Archivos(False).Count > 0
            Dim Modo_ As Boolean = Impresion

            'Si hay elementos expandido por defecto.
            Call AuxAddNewFullTcellSep(TGen)

            Call AuxAddNewFullTcell(TGen, "WFProcesoPrintArchivos", Modo_, TieneArch, cCom.GetWord("¬Documentos", Nothing) & IIf(aAgenda.Archivos(False).Count > 0, " (" & aAgenda.Archivos(False).Count.ToString & ")", String.Empty))

            If Me.aAgenda.Archivos(False).Count <= 0 Then Exit Sub

            Dim CCabecera As HtmlTable = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintArchivosContent", Modo_)
            Dim row As HtmlTableRow = New HtmlTableRow
            CCabecera.Rows.Add(row)
            ' The click handler of the page's ButtonDFichero is attached during rendering, so it
            ' exists on a postback whenever the documents section has files;
            ' ButtonAbrirArchivo_Click then passes the posted ButtonDFicheroH value to
            ' AbrirArchivo_Agenda.
            AddHandler Me.ButtonDFichero.Click, AddressOf Me.ButtonAbrirArchivo_Click
            cAuxProceso.CargarListaArchivos(cCom, Me.aAgenda, AuxNewCell(row, String.Empty), Me.Modo, Mail)

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Archivos2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Abre un archivo adjunto al apunte.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ButtonAbrirArchivo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Uses aAgenda as Page_Load reloaded it on this postback.
            Call cAuxProceso.AbrirArchivo_Agenda(cCom, aAgenda, ButtonDFicheroH.Value, Me)
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ButtonAbrirArchivo_Click", Me, Me.MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' Crea las secciones de Respuestas
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="TGen"></param>
    ''' <remarks></remarks>
    Protected Sub Respuestas2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef TGen As HtmlTable)
        ' Replies are rendered by cVistaPrevia without work entries, files or process history.
        ' GenerarPreviewWebMensajes returns the total number of replies and takes
        ' Fecha_AnteriorAcceso as the reference date; the unread count is then read from
        ' ContNuevas, and the generated markup is read later from Prev.HtmlC.
        Try
            If Not VerRespuestas Then Exit Sub

            Dim ContNuevas As Integer = 0
            Dim ContRespuestas As Integer = 0

            Dim Prev As cVistaPrevia = New cVistaPrevia(cCom, Me.Mail)
            Prev.ConAgendaTrabajo = False
            Prev.ConArchivos = False
            Prev.ConHistorialProceso = False

            ContRespuestas = Prev.GenerarPreviewWebMensajes(aAgenda.IdAgenda, Me.Fecha_AnteriorAcceso, String.Empty, ContNuevas)

            ' The section opens in print mode or whenever there are unread replies. Title example:
            ' 4 replies with 2 unread give Respuestas (4) / Sin leer (2), in translated words.
            Dim OpenRespuestas As Boolean = Impresion Or ContNuevas > 0

            Dim Titulo As String = cCom.GetWord("¬Respuestas", Nothing) & IIf(ContRespuestas > 0, " (" & ContRespuestas.ToString & ")", String.Empty)
            If ContNuevas > 0 Then Titulo &= " / " & cCom.GetWord("¬Sin leer", Nothing) & " (" & ContNuevas & ")"

            Call AuxAddNewFullTcellSep(TGen)

            Dim CabeceraDeRespuesta As HtmlTableCell = AuxAddNewFullTcell(TGen, "WFProcesoPrintRespuestas", OpenRespuestas, True, Titulo)
            ' In mail, the header loses its class and gets padding, and the font of the whole
            ' content container is set here.
            If Mail Then
                CabeceraDeRespuesta.Attributes.Remove("class")
                CabeceraDeRespuesta.Style("padding-top") = "10px"
                CabeceraDeRespuesta.Style("width") = "100%"
                PWProcesoPrintContenido.Style("font-family") = "arial, sans - serif"
            End If

            ' The reply form exists only in interactive modes, inside a hidden spacer cell with
            ' the id WFProcesoPrintDivRespuesta. Responder calls ProcesoPrint_DesplegarRespuesta
            ' and Cancelar calls ProcesoPrint_CancelarRespuesta, both on the client with no
            ' postback; only Aceptar is a server button.
            If Not Impresion And Not Mail Then
                Dim Desplegar As HtmlGenericControl = New HtmlGenericControl("span")
                Desplegar.Attributes("class") = " btn btn-plan navbar-btn PWPreviewResponderBtn "
                CabeceraDeRespuesta.Controls.Add(Desplegar)
                Desplegar.Attributes("onclick") = "javascript:ProcesoPrint_DesplegarRespuesta('" & aAgenda.IdAgenda & "');"
                Desplegar.Attributes("title") = cCom.GetWord("¬Responder", Nothing)
                Desplegar.InnerText = cCom.GetWord("¬Responder", Nothing)

                'Desplegar Formulario de respuesta.
                Dim EsteTDRofR As HtmlTableCell = AuxAddNewFullTcellSep(TGen, String.Empty)
                EsteTDRofR.Style("display") = "none"
                EsteTDRofR.ID = "WFProcesoPrintDivRespuesta"

                Me.TBRespuesta = New HtmlTextArea
                Me.TBRespuesta.ID = "WFProcesoPrintRespuesta"
                Me.TBRespuesta.Style("width") = "100%"
                Me.TBRespuesta.Style("display") = "block"
                Me.TBRespuesta.Style("height") = "200px"
                Me.TBRespuesta.Attributes("class") = " form-control PWTextBox  PWPreviewResponderTxt "
                EsteTDRofR.Controls.Add(Me.TBRespuesta)


                Dim DivBotoneraRespuestas As HtmlGenericControl = New HtmlGenericControl("div")
                DivBotoneraRespuestas.Style("margin") = "auto"
                DivBotoneraRespuestas.Style("text-align") = "center"
                DivBotoneraRespuestas.Style("width") = "100%"
                EsteTDRofR.Controls.Add(DivBotoneraRespuestas)


                ' Aceptar posts back to Btn_AceptarRespuesta_Click, which reads the textarea
                ' created just above in the same request.
                Dim Btn_AceptarRespuesta As Button = New Button
                Btn_AceptarRespuesta.ID = "ProcesoPrint_BtnResponder"
                Btn_AceptarRespuesta.Text = cCom.GetWord("¬Aceptar", Nothing)
                Btn_AceptarRespuesta.CssClass = " btn btn-default PWButton "
                Btn_AceptarRespuesta.Style("margin") = "5px"
                DivBotoneraRespuestas.Controls.Add(Btn_AceptarRespuesta)
                AddHandler Btn_AceptarRespuesta.Click, AddressOf Me.Btn_AceptarRespuesta_Click
                Dim Btn_CancelarRespuesta As HtmlInputButton = New HtmlInputButton
                Btn_CancelarRespuesta.Value = cCom.GetWord("¬Cancelar", Nothing)
                Btn_CancelarRespuesta.Attributes("class") = " btn btn-default PWButton "
                Btn_CancelarRespuesta.Style("margin") = "5px"
                Btn_CancelarRespuesta.Attributes("onclick") = "javascript:ProcesoPrint_CancelarRespuesta('" & aAgenda.IdAgenda & "');"
                DivBotoneraRespuestas.Controls.Add(Btn_CancelarRespuesta)

            End If

            ' With no replies there is no content table, and TRespuestas keeps its earlier value;
            ' Btn_AceptarRespuesta_Click checks that value's parents for Nothing before using it.
            If ContRespuestas = 0 Then Exit Sub
            Me.TRespuestas = AuxAddInnerTable(TGen, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), "WFProcesoPrintRespuestasContent", OpenRespuestas)
            Dim row As HtmlTableRow = New HtmlTableRow

            Me.TRespuestas.Rows.Add(row)
            If Mail Then
                Me.TRespuestas.Style("width") = "100%"
            End If
            ' The cell is created empty through AuxNewCell and then filled with the reply markup
            ' generated above.
            AuxNewCell(row, String.Empty).InnerHtml = Prev.HtmlC.ToString
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Respuestas2Html", Me, "MyBody")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after Page_Load has rendered the page with the replies as they stood before this one
    ''' was added.
    ''' </summary>
    Private Sub Btn_AceptarRespuesta_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The reply is stored first, unread for the other participants. The content is then
            ' cleared and rebuilt so the new reply appears in this same response.
            If Me.aAgenda.AddRespuesta(Me.TBRespuesta.InnerText) Then Me.aAgenda.CambiarANoVistoRestoDeParticipantes(True, False)
            ' Cleared so that the rebuilt form starts empty.
            Me.TBRespuesta.InnerText = String.Empty
            Me.PWProcesoPrintContenido.Controls.Clear()
            ' The set of rendered ids must be cleared as well, otherwise Agenda2Html would find
            ' the agenda already drawn and return without output.
            Me.pIdsDeAgendaImpresas.Clear()
            ' With True as Ultimo the rebuilt agenda gets no page break; this path rebuilds only
            ' the single agenda held in aAgenda.
            Call Me.Agenda2Html(True)
            'Los parents son:TD Respuestas -> TR Encabezado -> TR Con Respuestas
            If Not Me.TRespuestas.Parent Is Nothing AndAlso Not Me.TRespuestas.Parent.Parent Is Nothing Then
                ' Clearing display on the row that holds the reply table makes the replies visible
                ' even when the rebuilt section started collapsed, so the new reply can be seen at
                ' once.
                CType(Me.TRespuestas.Parent.Parent, HtmlControl).Style("display") = Nothing
            End If
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Btn_AceptarRespuesta_Click", Me, Me.MyBody.ID)
        End Try
    End Sub


    ''' <summary>
    ''' Crea las secciones de dades si es agenda.
    ''' </summary>
    ''' <param name="aAgenda"></param>
    ''' <param name="T"></param>
    ''' <remarks></remarks>
    Protected Sub DatosAgenda2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef T As HtmlTable)
        ' Plain agendas only; an agenda without a form gets no data section.
        Try

            If aAgenda.Formulario Is Nothing Then Exit Sub

            Call DatosFormulario2Html(aAgenda.Formulario, T)

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "DatosAgenda2Html", Me, "MyBody")
        End Try
    End Sub


    ''' <summary>
    ''' Form data section, skipped in PrimerVistazo when VISTA_PREVIA_FORMULARIO is not visible and
    ''' skipped for a missing form. Loading is staged by EstadoDecarga: header only leads to
    ''' LoadXNombre, information loaded leads to CargarEstructuraFormulario, and structure loaded
    ''' leads to CargarDatosDelformularioXId. Each check reads the state left by the step before, so
    ''' a form that arrives with only its header can pass through all three steps in one call.
    ''' </summary>
    Protected Sub DatosFormulario2Html(ByVal aFormulario As _Apunte.cCatalogFormulario, ByRef T As HtmlTable)
        If Not cCom.EsVisible("VISTA_PREVIA_FORMULARIO") And Me.Modo = cAuxProceso.eModoPresentacionProceso.PrimerVistazo Then Exit Sub
        If aFormulario Is Nothing Then Exit Sub

        If aFormulario.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.CabeceraCargada Then
            aFormulario.LoadXNombre(aFormulario.Nombre, Nothing, True, True, aAgenda.IdAgenda, String.Empty, True)
        End If

        'Cargo la estructura de campos si no está cargado.
        If aFormulario.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.InformacionCargada Then aFormulario.CargarEstructuraFormulario(False, Nothing)
        'Cargo los datos
        If aFormulario.EstadoDecarga = cCatalogFormulario.eEstadoDeCargaDelFormulario.EstructuraFormularioCargada Then aFormulario.CargarDatosDelformularioXId(aAgenda.IdAgenda, False, False, False)

        'CABECERA
        Dim Titulo As String = cCom.GetWord("¬Datos", Nothing)
        If Me.EsProceso(aAgenda) Then
            Titulo = cCom.GetWord(aFormulario.Titulo, Nothing)
        End If

        'Si hay elementos expandido por defecto.
        Call AuxAddNewFullTcellSep(T)

        ' The form name with its dots turned into underscores builds both ids: a form named
        ' Pedido.Linea gives WFProcesoPrintDatosPedido_Linea and
        ' WFProcesoPrintDatosPedido_LineaContent. The section starts open in every mode.
        Call AuxAddNewFullTcell(T, "WFProcesoPrintDatos" & aFormulario.Nombre.Replace(".", "_"), True, True, Titulo)

        Dim CCabecera As HtmlTable = AuxAddInnerTable(T, IIf(Me.Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWFondoImpresion ", " PWFondoPrimerVistazo "), _
                                                                                        "WFProcesoPrintDatos" & aFormulario.Nombre.Replace(".", "_") & "Content", True)

        'Componente que devuelve los datos del formulario.
        Dim aCampos As cCatalogProcesoCampo

        Dim Tr As HtmlTableRow = New HtmlTableRow

        For Each aCampos In aFormulario.CamposFormulario
            ' Each field has its own Try, so a failing field is logged and the remaining fields
            ' still render.
            Try
                Tr = AuxNewTableRow(CCabecera)

                'Label Titulo.
                Dim Label As String
                ' Label cleanup: after Grupo_Icono_Idioma, colons are stripped, each double
                ' asterisk becomes one and a single colon is appended. Example: Nombre:** becomes
                ' Nombre*:.
                Label = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(cCom, aCampos.Titulo)
                Label = Label.Replace(":", String.Empty)
                Label = Label.Replace("**", "*")
                AuxNewCell(Tr, Label & ":", True, IIf(Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWLabel print", " PWLabel primerVistazo"))

                'Valor
                If (TypeOf aCampos Is cCatalogProcesoCampo_Formulario) Then
                    ' A nested form field leaves its value cell empty and puts its rows in a new
                    ' full-width row below, inside a WebControls Table that CampoFormulario2Html
                    ' fills. In mail that table gets inline width and spacing instead of the table
                    ' classes.
                    Dim CampoFrm As cCatalogProcesoCampo_Formulario = CType(aCampos, cCatalogProcesoCampo_Formulario)
                    AuxNewCell(Tr, String.Empty, True)

                    'Formularios
                    Tr = AuxNewTableRow(CCabecera)
                    Dim TD As HtmlTableCell = New HtmlTableCell
                    TD.ColSpan = 2

                    'Tabla de los datos de la tabla
                    Dim TCampoExt As HtmlTable = New HtmlTable
                    TCampoExt.Style("max-width") = "100%"
                    Dim TrTCampoExt As HtmlTableRow
                    Dim TDTCampoExt As HtmlTableCell
                    TrTCampoExt = New HtmlTableRow
                    TDTCampoExt = New HtmlTableCell

                    'Tabla dentro de tabla.
                    Dim TablaDostablas As Table = New Table
                    If Mail Then
                        TablaDostablas.Style("max-width") = "100%"
                        TablaDostablas.Style("margin-bottom") = "20px"
                    Else
                        TablaDostablas.Attributes("class") = " table table-condensed PWTable"
                    End If

                    Call CampoFormulario2Html(CampoFrm, aFormulario.IdRegistroDatos, TablaDostablas)

                    TDTCampoExt.Controls.Add(TablaDostablas)
                    TrTCampoExt.Cells.Add(TDTCampoExt)
                    TCampoExt.Rows.Add(TrTCampoExt)
                    TD.Controls.Add(TCampoExt)
                    Tr.Cells.Add(TD)

                ElseIf TypeOf aCampos Is cCatalogProcesoCampo_Archivo Then
                    ' A file field is plain text in print mode or when it is empty. Otherwise the
                    ' file name is followed by a download ImageButton whose ID carries the field
                    ' name after BTNAbrirArchivo_. The button is recreated on each load, so its
                    ' click reaches ButtonAbrirArchivo_Form_Click on the postback.
                    If Impresion Or aCampos.IsNull Then
                        AuxNewCell(Tr, HttpUtility.HtmlEncode(aCampos.ToString).Replace(vbCrLf, "<br/>"), True)
                    Else
                        Dim tdc As HtmlTableCell = AuxNewCell(Tr, String.Empty, False)
                        Dim ltr As Literal = New Literal
                        ltr.Text = HttpUtility.HtmlEncode(aCampos.ToString)

                        Dim BAbrir As ImageButton = New ImageButton

                        BAbrir.ID = "BTNAbrirArchivo_" & aCampos.Nombre
                        BAbrir.ToolTip = cCom.GetWord("¬Descargar", Nothing)
                        BAbrir.ImageUrl = cAppIco.UrlIcoXNombre("actividad_archivos_download.gif", cCom)
                        BAbrir.Style("margin-left") = "5px"
                        AddHandler BAbrir.Click, AddressOf ButtonAbrirArchivo_Form_Click
                        tdc.Controls.Add(ltr)
                        tdc.Controls.Add(BAbrir)
                    End If
                Else
                    ' Other fields show their string value encoded, with CRLF line breaks turned
                    ' into br tags.
                    AuxNewCell(Tr, HttpUtility.HtmlEncode(aCampos.ToString).Replace(vbCrLf, "<br/>"), True)
                End If

            Catch ex As Exception
                Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "DatosFormulario2Html", Me, "MyBody")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Descarga el archivo de un campo del formulario.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub ButtonAbrirArchivo_Form_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Try
            'Determino el Id del archivo.
            Dim aIdCsm As String = CType(sender, ImageButton).ID.Replace("BTNAbrirArchivo_", String.Empty)

            ' The form is chosen the same way as during rendering: the current phase's form for a
            ' process, and the agenda's own form otherwise.
            Dim aFormulario As cCatalogFormulario = Me.DeterminarFormulario()
            If aFormulario Is Nothing Then Exit Sub

            cUtilForm.DownloadFileFromCampo(cCom, Me, aFormulario, aAgenda.IdAgenda, aIdCsm)
        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "ButtonAbrirArchivo_Form_Click", Me, Me.MyBody.ID)
        End Try
    End Sub

    ''' <summary>
    ''' A value of the form Prefix|Name is translated from the part after the bar only; any other
    ''' value, including one with more than one bar, is translated whole. Example: Tabla|Importe
    ''' gives the translation of Importe.
    ''' </summary>
    Private Function pAuxGenColumna(ByVal Cad As String) As String
        Dim Valores As String() = cUtilCadena.Split(Cad, "|")
        If Valores.Length = 2 Then
            Return cCom.GetWord(Valores(1), Nothing)
        Else
            Return cCom.GetWord(Cad, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Uses the same split as pAuxGenColumna. The header passes the column name wrapped in
    ''' &amp;nbsp;, so when there is a bar the leading &amp;nbsp; lands in the dropped part:
    ''' &amp;nbsp;Tabla|Importe&amp;nbsp; gives the translation of Importe&amp;nbsp;.
    ''' </summary>
    Private Function pAuxGenTitulo(ByVal Cad As String) As String
        Dim Valores As String() = cUtilCadena.Split(Cad, "|")
        If Valores.Length = 2 Then
            Return cCom.GetWord(Valores(1), Nothing)
        Else
            Return cCom.GetWord(Cad, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Cell text goes through four steps: the icon marker is removed, the table value is extracted,
    ''' special characters are converted for HTML, and the result is translated. It is then assigned
    ''' to TableCell.Text, which renders it without further encoding.
    ''' </summary>
    Private Function pPrepararTextoColumna(ByVal Cad As String) As String
        Cad = cUtilCaracteresEspeciales.QuitarIndicadorDeIcono(Cad)
        Cad = cUtilCaracteresEspeciales.ExtraerValorParaTablaCamposFormularios(Cad)
        Cad = cUtilCadena.CambiarCaracteresEspecialesHtmlAlert(Cad)
        Return cCom.GetWord(Cad, Nothing)
    End Function

    ''' <summary>
    ''' Renders the rows of a nested form field as a table. The cursor comes from
    ''' ObtenerRowsParaMostrarTabla_ for the given record; a cursor that is Nothing or empty leaves
    ''' TableCampoForm without rows.
    ''' </summary>
    Protected Sub CampoFormulario2Html(ByVal C As _Apunte.cCatalogProcesoCampo_Formulario, ByVal IdRegistroDatos As String, ByVal TableCampoForm As Table)
        If C Is Nothing Then Exit Sub

        Dim CsmRowsCursor As cSelect_ = _
                                        C.ObtenerRowsParaMostrarTabla_(IdRegistroDatos, False, "", 0)

        Dim CsmDatos As cDatoProcesoFormulario = C.MiDatoProcesoFormulario

        Dim index As Integer = 0

        If Not CsmRowsCursor Is Nothing Then
            'Recorrer el cursor de los campos que se tienen q mostrar
            CsmRowsCursor.MoveFirst()
            If CsmRowsCursor.EOF Then Exit Sub 'Si el cursor está vacío salgo

            'HEAD
            Dim rowHead As WebControls.TableHeaderRow = New WebControls.TableHeaderRow
            rowHead.Attributes("class") = IIf(Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWTableHeader print ", " PWTableHeader primerVistazo ")

            ' The header and every data row apply the same two skips, so the columns stay aligned:
            ' column 0, the id, and any column whose key names a field that is itself a nested
            ' form.
            For Each Col As Data.DataColumn In CsmRowsCursor.DataTable.Columns
                If CsmRowsCursor.DataTable.Columns.IndexOf(Col) = 0 Then
                    'La primera columna es el id, y no se muestra
                    Continue For
                End If

                'Si es un campo externo, no tiene '_' the Tablename
                Dim Clave As String = pAuxGenColumna(Col.ColumnName)
                If CsmDatos.Campos(False).Contains(Clave) AndAlso TypeOf CsmDatos.Campos(False)(Clave) Is cCatalogProcesoCampo_Formulario Then
                    'Es una columna del formulario externo, no la muestro y la salto porque la muestro en otra tabla a parte
                    Continue For
                End If


                Dim TC As WebControls.TableHeaderCell = cUtilMisc.NewHCell(pAuxGenTitulo("&nbsp;" & Col.ColumnName & "&nbsp;"), "", " PWTableCellHeader ")
                TC.Style("white-space") = "nowrap"
                rowHead.Cells.Add(TC)


            Next
            TableCampoForm.Rows.Add(rowHead)


            ' Row limit: the configured page size, 50 when unset, lowered to the field's own
            ' TamanioDePagina when that is smaller. Example: a configured 50 and a TamanioDePagina
            ' of 20 show at most 20 rows.
            Dim numFormFields As Integer = cCom.Get_ConfigValue2LongValue("CONFIG_CAMPOFORMULARIO_PAGINACION", 50)
            If C.TamanioDePagina < numFormFields Then numFormFields = C.TamanioDePagina

            While Not CsmRowsCursor.EOF
                Dim TR As WebControls.TableRow = New WebControls.TableRow
                TR.Attributes("class") = IIf(Modo = cAuxProceso.eModoPresentacionProceso.Impresion, " PWTrableRow print ", " PWTableRow primerVistazo ")

                For Each Col As Data.DataColumn In CsmRowsCursor.DataTable.Columns
                    If CsmRowsCursor.DataTable.Columns.IndexOf(Col) = 0 Then
                        'La primera columna es el id, y no se muestra
                        Continue For
                    End If
                    'Si es un campo externo, no tiene '_' the Tablename
                    Dim Clave As String = pAuxGenColumna(Col.ColumnName)

                    If CsmDatos.Campos(False).Contains(Clave) AndAlso TypeOf CsmDatos.Campos(False)(Clave) Is cCatalogProcesoCampo_Formulario Then
                        'Es una columna del formulario externo, no la muestro y la salto porque la muestro en otra tabla a parte
                        Continue For
                    End If

                    Dim TD As WebControls.TableCell = New WebControls.TableCell
                    TD.CssClass = " PWTableCell "
                    TD.Text = pPrepararTextoColumna(CsmRowsCursor.Campo(Col.ColumnName).ToString)
                    ' Values of 52 characters or fewer are kept on one line; longer ones may wrap.
                    If TD.Text.Length <= 52 Then TD.Style("white-space") = "nowrap"


                    TR.Cells.Add(TD)

                Next
                TableCampoForm.Rows.Add(TR)
                index = index + 1
                CsmRowsCursor.MoveNext()
                ' The limit is tested after a row has been added, so at least one row is shown
                ' whenever the cursor has data.
                If index >= numFormFields Then Exit While
            End While
            ' Here the mail table styling is applied only for the mail rendering.
            If Me.Mail Then
                cAuxProceso.Preview_TableStyleForMailIt(TableCampoForm)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Determina el formulario cargado, y si no hay formulario, nada.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function DeterminarFormulario() As cCatalogFormulario
        ' Returns Nothing when there is no agenda, or when a process has no current phase.
        If aAgenda Is Nothing Then
            Return Nothing
        ElseIf Not aAgenda.Proceso Is Nothing Then
            If aAgenda.Proceso.CatalogFase(False) Is Nothing Then
                Return Nothing
            Else
                Return aAgenda.Proceso.CatalogFase(False).Formulario
            End If
        Else
            Return aAgenda.Formulario
        End If
    End Function

    ''' <summary>
    ''' Process agendas take their form from the current phase. An empty row is added to T before
    ''' the form section; when there is no current phase, nothing is added.
    ''' </summary>
    Protected Sub DatosProceso2Html(ByRef aAgenda As _Apunte.cAgenda, ByRef T As HtmlTable)
        Try

            If aAgenda Is Nothing Then Exit Sub
            If aAgenda.Proceso Is Nothing Then Exit Sub

            Dim Tr As HtmlTableRow = New HtmlTableRow

            If aAgenda.Proceso.CatalogFase(False) Is Nothing Then Exit Sub
            Tr = AuxNewTableRow(T)
            Call DatosFormulario2Html(aAgenda.Proceso.CatalogFase(False).Formulario, T)

        Catch ex As Exception
            Call cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "DatosProceso2Html", Me, "MyBody")
        End Try
    End Sub

    Protected Sub ImageButtonImprimir_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

    End Sub

    Private Sub WFProcesoPrint_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
    End Sub

    ''' <summary>
    ''' Runs at the end of every request, postbacks included, and passes cCom and the session to
    ''' SalirDeLaPagina.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Call cUtilMisc.SalirDeLaPagina(cCom, Session)
    End Sub

    ''' <summary>
    ''' Dispatches on the runtime type to the HtmlControl or the WebControl overload. Other
    ''' controls, such as literals, are neither cleared nor walked, so their children are not
    ''' visited.
    ''' </summary>
    Protected Sub RecursiveClear(ByVal C As Control)
        If TypeOf C Is HtmlControls.HtmlControl Then
            RecursiveClear(CType(C, HtmlControls.HtmlControl))
        ElseIf TypeOf C Is WebControls.WebControl Then
            RecursiveClear(CType(C, WebControls.WebControl))
        End If
    End Sub


    ''' <summary>
    ''' Elimina las clases y nombre de fuente del HTML, tomados como parametros.
    ''' </summary>
    ''' <param name="C"></param>
    ''' <remarks></remarks>
    Dim Cls As Collection = New Collection
    ''' <summary>
    ''' Collects each non-empty class name into the page-level Cls collection, keyed by the name so
    ''' that each appears once, then removes the class attribute and recurses into the children.
    ''' Example: the class " PWLabel print " adds PWLabel and print; the empty tokens produced by
    ''' the spaces are skipped.
    ''' </summary>
    Protected Sub RecursiveClear(ByVal C As HtmlControls.HtmlControl)
        Dim Clases As String = C.Attributes("class")

        If cUtilCadena.IsNotNull(Clases) Then
            Dim Partes As String() = Clases.Split(" "c)
            For Each Cls_ As String In Partes
                If cUtilCadena.IsNull(Cls_) Then Continue For
                If Not Cls.Contains(Cls_) Then Cls.Add(Cls_, Cls_)
            Next
            C.Attributes.Remove("class")
        End If

        For Each C_ As Control In C.Controls
            RecursiveClear(C_)
        Next

    End Sub

    ''' <summary>
    ''' Works like the HtmlControl overload but reads CssClass, which is then set to empty.
    ''' </summary>
    Protected Sub RecursiveClear(ByVal C As WebControls.WebControl)
        If cUtilCadena.IsNotNull(C.CssClass) Then
            Dim Partes As String() = C.CssClass.Split(" "c)
            For Each Cls_ As String In Partes
                If cUtilCadena.IsNull(Cls_) Then Continue For
                If Not Cls.Contains(Cls_) Then Cls.Add(Cls_, Cls_)
            Next
            C.CssClass = String.Empty
        End If

        For Each C_ As Control In C.Controls
            RecursiveClear(C_)
        Next

    End Sub

    ''' <summary>
    ''' Runs after Page_Load has already rendered the page, so it flips ParticipanteActual.Marca,
    ''' discards the rendered content and rebuilds it, which lets the toolbar show the new state. It
    ''' is reached only from the hidden button, and CrearBotonera creates that button only when
    ''' ParticipanteActual exists.
    ''' </summary>
    Protected Sub Marca(ByVal sender As Object, ByVal e As EventArgs)
        'Entramos aqui cuando queremos Marcar o desmarcar el favorito.
        Me.aAgenda.ParticipanteActual.Marca = Not Me.aAgenda.ParticipanteActual.Marca
        Me.PWProcesoPrintContenido.Controls.Clear()
        Me.pIdsDeAgendaImpresas.Clear()
        Call Me.Agenda2Html(True)
    End Sub

    ''' <summary>
    ''' Flips Visto, calls MarcarcomoVisto with the new value and rebuilds the content as Marca
    ''' does. Page_Load calls MarcarcomoVisto only on the first load, so it does not reset the value
    ''' on this postback.
    ''' </summary>
    Protected Sub Visto(ByVal sender As Object, ByVal e As EventArgs)
        'Entramos aqui cuando queremos marcar/desmarcar como Visto
        Me.aAgenda.ParticipanteActual.Visto = Not Me.aAgenda.ParticipanteActual.Visto
        cAuxProceso.MarcarcomoVisto(Me.aAgenda, Me, Me.aAgenda.ParticipanteActual.Visto)
        Me.PWProcesoPrintContenido.Controls.Clear()
        Me.pIdsDeAgendaImpresas.Clear()
        Call Me.Agenda2Html(True)
    End Sub

    ''' <summary>
    ''' Opens the agenda with print=1 in a window named Preview plus its id, after calling
    ''' CrearCredencial for that URL, so the new page prints itself on load; then it adds a
    ''' ProcesoPrint_collapse call for this agenda to the current page.
    ''' </summary>
    Protected Sub MandarAImprimir(ByVal sender As Object, ByVal e As EventArgs)
        Dim aURL As String = "./WFProcesoPrint.aspx?id=" & aAgenda.IdAgenda & "&print=1"

        cCom.CrearCredencial(aURL, "")

        cUtilMisc.AbrirVentana_(Me, aURL, "Preview" & aAgenda.IdAgenda, "")
        Me.MyBody.Controls.Add(cUtilMisc.fAux_Script("ProcesoPrint_collapse('" & aAgenda.IdAgenda & "');"))
    End Sub

    ''' <summary>
    ''' Used for print=2 pages: instead of a credential, cToken.CrearToken wraps an action string
    ''' holding the agenda id, and deftk.aspx receives the token as tk in a new window with the same
    ''' Preview name.
    ''' </summary>
    Protected Sub MandarAImprimirConToken(ByVal sender As Object, ByVal e As EventArgs)
        Dim Accion As String = "[@VALMELORFunc!OpenPreview(" & aAgenda.IdAgenda & ",1)]"
        Dim aToken As String = _Apunte.cToken.CrearToken(cCom, cCom.MiContratoId.ToString, _Apunte.cToken.TiposDeAutenticacion.SinCredencial, False, True, 1, 1, Nothing, Nothing, Accion)

        Dim URL As String = "./deftk.aspx?tk=" & aToken
        cUtilMisc.AbrirVentana_(Me, URL, "Preview" & aAgenda.IdAgenda, "")
    End Sub

    ''' <summary>
    ''' Same as MandarAImprimir but without the print parameter, so the new window opens in
    ''' PaginaSimple mode with its open and close buttons.
    ''' </summary>
    Protected Sub Abrir(ByVal sender As Object, ByVal e As EventArgs)
        Dim aURL As String = "./WFProcesoPrint.aspx?id=" & aAgenda.IdAgenda

        cCom.CrearCredencial(aURL, "")
        cUtilMisc.AbrirVentana_(Me, aURL, "Preview" & aAgenda.IdAgenda, "")
        Me.MyBody.Controls.Add(cUtilMisc.fAux_Script("ProcesoPrint_collapse('" & aAgenda.IdAgenda & "');"))
    End Sub
End Class
