''' <summary>
''' The header bar of every page: application and user, the menu of the site's pages, the tabs
''' (start, new, open repositories and processes) and the content's title with its buttons.
''' </summary>
Public Class WUCCabeceraPrincipal3
    Inherits System.Web.UI.UserControl

    Protected SpanAplicacion As HtmlGenericControl
    Protected UlMenu As HtmlGenericControl
    Protected SpanUsuario As HtmlGenericControl
    Protected UlTabs As HtmlGenericControl
    Protected DivTitulo As HtmlGenericControl
    Protected SpanTitulo As HtmlGenericControl
    Public ContenedorBarraCero As HtmlGenericControl
    Public ContenedorPrimeraBarra As HtmlGenericControl
    Public ContenedorParaBotonesAdicionales As HtmlGenericControl

    Public TabSeleccionado As String = String.Empty
    Public TituloContenido As String = String.Empty
    Public MostrarAvisos As Boolean = True
    Public ConArbol As Boolean = False
    Public CFParaElmentosModales As cControlFormulario
    Private pCom As cComunArea
    ''' <summary>The tabs in order: id, title, tooltip and the script or URL that opens them.</summary>
    Private pTabs As New List(Of String())

    Public Sub InicializarCabecera(ByVal Com As cComunArea, ByVal ConMenu As Boolean)
        pCom = Com
        SpanAplicacion.InnerText = Com.GetWord(Com.Get_ConfigValue2("CONFIG_NOMBRE_DE_APLICACION"), Nothing)
        SpanUsuario.InnerText = Com.MiNombre
        ' A page may start its header again (to change its title): the start tab and the menu are made once.
        If Not pTabs.Exists(Function(T) T(0) = "Inicio") Then pTabs.Add({"Inicio", Com.GetWord("¬Inicio", Nothing), String.Empty, Page.ResolveUrl("~/WFInicioform.aspx")})
        UlMenu.Controls.Clear()
        UlMenu.Visible = ConMenu
        If Not ConMenu Then Exit Sub
        AddMenu("¬Inicio", "~/WFInicioform.aspx")
        AddMenu("¬Nuevo", "~/WFNuevoSeleccion.aspx")
        AddMenu("¬Actividades", "~/WFListaActividades.aspx?DT=" & Date.Today.ToString("yyyyMMdd") & "&MD=FECH")
        AddMenu("¬Reglas de negocio", "~/WFReglasForm.aspx")
        AddMenu("¬Organigrama", "~/WFOrganigramaForm.aspx")
        For Each Rep As cRepositorio In Com.RepositoriosVisibles()
            If Rep.Tipo = cRepositorio.eTipo.InterfazEstructurasNet Then AddMenu(Rep.Nombre, "~/WFInicioform.aspx?id=" & HttpUtility.UrlEncode(Rep.Id))
            If Rep.Tipo = cRepositorio.eTipo.TIPO_TABLA Or Rep.Tipo = cRepositorio.eTipo.TIPO_GRUPO Then AddMenu(Rep.Nombre, "~/WFEstructuraForm.aspx?Id=" & HttpUtility.UrlEncode(Rep.Id))
            If Rep.Tipo = cRepositorio.eTipo.Estructura Then AddMenu(Rep.Nombre, "~/WFgesus.aspx?id=" & HttpUtility.UrlEncode(Rep.Id))
        Next
        If Com.DesarrolloActivo Then AddMenu("¬Diseño de formularios", "~/WFDisForm.aspx")
    End Sub

    Private Sub AddMenu(ByVal Texto As String, ByVal Url As String)
        Dim Li As New HtmlGenericControl("li")
        Dim A As New HtmlAnchor With {.HRef = Page.ResolveUrl(Url), .InnerText = pCom.GetWord(Texto, Nothing)}
        Li.Controls.Add(A)
        UlMenu.Controls.Add(Li)
    End Sub

    ''' <summary>Adds a tab for an open process or hidden repository.</summary>
    Public Sub AddProceso_(ByVal Id As String, ByVal Titulo As String, ByVal Tooltip As String, Optional ByVal Script As String = "", Optional ByVal Url As String = "")
        If Not pTabs.Exists(Function(T) T(0) = Id) Then pTabs.Add({Id, Titulo, Tooltip, If(String.IsNullOrEmpty(Url), Script, Url)})
    End Sub

    ''' <summary>Tabs for the processes open in the session: entries "id|title|script".</summary>
    Public Sub Aniadir_procesos_desde_Variables_De_Sesion_(ByVal Sesion As HttpSessionState)
        Dim Coleccion As Collection = TryCast(Sesion("COLECCION_DE_PROCESOS_ABIERTOS"), Collection)
        If Coleccion Is Nothing Then Exit Sub
        For Each Entrada As String In Coleccion
            Dim p() As String = Entrada.Split("|"c)
            If p.Length > 2 Then AddProceso_(p(0), p(1).Replace("[%pipe%]", "|"), p(1).Replace("[%pipe%]", "|"), p(2), String.Empty)
        Next
    End Sub

    ''' <summary>Tabs for the repositories open in the session: entries "rep|rec|name|url".</summary>
    Public Sub Aniadir_repositorios_desde_Variables_De_Sesion_(ByVal Sesion As HttpSessionState, Optional ByVal IdRep As String = "")
        Dim Coleccion As Collection = TryCast(Sesion("COLECCION_DE_REPOSITORIOS_ABIERTOS"), Collection)
        If Coleccion Is Nothing Then Exit Sub
        For Each Entrada As String In Coleccion
            Dim p() As String = Entrada.Split("|"c)
            If p.Length > 3 Then AddProceso_(p(0) & "|" & p(1), p(2).Replace("[%pipe%]", "|"), p(2).Replace("[%pipe%]", "|"), String.Empty, p(3))
        Next
    End Sub

    ''' <summary>
    ''' Draws the tabs (none in a window of its own) and the title. With IdTocado, leaving by a
    ''' tab asks first when that hidden field holds unsaved changes.
    ''' </summary>
    Public Sub PintarTabs_(ByVal AbiertoEnNuevaVentana As Boolean, ByVal IdTocado As String)
        UlTabs.Controls.Clear()
        ContenedorPrimeraBarra.Visible = Not AbiertoEnNuevaVentana
        For Each Tab As String() In pTabs
            Dim Li As New HtmlGenericControl("li")
            If Tab(0) = TabSeleccionado Then Li.Attributes("class") = "active"
            Dim A As New HtmlAnchor With {.InnerText = Tab(1), .Title = Tab(2)}
            A.Attributes("data-tab") = Tab(0)
            Dim Abrir As String = Tab(3)
            If Abrir.StartsWith("/") Or Abrir.StartsWith("./") Then Abrir = "location.href=" & _Comunes.cUtilCadena.Str2JavascriptParametro(Abrir) & ";"
            If Not String.IsNullOrEmpty(IdTocado) Then Abrir = "if($('#" & IdTocado & "').val()!='' && !confirm('" & cUtilMisc.Cadena2Alert(pCom.GetWord("¬Si cierra sin grabar los cambios se perderán", Nothing)) & "')) return false; " & Abrir
            A.HRef = "#"
            A.Attributes("onclick") = Abrir & " return false;"
            Li.Controls.Add(A)
            UlTabs.Controls.Add(Li)
        Next
        AniadirTitulo()
    End Sub

    ''' <summary>The way to what the page shows (HTML), after its title.</summary>
    Public MigasDePan As String = String.Empty

    Public Sub AniadirTitulo()
        SpanTitulo.InnerHtml = TituloContenido & If(String.IsNullOrEmpty(MigasDePan), String.Empty, " <small class='PWMigasDePan'>" & MigasDePan & "</small>")
    End Sub
End Class
