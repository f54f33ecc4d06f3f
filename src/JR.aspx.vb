' Renders a JasperReports viewer page. Page_Load reads the "sc" query flag, resets this page's
' session slot on a first request, prepares the shared common area, then fetches the JasperReports
' repository and checks it. It then builds the header bar and the viewer. CargarVisorDeInformes
' evaluates the repository's form formula and, from the report info it yields, adds a loader
' script, an authentication script defining cnfgauth and prmresource, sizes DivJRViwer and appends
' jv4plan.js read from disk. Both building steps rely on pRepJRv and CCom being set earlier in
' Page_Load.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class PWJRView
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected pAux As New cAuxPage_
    Protected IdRep As String = String.Empty
    Protected IdValue As String = String.Empty
    Protected pRepJRv As _Apunte.cRepositorioJRView = Nothing
    Public Const VSESSIONPAGINA As String = "WFJRView"

    Protected PreferenciasDeUsuario As _Apunte.cPreferenciasDeUsuario = Nothing

    ''' <summary>
    ''' Overwritten in Page_Load from the "sc" query value, with False passed as the fallback; when
    ''' True, CargarCabeceraInfo hides the top bars.
    ''' </summary>
    Protected SinCabecera As Boolean = True

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile              '' http://msdn.microsoft.com/en-us/library/aa905153.aspx
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property                                                    '' http://msdn.microsoft.com/en-us/library/0211chby(v=vs.71).aspx
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax 'Global_Asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Nothing until Page_Load assigns pAux.pb_Com through PrepararPagina_, so no member that reads
    ''' CCom may run before that call.
    ''' </summary>
    Protected ReadOnly Property CCom() As _Apunte.cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SinCabecera = _Comunes.cUtilCadena.Str2Bool(Me.Request.QueryString("sc"), False)

        ' The session key is VSESSIONPAGINA followed by IdRep; with IdRep empty the key is just
        ' "WFJRView".
        pAux.vSesionName = VSESSIONPAGINA & Me.IdRep
        ' On a first request the session slot and view state are cleared, so state left from an
        ' earlier visit is not reused.
        If (Not Me.IsPostBack) Then
            Session(pAux.vSesionName) = Nothing
            Me.ViewState.Clear()
        End If
        Me.MyBody.Attributes("onload") = String.Empty

        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, Me.PreferenciasDeUsuario, True, "./JsLibs/paginas/JSCalendario.js", True, False, True, 0, True)

        pRepJRv = CType(CCom.RepositorioXTipo(_Apunte.cRepositorio.eTipo.JasperReports, Nothing), _Apunte.cRepositorioJRView)
        ' A repository is valid only when it exists and its Tipo is JasperReports. The id
        ' argument plays no part in the check.
        If Not Es_Una_Estructura_Valida(If(pRepJRv Is Nothing, String.Empty, pRepJRv.Id), pRepJRv) Then
            ' Clears the form and redirects with a translated error message instead of rendering a
            ' viewer for an unusable repository.
            Me.form1.Controls.Clear()
            Dim vMessage As String = pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing)
            cUtilMisc.MensajeRedirect(vMessage, Me.Response, Session, "WFJRView.aspx", True, 0, False)
        End If

        CargarCabeceraInfo()

        CargarVisorDeInformes()

    End Sub

    Protected Function Es_Una_Estructura_Valida(ByVal aIdRep As String, ByVal aRep As _Apunte.cRepositorio) As Boolean
        Return (aRep IsNot Nothing AndAlso aRep.Tipo = _Apunte.cRepositorio.eTipo.JasperReports)
    End Function

    Protected Sub CargarCabeceraInfo()
        Me.BarraPrincipal.InicializarCabecera(Me.CCom, True)

        ' Without a header, both bars are hidden, the first bar is emptied and notices are turned
        ' off. Otherwise tabs are built from session variables and the repository tab is selected.
        If Me.SinCabecera Then
            Me.BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
            Me.BarraPrincipal.ContenedorBarraCero.Style("display") = "none"
            Me.BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()
            Me.BarraPrincipal.MostrarAvisos = False
        Else
            Me.BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Me.Session)
            Me.BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Me.Session)
            Me.BarraPrincipal.TabSeleccionado = "Repositorio" & IdRep
        End If
        Me.BarraPrincipal.PintarTabs_(Me.SinCabecera, String.Empty)

        Me.Header.Title = cUtilMisc.CalcularTituloDePagina(CCom, Me.pRepJRv)
    End Sub

    Public Sub CargarVisorDeInformes()
        Dim vCalculo As _Apunte.cCalculo_ParaDefinirUnJRVisor = Nothing
        Dim vAtributos As Hashtable = Nothing

        Try
            vCalculo = New _Apunte.cCalculo_ParaDefinirUnJRVisor(CCom)
            vCalculo.StrCalculo = Me.pRepJRv.SQLNbFormulario
            Dim vStrDebug As String = String.Empty
            ' Evaluates the formula. Only a JRVisor result that carries report info goes on; any
            ' other outcome returns and leaves DivJRViwer unconfigured.
            vCalculo.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, vStrDebug, _Comunes.CDebugItem.eTipoCodigo.ReportVisor, "CargarVisorDeInformes")

            If (Not (TypeOf vCalculo.Resultado Is _Apunte.cCalculoFormularioResultadoJRVisor)) Then
                Exit Sub
            End If

            Dim vResult As _Apunte.cCalculoFormularioResultadoJRVisor = DirectCast(vCalculo.Resultado, _Apunte.cCalculoFormularioResultadoJRVisor)
            If (vResult.miReportInfo Is Nothing) Then
                Exit Sub
            End If

            'Generamos el código necesario para cargar el código JR.
            Dim vReportInfo As _Apunte.cReportInfo = vResult.miReportInfo

            If (vReportInfo Is Nothing) Then
                Exit Sub
            End If

            vAtributos = vReportInfo.strAtributos

            'Cargar el script inicial del antiguo jasper. 
            If (_Comunes.cUtilCadena.IsNotNull(vReportInfo.Configuracion.URL) AndAlso Me.Page.Header.FindControl("srcvisualize") Is Nothing) Then
                Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript(vReportInfo.Configuracion.URL, String.Empty, "srcvisualize"))
            End If


            'Nos aseguramos que se cargan las cadenas de autenticación. 
            Dim vAuth As String = cUtilReport_Jasper.RI2ScripDeAutenticacion(Me.CCom, vReportInfo)

            ' If the authentication string is "a:1", the script begins "var cnfgauth={a:1};" and
            ' then sets prmresource to the report path, delimited with single quotes.
            vAuth = "var cnfgauth={" & vAuth & "}; var prmresource=" & _Comunes.cUtilCadena.Str2JavascriptParametro(vResult.miReportInfo.RutaInforme, "'") & ";"

            If (MyBody.FindControl("srcvisualizeAuth") Is Nothing) Then
                Dim vScrAuth As HtmlControls.HtmlGenericControl = cUtilMisc.fAux_Script(vAuth, "srcvisualizeAuth")
                MyBody.Controls.Add(vScrAuth)
            End If


            Me.DivJRViwer.Style("width") = "100%"
            Me.DivJRViwer.Attributes("class") = "row col-lg-12 col-md-12 col-sm-12 col-xs-12"

            ' Defaults are 600px. The "height" and "min-height" attributes override them as bare
            ' numbers with "px" appended, so a value of 800 gives "800px".
            Me.DivJRViwer.Style("height") = "600px"
            Me.DivJRViwer.Style("min-height") = "600px"

            If (vAtributos.Contains("min-height")) Then
                Me.DivJRViwer.Style("min-height") = vAtributos("min-height").valor.ToString & "px"
            End If

            If (vAtributos.Contains("height")) Then
                Me.DivJRViwer.Style("height") = vAtributos("height").valor.ToString() & "px"
            End If

            ' Plain concatenation, so SessionAppPath must end in a path separator. The file is
            ' read on every load, and a missing file throws into the Catch below.
            Dim vfScriptActualizarSize As String = CCom.SessionAppPath & "jslibs\jasper\jv4plan.js"
            Dim vStrScript = System.IO.File.ReadAllText(vfScriptActualizarSize)

            'Pintamos el script
            Me.Page.Controls.Add(cUtilMisc.fAux_Script(vStrScript))

        Catch ex As Exception
            ' Any failure while building the viewer is logged and shown as an alert, and the page
            ' still renders without the viewer.
            cUtilMisc.LogExcepcionYAlert(Me, ex, CCom, "CargarVisorDeInformes", Me, "MyBody")
        End Try
    End Sub
End Class
