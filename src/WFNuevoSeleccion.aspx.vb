' Builds a page listing ways to start a new item. It shows five fixed agenda options when the
' "PRIMERVISTAZO_NEW" setting is visible, plus one option per process from the process list, and
' hides either list when it has nothing to show. Each option is a span whose id is "TR" plus a
' key; the client sends that id back through the hidden field ctrid and the button ev.
' Element_Click turns the id into a type and calls CrearAgenda, which opens or redirects to
' WFProceso.aspx. Page_Load sets up the shared cCom area first, and every later step depends on
' it.
Imports System.Web.UI

''' <summary>
''' Serializable holder for a filter button's text, name, image URL, SQL filter text, filtered flag
''' and activity type.
''' </summary>
<System.Serializable()> Public Class cBotonFiltro
    Public UrlImg As String = String.Empty
    Public Filtrado As Boolean = False
    Public SqlFiltro As String = String.Empty
    Public TipoActividad As _Apunte.eCatalogAgenda
    Public Nombre As String = String.Empty
    Public Texto As String = String.Empty

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The parameters come in a different order from the fields: Txt goes to Texto, N to Nombre,
    ''' url1 to UrlImg, Filtro to SqlFiltro, f to Filtrado and t to TipoActividad.
    ''' </summary>
    Public Sub New(ByVal Txt As String, ByVal N As String, ByVal url1 As String, ByVal Filtro As String, ByVal f As Boolean, ByVal t As _Apunte.eCatalogAgenda)
        Me.Texto = Txt
        Me.Nombre = N
        Me.UrlImg = url1
        Me.Filtrado = f
        Me.TipoActividad = t
        Me.SqlFiltro = Filtro
    End Sub
End Class


Public Class WFNuevoSeleccion
    Inherits System.Web.UI.Page

    Protected WithEvents MiXUACOMPATIBLE As System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents errnoscript As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyScriptManager As System.Web.UI.ScriptManager
    Protected WithEvents ImgCapaRecarga As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents DivCapaRecarga As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    Protected WithEvents DivCabecera As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TxtCabAgenda As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents CListaAgenda As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents TxtCabProcesos As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents CListaProcesos As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ev As System.Web.UI.WebControls.Button
    Protected WithEvents ctrid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents content As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyBody As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Stays Nothing until Page_Load assigns it, and the catch block and Page_Unload still pass it
    ''' on if PrepararPagina_ throws.
    ''' </summary>
    Private cCom As _Apunte.cComunArea

    Private cBd As _Comunes.cbasedatos
    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.MyBody.Attributes.Remove("onload")
            cCom = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, False, Nothing, True, False, False, 0, True)
            cUtilMisc.AplicarconfiguracionPagina(cCom, Me)
            ' The header and the option lists both read cCom, so they must come after the two
            ' setup calls above.
            CargarCabeceraInfo()
            CrearTablaDeOpciones()
            Me.TxtCabAgenda.InnerText = cCom.GetWord("¬Agenda", Nothing)
            Me.TxtCabProcesos.InnerText = cCom.GetWord("¬Procesos", Nothing)
            ' Attached on every request, postbacks included, because ev has no Handles clause and
            ' its Click is raised after Load; without this line a click would reach no code.
            AddHandler ev.Click, AddressOf Me.Element_Click
        Catch ex As Exception
            cUtilMisc.LogExcepcionYAlert(Me, ex, cCom, "Page_Load", Me, Me.MyBody.ID)
        End Try
    End Sub
    Public Sub CargarCabeceraInfo()
        Me.BarraPrincipal.InicializarCabecera(Me.cCom, True)
        Me.BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
        Me.BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
        Me.BarraPrincipal.PintarTabs_(False, String.Empty)
    End Sub
    Public Sub CrearTablaDeOpciones()

        ' When the setting is not visible, the agenda spans are never built and the whole list is
        ' hidden.
        If Me.cCom.EsVisible("PRIMERVISTAZO_NEW") Then
            Me.AddTabOpcion(Me.CListaAgenda, "listaactiv_tipo_actividad.gif", "¬Nueva Actividad", "./WFProceso.aspx?Id=", "Agenda")
            Me.AddTabOpcion(Me.CListaAgenda, "listaactiv_tipo_envio.gif", "¬Nuevo envio", "./WFProceso.aspx?Id=", "Envio")
            Me.AddTabOpcion(Me.CListaAgenda, "listaactiv_tipo_reunion.gif", "¬Nueva reunión", "./WFProceso.aspx?Id=", "Reunion")
            Me.AddTabOpcion(Me.CListaAgenda, "listaactiv_tipo_llamada.gif", "¬Nueva llamada", "./WFProceso.aspx?Id=", "Llamada")
            Me.AddTabOpcion(Me.CListaAgenda, "listaactiv_tipo_visita.gif", "¬Nueva visita", "./WFProceso.aspx?Id=", "Visita")
        Else
            Me.CListaAgenda.Style("display") = "none"
        End If
        ' Each element is cast to cProcesoNano in the loop below.
        Dim ColProceso As Collection = _Apunte.cProceso.ListaProcesos(cCom, False, String.Empty)
        If ColProceso.Count > 0 Then
            For Each _Proc As _Apunte.cProceso.cProcesoNano In ColProceso
                ' For a process with Id 12 this registers "./WFProceso.aspx?Id=0&TA=5&TP=12" and
                ' builds a span with id "TR12".
                Me.AddTabOpcion(Me.CListaProcesos, "listaactiv_tipo_proceso.gif", _Proc.Nombre, "./WFProceso.aspx?Id=0&TA=5&TP=" & _Proc.Id, _Proc.Id)
            Next
        Else
            Me.CListaProcesos.Style("display") = "none"
        End If
    End Sub
    ''' <summary>
    ''' The URL is used only to create a credential; the rendered span carries no link, so clicks go
    ''' through ctrid and Element_Click.
    ''' </summary>
    Private Sub AddTabOpcion(ByRef T As HtmlControls.HtmlGenericControl, ByVal Icono As String, ByVal Texto As String, ByVal UrlOnclick As String, ByVal key As String)
        cCom.CrearCredencial(UrlOnclick, "")
        Dim Div As New HtmlControls.HtmlGenericControl("span")
        Div.Attributes("class") = "WFNuevoSeleccionLink  PWiconoCss text btn btn-default PWButton "
        ' Element_Click depends on this "TR" plus key format to recognise the option.
        Div.ID = "TR" & key
        Div.Style("background-image") = _Apunte.cAppIco.CSSUrlIcoXNombre(Icono, cCom)
        ' The text is passed through GetWord, so the "¬" strings and process names are looked up
        ' before display.
        Div.InnerText = cCom.GetWord(Texto, Nothing)
        T.Controls.Add(Div)
    End Sub

    ''' <summary>
    ''' Runs at the end of each request and hands cCom and Session to SalirDeLaPagina.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        cUtilMisc.SalirDeLaPagina(cCom, Session)
    End Sub

    ''' <summary>
    ''' Takes one of two paths. An enabled type gets a URL for an unsaved item (Id=0). Otherwise a
    ''' new agenda is saved first and its IdAgenda is used.
    ''' </summary>
    Public Sub CrearAgenda(ByVal aTipo As _Apunte.eCatalogAgenda, ByVal TipoProceso As String)
        Dim Url As String = "./WFProceso.aspx?Id="
        If cCom.CatalogAgenda.HabilitadoXtipo(aTipo) Then
            ' With TipoProceso "12" this gives "./WFProceso.aspx?Id=0&TA=" plus the numeric enum
            ' value, then "&TP=12". With Nothing, the "&TP" part is left out.
            Url &= "0&TA=" & CInt(aTipo).ToString & IIf(_Comunes.cUtilCadena.IsNull(TipoProceso), String.Empty, "&TP=" & TipoProceso)
        Else
            Dim NewAgenda As New _Apunte.cAgenda(cCom)
            NewAgenda.Tipo = aTipo
            NewAgenda.Creador = cCom.MiEmpleadoObject
            ' Adds the creator under their contract id only when missing, so the current user is
            ' never listed twice.
            If Not NewAgenda.Participantes(False).Contains(CStr(cCom.MiContratoId)) Then
                NewAgenda.Participantes(False).Add(NewAgenda.Creador, CStr(cCom.MiContratoId), Nothing, Nothing)
            End If
            If _Comunes.cUtilCadena.IsNotNull(TipoProceso) Then NewAgenda.NuevoProceso(TipoProceso)
            Dim ErrTxt As String = String.Empty
            ' On a failed save the error is logged and alerted, and Exit Sub skips all navigation.
            If NewAgenda.Save(ErrTxt, False, False) Then
                Url &= NewAgenda.IdAgenda
            Else
                cUtilMisc.LogErrorYAlert(Me.MyBody, ErrTxt, cCom, "CrearAgenda Tipo=" & aTipo.ToString, Me, "MyBody")
                Exit Sub
            End If
        End If
        ' "&navigate=1" is added only on the redirect path, and the credential is created for that
        ' final URL. Redirect with True ends the response.
        If cCom.Habilitado("CONFIG_ABRIR_PROCESO_EN_NUEVA_VENTANA") Then
            cUtilMisc.AbrirVentana_ConCredencial(cCom, Me, Url, "", "")
        Else
            Url &= "&navigate=1"
            cCom.CrearCredencial(Url, String.Empty) : Response.Redirect(Url, True)
        End If
    End Sub

    ''' <summary>
    ''' Each option's span id is "TR" plus its key, and ctrid carries that id back. The five agenda
    ''' ids map to fixed types; any other value offered in the process list is a process, whose id
    ''' is the value with "TR" removed. A value that was not offered does nothing.
    ''' </summary>
    Protected Sub Element_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case ctrid.Value
            Case "TRAgenda" : CrearAgenda(_Apunte.eCatalogAgenda.Agenda, Nothing)
            Case "TREnvio" : CrearAgenda(_Apunte.eCatalogAgenda.Envio, Nothing)
            Case "TRReunion" : CrearAgenda(_Apunte.eCatalogAgenda.Reunion, Nothing)
            Case "TRLlamada" : CrearAgenda(_Apunte.eCatalogAgenda.Llamada, Nothing)
            Case "TRVisita" : CrearAgenda(_Apunte.eCatalogAgenda.Visita, Nothing)
            Case Else
                ' The spans checked here were rebuilt by CrearTablaDeOpciones during this
                ' request's Page_Load, which runs before the click.
                If Not Me.CListaProcesos.Controls.Cast(Of Control).Any(Function(c) String.Equals(c.ID, ctrid.Value)) Then Exit Sub
                ' For example, "TR12" becomes process type "12".
                Dim Tipo As String = ctrid.Value.Replace("TR", String.Empty) : CrearAgenda(_Apunte.eCatalogAgenda.Proceso, Tipo)
        End Select
    End Sub
End Class
