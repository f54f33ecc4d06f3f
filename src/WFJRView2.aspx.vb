' Embeds a JasperReports report in the page by emitting client scripts. Page_Load reads the query
' string and decides between two paths: a report description already held in session under an
' identifier, or one built from a repository id. It then names the session slot in pAux, prepares
' the shared area and loads the header bar. CargarVistaDeInforme runs a calculation on the
' repository and fills the pScriptWizardLauncher template, while CargarInformeXReportInfo asks
' cUtilReport_Jasper for the drawing script from the session-held report info. Both paths add the
' visualize library script to the header once, then add a script block that draws the report.
Imports _Apunte
Imports _Comunes

Public Class WFJRView2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState ''' Necesita tener acceso a Session

    Protected WithEvents MiXUACOMPATIBLE As System.Web.UI.HtmlControls.HtmlMeta
    Protected WithEvents MyFavicon As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents MyStylesheet As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents errnoscript As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DynamicStyles As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ScriptsCabecera As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents modalista As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents MyScriptManager As System.Web.UI.ScriptManager
    Protected WithEvents Hidden_IndicativoModal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivCapaOpaca As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivCapaModal As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImgCapaRecarga As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents DivCapaRecarga As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BarraPrincipal As Global.WUCCabeceraPrincipal3
    Protected WithEvents DivCabecera As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivJRViwer As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents INFO_Tocado As System.Web.UI.WebControls.HiddenField
    Protected WithEvents INFO_position_scroll_info As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenCurrentValueFormXPage As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HiddenDIV_FormularioOculto As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivControlesOcultos As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents content As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MyBody As System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' CCom reads pAux.pb_Com, which Page_Load assigns from PrepararPagina_, so members that use
    ''' CCom run only after that call.
    ''' </summary>
    Protected pAux As cAuxPage_ = New cAuxPage_

#Region "Variables de estado"

    ''' <summary>
    ''' Id del repositorio del informe.
    ''' </summary>
    ''' <remarks></remarks>
    Protected IdRep As String = String.Empty
    Protected IdValue As String = String.Empty
    ''' <summary>
    ''' Repo del elemento a mostrar
    ''' </summary>
    ''' <remarks></remarks>
    Protected pRepJRv As cRepositorioJRView = Nothing
    ''' <summary>
    ''' Sesión donde almacenar los datos de la página.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const VSESSIONPAGINA As String = "WFJRView"
    ''' <summary>
    ''' Starts as Nothing and is handed to PrepararPagina_ in Page_Load.
    ''' </summary>
    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    ''' <summary>
    ''' Esta variable dice si el informe se quiere mostrar con o sin la cabecera
    '''  de aplicación. El valor por defecto es ¬Verdadero.
    ''' </summary>
    ''' <remarks></remarks>
    Protected SinCabecera As Boolean = True
    ''' <summary>
    ''' Identificador del report en el sistema de JasperServer
    ''' </summary>
    ''' <remarks></remarks>
    Protected IdReport As String = String.Empty
    ''' <summary>
    ''' Id del reportinfo
    ''' </summary>
    ''' <remarks></remarks>
    Protected Identif As String = String.Empty

    ''' <summary>
    ''' CargarVistaDeInforme replaces each bracketed token with a JavaScript literal, and the
    ''' authentication token with an object literal in braces. The parameter list already holds one
    ''' fixed entry, so each extra parameter inserted at [SUSTITUIRXPARAMETROS] begins with a comma.
    ''' </summary>
    Private pScriptWizardLauncher As String = vbCrLf & " var options={jrsAuth:[SUSTITUIRXAUTENTICACION]," & vbCrLf & _
        " jrsUrl:[SUSTITUIRXJASPERURL]," & vbCrLf & _
        " reportUri:[SUSTITUIRXREPORTURI]," & vbCrLf & _
        " appName:[SUSTITUIRXAPP]," & vbCrLf & _
        " userName:[SUSTITUIRXIDENTITY], " & vbCrLf & _
        " idReport:[SUSTITUIRXIDREPORT]," & vbCrLf & _
        " params_plan:[{name:'PlanContrato',value:'42'} [SUSTITUIRXPARAMETROS]]};" & vbCrLf & _
        " visualizeReport.create(options);"
#End Region

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    Protected ReadOnly Property CCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

#Region "Acciones"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '''Captura parámetros de entrada
        IdRep = Request.QueryString("id")
        Identif = Request.QueryString("identif") '' viene un identificador de elemento de reporta con la identidad
        ' True is the fallback given to Str2Bool, matching the documented default of hiding the
        ' application header.
        SinCabecera = cUtilCadena.Str2Bool(Request.QueryString("sc"), True)


        '''''' Averigua si viene
        Dim oReportInf As cReportInfo = Nothing
        ' The session key is "WFReportInfo" plus the identifier, e.g. identif=7 reads
        ' "WFReportInfo7". That same key then becomes the page's session name, so this page works
        ' on the slot the report info was stored under.
        If cUtilCadena.IsNotNull(Identif) Then
            oReportInf = Session("WFReportInfo" & Identif)
        End If

        If oReportInf Is Nothing Then
            pAux.vSesionName = VSESSIONPAGINA & IdRep
        Else
            pAux.vSesionName = "WFReportInfo" & Identif
        End If


        'cabecera
        MyBody.Attributes("onload") = String.Empty
        ' Every later step reads CCom, so the shared area must be prepared here before the header
        ' or either report loader runs.
        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, String.Empty, True, False, True, 0, True)

        If oReportInf Is Nothing Then
            ' TryCast yields Nothing when the repository is not a cRepositorioJRView, which the
            ' validity check below then rejects.
            pRepJRv = TryCast(CCom.RepositorioXId(IdRep, Nothing), cRepositorioJRView)

            '''Cargar datos.
            If Not Es_Una_Estructura_Valida(pRepJRv) Then
                ' Controls are cleared so nothing of the page renders, and the user is sent to the
                ' calendar page with a translated error message.
                Me.form1.Controls.Clear()
                cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing), Me.Response, Me.Session, "WFCalendario.aspx", True, 0, False)
                Exit Sub
            End If


            CargarCabeceraInfo()
            CargarVistaDeInforme()
        Else
            ' On this path pRepJRv is never loaded, so CargarCabeceraInfo computes the page title
            ' with a Nothing repository.
            CargarCabeceraInfo()

            CargarInformeXReportInfo(oReportInf)
        End If

    End Sub

    ''' <summary>
    ''' A Nothing repository is not valid, and only repositories of type JasperReports are accepted.
    ''' </summary>
    Protected Function Es_Una_Estructura_Valida(ByVal aRep As cRepositorio) As Boolean

        If aRep Is Nothing Then
            Es_Una_Estructura_Valida = False
            Exit Function
        End If

        ' Only an exact match on the JasperReports type counts as valid.
        Es_Una_Estructura_Valida = (aRep.Tipo = cRepositorio.eTipo.JasperReports)

    End Function

    Protected Sub CargarCabeceraInfo()
        BarraPrincipal.InicializarCabecera(CCom, True)


        ' Without the header, both bars are hidden, the first bar's controls are dropped and
        ' notices are turned off. With the header, process and repository tabs are rebuilt from
        ' session and the tab for this repository is selected, e.g. id 15 selects "Repositorio15".
        If SinCabecera Then
            BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
            BarraPrincipal.ContenedorBarraCero.Style("display") = "none"
            BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()
            BarraPrincipal.MostrarAvisos = False
        Else
            BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.TabSeleccionado = "Repositorio" & IdRep
        End If


        BarraPrincipal.PintarTabs_(SinCabecera, String.Empty)
        Me.Header.Title = cUtilMisc.CalcularTituloDePagina(Me.CCom, pRepJRv)
    End Sub

#End Region

#Region "Visor de Informes"



    ''' <summary>
    ''' Funcion que carga el visor de informes para su vision
    ''' Debe validar que el repo tiene funcionalidad de informe. 
    ''' a partir de ese repositorio calcula el url de Jasper a invocar. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CargarVistaDeInforme()


        Try
            Dim pCalculo As cCalculo_ParaDefinirUnJRVisor = New cCalculo_ParaDefinirUnJRVisor(CCom)

            ' The calculation expression comes from the repository's SQLNbFormulario. Any result
            ' type other than cCalculoFormularioResultadoJRVisor ends the method quietly, leaving
            ' no report script and the viewer div unsized.
            pCalculo.StrCalculo = pRepJRv.SQLNbFormulario
            Dim Error_Message As String = String.Empty
            pCalculo.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, Error_Message, CDebugItem.eTipoCodigo.UserCode, "CargarVisorDeInformes")
            If Not TypeOf pCalculo.Resultado Is cCalculoFormularioResultadoJRVisor Then
                Exit Sub ''salimos indicando que no ha podido calcular el informe.
            End If

            ' The identity must be renewed successfully before pRepJRv.Identity is read for the
            ' userName option further down.
            If Not pRepJRv.RenovarIdentidad(Error_Message) Then
                Exit Sub
            End If

            '' obtener el Information del repositorio. 
            Dim result As cCalculoFormularioResultadoJRVisor = pCalculo.Resultado
            ''''variables pendienes de repercusión en el visor 
            If result.miReportInfo Is Nothing Then Exit Sub  '''salir sin visualizar nada


            ''Sacar información
            Dim RI As cReportInfo = result.miReportInfo
            If RI Is Nothing Then
                Exit Sub
            End If

            Dim Atributos As Collections.Hashtable = RI.strAtributos


            If cUtilCadena.IsNotNull(RI.Configuracion.URL) Then
                ' The header script is keyed by the id "srcvisualize", so the library is added
                ' only once per page.
                If Me.Page.Header.FindControl("srcvisualize") Is Nothing Then
                    Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript(RI.Configuracion.URL, String.Empty, "srcvisualize"))
                End If

            End If

            Dim iScriptpermisos As String = cUtilReport_Jasper.RI2ScripDeAutenticacion(CCom, RI)
            iScriptpermisos = "{" & iScriptpermisos & "}"
            Dim jScriptValue As String = pScriptWizardLauncher.Replace("[SUSTITUIRXAUTENTICACION]", iScriptpermisos)
            ' The server base is the library URL with "/client/visualize.js" removed, e.g.
            ' ".../jasperserver/client/visualize.js" becomes ".../jasperserver".
            Dim piddomain As String = RI.Configuracion.URL.Replace("/client/visualize.js", String.Empty)
            jScriptValue = jScriptValue.Replace("[SUSTITUIRXJASPERURL]", cUtilCadena.Str2JavascriptParametro(piddomain, "'"))

            jScriptValue = jScriptValue.Replace("[SUSTITUIRXREPORTURI]", cUtilCadena.Str2JavascriptParametro(result.miReportInfo.RutaInforme, "'"))


            ''' Definir la funcionalidad del repositorio.
            Dim pAppName As String = CCom.AppKey
            Dim pJsIdentity As String = pRepJRv.Identity


            jScriptValue = jScriptValue.Replace("[SUSTITUIRXAPP]", cUtilCadena.Str2JavascriptParametro(pAppName, "'"))


            ' The template holds no [SUSTITUIRXRESTSERVER] token, so this replacement leaves the
            ' script unchanged.
            jScriptValue = jScriptValue.Replace("[SUSTITUIRXRESTSERVER]", cUtilCadena.Str2JavascriptParametro(CCom.Get_ConfigValue2("CONFIG_JASPER_RESTSERVER"), "'"))


            jScriptValue = jScriptValue.Replace("[SUSTITUIRXIDENTITY]", cUtilCadena.Str2JavascriptParametro(pJsIdentity, "'"))

            jScriptValue = jScriptValue.Replace("[SUSTITUIRXIDREPORT]", cUtilCadena.Str2JavascriptParametro(Me.IdReport, "'"))
            Dim Parametros As Collections.Hashtable = RI.strParameters



            Dim strParameters As New Text.StringBuilder
            Dim oValor As Object
            Dim sep As String = ","

            ' Each entry becomes ",{name:'key',value:...}": booleans give true or false, strings
            ' are quoted, numbers use the invariant culture so a decimal prints with a point, and
            ' anything else is quoted from ToString. For example, key Anio with value 2020 gives
            ' ",{name:'Anio',value:2020}". Entries follow Hashtable enumeration order, which is
            ' not insertion order.
            If Parametros.Count > 0 Then
                For Each param As String In Parametros.Keys
                    oValor = Parametros(param)

                    strParameters.Append(sep & "{name:" & cUtilCadena.Str2JavascriptParametro(param, "'"))

                    If TypeOf oValor Is Boolean Then
                        strParameters.Append(",value:" & IIf(CBool(oValor), "true", "false"))
                    ElseIf TypeOf oValor Is String Then
                        strParameters.Append(",value:" & cUtilCadena.Str2JavascriptParametro(oValor.ToString, "'"))
                    Else
                        If IsNumeric(oValor) Then
                            strParameters.Append(",value:" & CDbl(oValor).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            strParameters.Append(",value:" & cUtilCadena.Str2JavascriptParametro(oValor.ToString, "'"))
                        End If
                    End If

                    strParameters.Append("}")
                    sep = ","
                Next
            End If
            jScriptValue = jScriptValue.Replace("[SUSTITUIRXPARAMETROS]", strParameters.ToString)


            ' Keyed by "srcvisualizeAuth", so the launcher script is added at most once.
            If Me.MyBody.FindControl("srcvisualizeAuth") Is Nothing Then
                Me.MyBody.Controls.Add(cUtilMisc.fAux_Script(jScriptValue, "srcvisualizeAuth"))
            End If


            ''''''Herramientas de dimensionamiento
            DivJRViwer.Style("width") = "100%"
            DivJRViwer.Attributes("class") = "row col-lg-12 col-md-12 col-sm-12 col-xs-12"
            DivJRViwer.Style("height") = "600px"
            DivJRViwer.Style("min-height") = "600px"

            DivJRViwer.Style("margin") = "20px"

            If Atributos.Contains("min-height") Then
                DivJRViwer.Style("min-height") = Atributos("min-height").valor.ToString & "px"
            End If

            If Atributos.Contains("height") Then
                DivJRViwer.Style("height") = Atributos("height").valor.ToString & "px"
            End If


            ' The viewer helper script is added to the header only when no control with the id
            ' "jasperReportsView" is already there.
            If Me.Header.FindControl("jasperReportsView") Is Nothing Then
                Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript("JsLibs/jasper/jasperReportsView.js", "20181128", "jasperReportsView"))
            End If

        Catch ex As Exception
            ' Any failure is logged and shown as an alert inside MyBody. Scripts or styles added
            ' before the failure stay on the page.
            cUtilMisc.LogExcepcionYAlert(Me, ex, Me.CCom, "CargarVisorDeInformes", Me, "MyBody")

        End Try
    End Sub

    ''' <summary>
    ''' Public Sub CargarInformeXReportInfo
    ''' carga el javascript corresponniente a 
    ''' </summary>
    ''' <param name="Ri"></param>
    ''' <remarks></remarks>
    Public Sub CargarInformeXReportInfo(ByVal Ri As cReportInfo)

        ' The same "srcvisualize" id guard as in CargarVistaDeInforme keeps the library from being
        ' added twice when a URL is configured.
        If cUtilCadena.IsNotNull(Ri.Configuracion.URL) Then
            If Me.Page.Header.FindControl("srcvisualize") Is Nothing Then
                Me.Header.Controls.Add(cUtilMisc.fAux_HeaderScript(Ri.Configuracion.URL, String.Empty, "srcvisualize"))
            End If

        End If

        'Se llama a la funcion de dibujar
        Dim jScriptValue As String = cUtilReport_Jasper.RI2ScripVisualizeReport(CCom, Ri, "container_preview", Ri.Configuracion.URL)

        Dim IdScript As String = "ScRJasperRpt"
        ' Any earlier script with the id "ScRJasperRpt" is removed first, so the page ends up with
        ' a single report-drawing block.
        If Not Me.FindControl(IdScript) Is Nothing Then
            Me.Controls.Remove(Me.FindControl(IdScript))
        End If
        Me.Controls.Add(cUtilMisc.fAux_Script(jScriptValue, IdScript))
    End Sub
#End Region

End Class
