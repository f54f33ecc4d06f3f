Partial Public Module cUtilMisc

    ''' <summary>A script element to add to the page (Id names it, so that a page can tell whether it is there).</summary>
    Public Function fAux_Script(ByVal Script As String, Optional ByVal Id As String = Nothing) As Control
        Dim S As New HtmlGenericControl("script") With {.InnerHtml = Script}
        S.Attributes("type") = "text/javascript"
        If Id IsNot Nothing Then S.ID = Id
        Return S
    End Function

    ''' <summary>A script element that loads a file (for the page's head).</summary>
    Public Function fAux_HeaderScript(ByVal Url As String, ByVal Sesion As String, Optional ByVal Id As String = Nothing) As Control
        Dim S As New HtmlGenericControl("script")
        S.Attributes("type") = "text/javascript"
        S.Attributes("src") = Url
        If Id IsNot Nothing Then S.ID = Id
        Return S
    End Function

    ''' <summary>Finds a control by id anywhere below Raiz; Nothing when none.</summary>
    Public Function MyFindControl(ByVal Raiz As Control, ByVal Id As String) As Control
        If Raiz Is Nothing Then Return Nothing
        If Raiz.ID = Id Then Return Raiz
        For Each Hijo As Control In Raiz.Controls
            Dim C As Control = MyFindControl(Hijo, Id)
            If C IsNot Nothing Then Return C
        Next
        Return Nothing
    End Function

    Private Function VersionExplorer(ByVal Pagina As Object) As Integer
        Dim Agente As String = CType(Pagina, Page).Request.UserAgent & ""
        Dim M As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Agente, "MSIE (\d+)")
        Return If(M.Success, CInt(M.Groups(1).Value), Integer.MaxValue)
    End Function

    Public Function EsExplorer8_O__Menor(ByVal Pagina As Object) As Boolean
        Return VersionExplorer(Pagina) <= 8
    End Function

    Public Function EsExplorer9_O__Menor(ByVal Pagina As Object) As Boolean
        Return VersionExplorer(Pagina) <= 9
    End Function

    Public Function IsAsyncronusPostback(ByVal Pagina As Page) As Boolean
        Dim Sm As ScriptManager = ScriptManager.GetCurrent(Pagina)
        Return Sm IsNot Nothing AndAlso Sm.IsInAsyncPostBack
    End Function

    ''' <summary>Logs an exception and leaves the page for the start page, which shows it.</summary>
    Public Sub LogExcepcionYRedirect(ByVal Control As Control, ByVal ex As Exception, ByVal Com As cComunArea, ByVal Origen As String, ByVal Pagina As Page)
        If TypeOf ex Is Threading.ThreadAbortException Then Exit Sub
        If Com IsNot Nothing Then Com.Log(ex.Message, "ERROR", Nothing, Origen)
        MensajeRedirect(ex.Message, Pagina.Response, Pagina.Session, String.Empty)
    End Sub

    ''' <summary>Logs an exception and shows it; with Mostrar False it is only logged.</summary>
    Public Sub TrataExcepcion(ByVal Pagina As Page, ByVal ex As Exception, ByVal Com As cComunArea, ByVal Origen As String, ByVal Mostrar As Boolean)
        If Mostrar Then LogExcepcionYAlert(Pagina, ex, Com, Origen, Pagina, "MyBody") Else Com.Log(ex.Message, "ERROR", Nothing, Origen)
    End Sub

    ''' <summary>Adds where an exception went through to its data, for the log.</summary>
    Public Sub AddInfo2Exception(ByVal Pagina As Page, ByVal ex As Exception, ByVal Origen As String)
        ex.Data("Origen") = Origen & " " & ex.Data("Origen")
    End Sub

    Public Sub LogError(ByVal Com As cComunArea, ByVal Mensaje As String)
        Com.Log(Mensaje, "ERROR")
    End Sub

    ''' <summary>Keeps a script (a message) for the next page to run.</summary>
    Public Sub MensajeParaLaSiguientePagina(ByVal Script As String, ByVal Sesion As HttpSessionState)
        Sesion(SESION_MENSAJE) = Script
    End Sub

    ''' <summary>Opens a URL, with a credential, in a window of its own.</summary>
    Public Sub AbrirVentanaCapada2_Concredencial(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal Url As String, ByVal Titulo As String, ByVal Caracteristicas As String)
        AbrirVentana_ConCredencial(Com, Pagina, Url, String.Empty, Caracteristicas)
    End Sub

    ''' <summary>A drop-down list of the times of day every half hour; each sets the input named [SUSTITUIRXCONTROL].</summary>
    Public Function Util_HorarioList(ByVal Com As cComunArea) As String
        Dim Html As New Text.StringBuilder("<ul class='dropdown-menu PWHorario'>")
        For Minutos As Integer = 0 To 23 * 60 + 30 Step 30
            Dim Hora As String = (Minutos \ 60).ToString("00") & ":" & (Minutos Mod 60).ToString("00")
            Html.Append("<li><a href='#' onclick=""$('#[SUSTITUIRXCONTROL]').val('" & Hora & "').change(); return false;"">" & Hora & "</a></li>")
        Next
        Return Html.Append("</ul>").ToString
    End Function

    ''' <summary>The script that turns an input into a date picker in the user's date format.</summary>
    Public Function Script_Para_ActivarDatepicker(ByVal Com As cComunArea, ByVal Id As String) As String
        Return "$(function(){ if ($.fn.datepicker) $('#" & Id & "').datepicker({dateFormat:'dd/mm/yy'}); });"
    End Function

    ''' <summary>Adds the input-mask library to the page.</summary>
    Public Sub faux_AddMaskLibrary(ByVal Pagina As Page)
        Pagina.ClientScript.RegisterClientScriptInclude(GetType(cComunArea), "mask", Pagina.ResolveUrl("~/JsLibs/jquery-mask/jquery.mask.min.js"))
    End Sub

    ''' <summary>Adds a time input (hh:mm) with its half-hour list to a container.</summary>
    Public Sub Util_CrearTimeControl(ByVal Contenedor As Control, ByVal Id As String, ByVal Valor As String, ByVal Pagina As Page, ByVal Com As cComunArea)
        Dim Caja As New HtmlInputText With {.ID = Id, .Value = Valor}
        Caja.Attributes("class") = "form-control PWTextBox"
        Caja.Attributes("data-toggle") = "dropdown"
        Dim Div As New HtmlGenericControl("div")
        Div.Attributes("class") = "dropdown"
        Div.Controls.Add(Caja)
        Div.Controls.Add(New LiteralControl(Util_HorarioList(Com).Replace("[SUSTITUIRXCONTROL]", Id)))
        Contenedor.Controls.Add(Div)
    End Sub

#Region "Celdas de tabla"
    ''' <summary>A cell of an HTML table (td or th) with its text, a width and a class.</summary>
    Public Function NewHtmlCell(ByVal Texto As String, ByVal Ancho As String, ByVal Clase As String, ByVal Etiqueta As String) As HtmlTableCell
        Dim C As New HtmlTableCell(Etiqueta) With {.InnerText = Texto}
        C.Attributes("class") = Clase
        If cUtilCadena.IsNotNull(Ancho) Then C.Width = Ancho
        Return C
    End Function

    ''' <summary>A table cell holding HTML, with a width and a class.</summary>
    Public Function NewCell(ByVal Html As String, ByVal Ancho As String, ByVal Clase As String) As TableCell
        Return Celda(New TableCell, Html, Ancho, Clase)
    End Function

    ''' <summary>A header cell holding HTML, with a width and a class.</summary>
    Public Function NewHCell(ByVal Html As String, ByVal Ancho As String, ByVal Clase As String) As TableHeaderCell
        Return Celda(New TableHeaderCell, Html, Ancho, Clase)
    End Function

    Private Function Celda(Of T As TableCell)(ByVal C As T, ByVal Html As String, ByVal Ancho As String, ByVal Clase As String) As T
        C.Text = Html
        C.CssClass = Clase
        If cUtilCadena.IsNotNull(Ancho) Then C.Style("width") = Ancho
        Return C
    End Function
#End Region

#Region "Zonas horarias"
    Private Function Convertir(ByVal Fecha As cCIBFecha, ByVal Com As cComunArea, ByVal Origen As TimeZoneInfo, ByVal Destino As TimeZoneInfo) As cCIBFechaHora
        If Fecha Is Nothing OrElse Fecha.IsNothing Then Return New cCIBFechaHora
        If Not Com.Habilitado("CONFIG_TIMEZONE") Then Return New cCIBFechaHora(Fecha)
        Return New cCIBFechaHora(TimeZoneInfo.ConvertTime(DateTime.SpecifyKind(Fecha.Fecha, DateTimeKind.Unspecified), Origen, Destino))
    End Function

    ''' <summary>A date and time of the system's time zone in the user's (when CONFIG_TIMEZONE is on).</summary>
    Public Function TimezoneSistema_A_TimeZoneUsuario(ByVal Fecha As cCIBFecha, ByVal Com As cComunArea) As cCIBFechaHora
        Return Convertir(Fecha, Com, Com.TimeZoneSistema, Com.TimeZoneUsuario)
    End Function

    ''' <summary>A date and time of the user's time zone in the system's (when CONFIG_TIMEZONE is on).</summary>
    Public Function TimeZoneUsuario_A_TimezoneSistema(ByVal Fecha As cCIBFecha, ByVal Com As cComunArea) As cCIBFechaHora
        Return Convertir(Fecha, Com, Com.TimeZoneUsuario, Com.TimeZoneSistema)
    End Function
#End Region
End Module
