''' <summary>What every page does: prepare itself for the signed-in user, show messages and open windows.</summary>
Public Module cUtilMisc

    Public Enum TooltipPosition
        Bottom = 0
        top = 1
        Right = 2
    End Enum

    Private Const SESION_PREFERENCIAS As String = "PreferenciasDeUsuario"
    Private Const SESION_MENSAJE As String = "UltimoMensaje"

    ''' <summary>The user's context kept in the session (made from the intranet login on the first request), its connection open.</summary>
    Public Function ContextoDeSesion(ByVal Contexto As HttpContext) As cComunArea
        Dim Com As cComunArea = TryCast(Contexto.Session(cComunArea.SESION), cComunArea)
        If Com Is Nothing Then
            Com = New cComunArea(Contexto.Request.ServerVariables("REMOTE_USER"))
            Contexto.Session(cComunArea.SESION) = Com
        End If
        Com.BaseDatos.ReAbrir()
        Return Com
    End Function

    ''' <summary>
    ''' Prepares a page: the user's context from the session (made from the intranet login on the
    ''' first request), the preferences, the head's standard controls and the page's script.
    ''' With ConUsuarioObligatorio, a login that is no active employee is answered 403.
    ''' </summary>
    Public Function PrepararPagina_(ByVal Pagina As Page, ByRef Preferencias As cPreferenciasDeUsuario, ByVal ConCabecera As Boolean, ByVal FicheroJS As String,
                                    ByVal Navegar As Boolean, ByVal ModoExcel As Boolean, ByVal ConModales As Boolean, ByVal Reservado As Integer, ByVal ConUsuarioObligatorio As Boolean) As cComunArea
        Dim Sesion As HttpSessionState = Pagina.Session
        Dim Com As cComunArea = ContextoDeSesion(HttpContext.Current)
        If ConUsuarioObligatorio AndAlso Not Com.ConUsuario Then
            Sesion.Remove(cComunArea.SESION)
            Pagina.Response.StatusCode = 403
            Pagina.Response.Write(HttpUtility.HtmlEncode(Com.GetWord("¬Usuario no autorizado", Nothing)))
            Pagina.Response.End()
        End If
        Preferencias = TryCast(Sesion(SESION_PREFERENCIAS), cPreferenciasDeUsuario)
        If Preferencias Is Nothing Then Preferencias = New cPreferenciasDeUsuario : Sesion(SESION_PREFERENCIAS) = Preferencias
        If ModoExcel Then Return Com

        Dim Meta As HtmlMeta = TryCast(Pagina.FindControl("MiXUACOMPATIBLE"), HtmlMeta)
        If Not Meta Is Nothing Then Meta.HttpEquiv = "X-UA-Compatible" : Meta.Content = "IE=edge"
        Dim Favicon As HtmlLink = TryCast(Pagina.FindControl("MyFavicon"), HtmlLink)
        If Not Favicon Is Nothing Then Favicon.Href = cAppIco.UrlIcoXNombre("favicon.ico", Com) : Favicon.Attributes("rel") = "shortcut icon"
        Dim Estilo As HtmlLink = TryCast(Pagina.FindControl("MyStylesheet"), HtmlLink)
        If Not Estilo Is Nothing Then Estilo.Href = Pagina.ResolveUrl("~/Estilos/Estilos.css") : Estilo.Attributes("rel") = "stylesheet"
        Dim Cs As ClientScriptManager = Pagina.ClientScript
        ' jQuery UI before Bootstrap, so that Bootstrap's tooltip and button stay in place (autocomplete,
        ' date picker). In the head when there is one, so that the scripts a page adds there find them.
        Dim Librerias() As String = {"~/JsLibs/jquery/jquery.min.js", "~/JsLibs/jquery-ui/jquery-ui.min.js", "~/JsLibs/bootstrap/js/bootstrap.min.js"}
        For i As Integer = 0 To Librerias.Length - 1
            If Pagina.Header Is Nothing Then
                Cs.RegisterClientScriptInclude(GetType(cComunArea), Librerias(i), Pagina.ResolveUrl(Librerias(i)))
            Else
                Pagina.Header.Controls.AddAt(i, fAux_HeaderScript(Pagina.ResolveUrl(Librerias(i)), Pagina.Session.SessionID))
            End If
        Next
        If Not Pagina.Header Is Nothing Then
            ' What the head holds is set again on every request; kept out of the view state, the
            ' controls added here shift no saved state onto the page's own head controls.
            Pagina.Header.EnableViewState = False
            Dim Bootstrap As New HtmlLink With {.Href = Pagina.ResolveUrl("~/JsLibs/bootstrap/css/bootstrap.min.css")}
            Bootstrap.Attributes("rel") = "stylesheet"
            Pagina.Header.Controls.AddAt(0, Bootstrap)
            Dim JqueryUi As New HtmlLink With {.Href = Pagina.ResolveUrl("~/JsLibs/jquery-ui/jquery-ui.min.css")}
            JqueryUi.Attributes("rel") = "stylesheet"
            Pagina.Header.Controls.AddAt(0, JqueryUi)
        End If
        If cUtilCadena.IsNotNull(FicheroJS) AndAlso FicheroJS.EndsWith(".js") Then Cs.RegisterClientScriptInclude(GetType(cComunArea), "pagina", Pagina.ResolveUrl(FicheroJS))
        Return Com
    End Function

    ''' <summary>Applies the application's configuration to the page: its title.</summary>
    Public Sub AplicarconfiguracionPagina(ByVal Com As cComunArea, ByVal Pagina As Page)
        If Not Pagina.Header Is Nothing AndAlso cUtilCadena.IsNull(Pagina.Title) Then Pagina.Title = Com.GetWord(Com.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION"), Nothing)
    End Sub

    Public Function CalcularTituloDePagina(ByVal Com As cComunArea, ByVal Titulo As String) As String
        Return Com.GetWord(Com.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION"), Nothing) & " - " & Com.GetWord(Titulo, Nothing)
    End Function

    ''' <summary>Leaves the page: the context stays in the session, its connection is closed.</summary>
    Public Sub SalirDeLaPagina(ByVal Com As cComunArea, ByVal Sesion As HttpSessionState)
        If Com Is Nothing Then Exit Sub
        Sesion(cComunArea.SESION) = Com
        Com.BaseDatos.Cerrar()
    End Sub

    Public Function URLRelativa(ByVal Request As HttpRequest) As String
        Return "./" & IO.Path.GetFileName(Request.Url.AbsolutePath) & Request.Url.Query
    End Function

    ''' <summary>The p1..p10 values of a repository page's URL, joined as its session key appends them.</summary>
    Public Function ParametrosDeRepositorio(ByVal Url As String) As String
        Dim Parametros As Specialized.NameValueCollection = HttpUtility.ParseQueryString(Url.Substring(Url.IndexOf("?") + 1))
        Dim Resultado As String = String.Empty
        For i As Integer = 1 To 10
            Resultado &= Parametros("p" & i.ToString)
        Next
        Return Resultado
    End Function

#Region "Mensajes"
    ''' <summary>The text as the body of a JavaScript string in single quotes.</summary>
    Public Function Cadena2Alert(ByVal Texto As String) As String
        Dim s As String = cUtilCadena.Str2JavascriptParametro(Texto, "'")
        Return s.Substring(1, s.Length - 2)
    End Function

    ''' <summary>Registers a script that runs when the page has loaded.</summary>
    Public Sub fAux_Script(ByVal Pagina As Page, ByVal Script As String, Optional ByVal Clave As String = Nothing)
        If Clave Is Nothing Then Clave = "s" & Script.GetHashCode.ToString
        Pagina.ClientScript.RegisterStartupScript(GetType(cComunArea), Clave, "$(function(){" & Script & "});", True)
    End Sub

    ''' <summary>Shows a message box on the page.</summary>
    Public Sub sMensajeAlert(ByVal Mensaje As String, ByVal Titulo As String, ByVal Tipo As cApunteGen.eTiposDeAlert, ByVal Pagina As Page, ByVal IdBody As String)
        fAux_Script(Pagina, "alert('" & Cadena2Alert(If(cUtilCadena.IsNull(Titulo), String.Empty, Titulo & ": ") & Mensaje) & "');")
    End Sub

    ''' <summary>Logs an error and shows it to the user.</summary>
    Public Sub LogErrorYAlert(ByVal Control As Control, ByVal Mensaje As String, ByVal Com As cComunArea, ByVal Origen As Object, ByVal Pagina As Page, ByVal IdBody As String)
        If Not Com Is Nothing Then Com.Log(Mensaje, "ERROR", Nothing, CStr(Origen))
        sMensajeAlert(If(Com Is Nothing, Mensaje, Com.GetWord(Mensaje, Nothing)), "Error", cApunteGen.eTiposDeAlert.ERROR, Pagina, IdBody)
    End Sub

    ''' <summary>Logs an exception and shows it to the user; the end of a redirected response is no error.</summary>
    Public Sub LogExcepcionYAlert(ByVal Control As Control, ByVal ex As Exception, ByVal Com As cComunArea, ByVal Origen As String, ByVal Pagina As Page, Optional ByVal IdBody As String = "MyBody")

        If TypeOf ex Is Threading.ThreadAbortException Then Exit Sub
        LogErrorYAlert(Control, ex.Message, Com, Origen, Pagina, IdBody)
    End Sub

    ''' <summary>Runs a script once the page has loaded.</summary>
    Public Sub AniadirScriptEnOnload(ByVal Pagina As Page, ByVal Script As String)
        Pagina.ClientScript.RegisterStartupScript(GetType(cComunArea), Script, "$(function(){ " & Script.Replace("javascript:", String.Empty) & " });", True)
    End Sub

    ''' <summary>A tree node's text cut to a line's length (the rest as "...").</summary>
    Public Function pAuxPreparaTextoArbol(ByVal Texto As String, ByVal MaximoPorLinea As Integer, ByVal Reservado As Boolean) As String
        If Texto Is Nothing OrElse Texto.Length <= MaximoPorLinea Then Return Texto
        Return Texto.Substring(0, MaximoPorLinea) & "..."
    End Function

    ''' <summary>Logged errors of this request that are still to be shown.</summary>
    Public Sub MostrarAvisoErroresPagina(ByVal Com As cComunArea, ByVal Pagina As Page)
    End Sub

    ''' <summary>
    ''' Keeps a message for the next page and redirects to the start page, which shows it. The
    ''' callers pass their own page's name, or none, as PaginaOrigen: it is no destination.
    ''' </summary>
    Public Sub MensajeRedirect(ByVal Mensaje As String, ByVal Response As HttpResponse, ByVal Sesion As HttpSessionState, Optional ByVal PaginaOrigen As String = "",
                               Optional ByVal TerminarRespuesta As Boolean = True, Optional ByVal Reservado As Integer = 0, Optional ByVal Reservado2 As Boolean = False)
        ' Under Mono the page may run on after Response.End when a Catch swallows its abort: the
        ' first redirect of a response keeps its destination and message.
        If Response.IsRequestBeingRedirected Then Exit Sub
        Sesion(SESION_MENSAJE) = " alert('" & Cadena2Alert(Mensaje) & "');"
        Response.Redirect("~/WFInicioform.aspx", TerminarRespuesta)
    End Sub

    ''' <summary>Shows the message the previous page left for this one.</summary>
    Public Sub EjecutarMensajeDeAnteriorPagina(ByVal Sesion As HttpSessionState, ByVal Body As Control)
        Dim Script As String = TryCast(Sesion(SESION_MENSAJE), String)
        If cUtilCadena.IsNull(Script) Then Exit Sub
        Sesion.Remove(SESION_MENSAJE)
        fAux_Script(Body.Page, Script)
    End Sub
#End Region

#Region "Ventanas"
    Public Sub AbrirVentana_(ByVal Pagina As Page, ByVal Url As String, ByVal Nombre As String, ByVal Caracteristicas As String)
        fAux_Script(Pagina, "window.open(" & cUtilCadena.Str2JavascriptParametro(Url) & "," & cUtilCadena.Str2JavascriptParametro(Nombre) & "," & cUtilCadena.Str2JavascriptParametro(Caracteristicas) & ");")
    End Sub

    Public Sub AbrirVentana_ConCredencial(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal Url As String, ByVal Nombre As String, ByVal Caracteristicas As String)
        AbrirVentana_(Pagina, Com.CrearCredencial(Url, String.Empty), Nombre, Caracteristicas)
    End Sub

    ''' <summary>Script that asks for confirmation, then clicks the control with that id.</summary>
    Public Function ConfirmAnGoXId(ByVal Com As cComunArea, ByVal Pregunta As String, ByVal Titulo As String, ByVal Tipo As cApunteGen.eTiposDeAlert, ByVal IdControl As String,
                                   Optional ByVal Reservado As Object = Nothing, Optional ByVal ConReturn As Boolean = True) As String
        Return "if(confirm('" & Cadena2Alert(Com.GetWord(Pregunta, Nothing)) & "')){$('#" & IdControl & "').click();}" & If(ConReturn, "return false;", String.Empty)
    End Function

    ''' <summary>As ConfirmAnGoXId, asking only when the hidden field IdTocado holds unsaved changes.</summary>
    Public Function ConfirmarCambiosAntesDeEjecutarXId(ByVal Com As cComunArea, ByVal IdTocado As String, ByVal Pregunta As String, Optional ByVal Titulo As String = Nothing, Optional ByVal Tipo As cApunteGen.eTiposDeAlert = cApunteGen.eTiposDeAlert.Question,
                                                       Optional ByVal IdControl As String = "", Optional ByVal Reservado As Object = Nothing, Optional ByVal ConReturn As Boolean = True) As String
        Return "if($('#" & IdTocado & "').val()=='' || confirm('" & Cadena2Alert(Com.GetWord(Pregunta, Nothing)) & "')){$('#" & IdControl & "').click();}" & If(ConReturn, "return false;", String.Empty)
    End Function

    Public Sub faux_set_tooltip(ByVal Pagina As Page, ByVal Control As Control, ByVal Texto As String, Optional ByVal Posicion As TooltipPosition = TooltipPosition.Bottom, Optional ByVal IdContenedor As String = "")
        Dim Wc As WebControl = TryCast(Control, WebControl)
        If Not Wc Is Nothing Then Wc.ToolTip = Texto
        Dim Hc As HtmlControl = TryCast(Control, HtmlControl)
        If Not Hc Is Nothing Then Hc.Attributes("title") = Texto
        faux_Format_tooltip(Pagina, Control, Posicion, IdContenedor)
    End Sub

    Public Sub faux_Format_tooltip(ByVal Pagina As Page, ByVal Control As Control, ByVal Posicion As TooltipPosition, ByVal IdContenedor As String)
        Dim Ac As IAttributeAccessor = TryCast(Control, IAttributeAccessor)
        If Ac Is Nothing Then Exit Sub
        Ac.SetAttribute("data-toggle", "tooltip")
        Ac.SetAttribute("data-placement", If(Posicion = TooltipPosition.top, "top", If(Posicion = TooltipPosition.Right, "right", "bottom")))
    End Sub
#End Region
End Module
