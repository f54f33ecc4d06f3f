' Code-behind for a page that shows a JasperReports wizard for the repository given by the query
' string "id". Page_Load validates that repository, then calls CargarCabeceraInfo to set up the
' header bar and CargarListadoDeInformes to fill a JavaScript template and add it to the body.
' Both methods rely on pRepJRv and pAux.pb_Com, which Page_Load sets first. If the repository is
' missing or of another type, the form is cleared and the user is redirected to WFCalendario.aspx
' with an error message.
Imports System.Text
Imports _Apunte
Imports _Comunes

Partial Public Class WFJRWizard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' CCom returns pAux.pb_Com, which Page_Load assigns. Every later use of CCom depends on that
    ''' assignment running first.
    ''' </summary>
    Protected pAux As New cAuxPage_

    Protected ReadOnly Property CCom() As cComunArea
        Get
            Return pAux.pb_Com
        End Get
    End Property

    Protected IdRep As String = String.Empty
    Protected IdValue As String = String.Empty
    Protected pRepJRv As cRepositorioJRView = Nothing
    ''' <summary>
    ''' Prefix for this page's session slot. Page_Load appends IdRep, so id=12 uses the key
    ''' "WFJRView12" and each repository keeps its own slot.
    ''' </summary>
    Public Const VSESSIONPAGINA As String = "WFJRView"

    Protected PreferenciasDeUsuario As cPreferenciasDeUsuario = Nothing
    Protected SinCabecera As Boolean = True

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.IdRep = Request.QueryString("id") ' IdRepositorio según el Wizard
        ' The value of "sc" goes through cUtilCadena.Str2Bool with False as its second argument.
        ' This overwrites the field's initial True.
        SinCabecera = cUtilCadena.Str2Bool(Request.QueryString("sc"), False) ' Si, sobrecargando sinCabecera = si
        pAux.vSesionName = WFJRWizard.VSESSIONPAGINA & IdRep
        If Not IsPostBack Then
            ' On the first GET, the repository's session slot and the ViewState are emptied, so
            ' state from an earlier visit is not reused.
            Session(pAux.vSesionName) = Nothing
            ViewState.Clear()
        End If
        MyBody.Attributes.Item("onload") = String.Empty
        pAux.pb_Com = cUtilMisc.PrepararPagina_(Me, PreferenciasDeUsuario, True, "./JsLibs/jasper/jasperReportsIFRWizard.js", True, False, True, 0, True)

        ' TryCast gives Nothing when the repository is not a cRepositorioJRView, and
        ' Es_Una_Estructura_Valida then rejects it.
        pRepJRv = TryCast(CCom.RepositorioXId(IdRep, Nothing), cRepositorioJRView)
        If Not Es_Una_Estructura_Valida(pRepJRv) Then
            ' The form's controls are removed before the redirect message is issued, so none of
            ' the normal page content is built.
            form1.Controls.Clear()
            cUtilMisc.MensajeRedirect(pAux.pb_Com.GetWord("¬Error. Repositorio no válido", Nothing), Response, Session, "WFCalendario.aspx", True, 0, False)
        Else
            If Not IsPostBack Then
            End If
            CargarCabeceraInfo()
            CargarListadoDeInformes()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for a non-null repository whose Tipo is JasperReports.
    ''' </summary>
    Protected Function Es_Una_Estructura_Valida(ByVal aRep As cRepositorio) As Boolean
        If aRep Is Nothing Then Return False

        Return (aRep.Tipo = cRepositorio.eTipo.JasperReports)
    End Function


    Protected Sub CargarCabeceraInfo()
        If (Not pRepJRv Is Nothing) Then
            BarraPrincipal.TituloContenido = cUtilCaracteresEspeciales.Grupo_Icono_Idioma(CCom, pRepJRv.Nombre)
            Header.Title = cUtilMisc.CalcularTituloDePagina(CCom, pRepJRv)
        End If
        BarraPrincipal.InicializarCabecera(CCom, True)
        ' Without a header, both bars are hidden, the first bar's controls are dropped and notices
        ' are turned off. With a header, the process and repository tabs are loaded from the
        ' session.
        If (SinCabecera) Then
            BarraPrincipal.ContenedorPrimeraBarra.Style("display") = "none"
            BarraPrincipal.ContenedorBarraCero.Style("display") = "none"

            BarraPrincipal.ContenedorPrimeraBarra.Controls.Clear()
            BarraPrincipal.MostrarAvisos = False
        Else
            BarraPrincipal.Aniadir_procesos_desde_Variables_De_Sesion_(Session)
            BarraPrincipal.Aniadir_repositorios_desde_Variables_De_Sesion_(Session)
            ' The selected tab key joins "Repositorio" with the id, e.g. "Repositorio12".
            BarraPrincipal.TabSeleccionado = "Repositorio" & IdRep
        End If

        BarraPrincipal.PintarTabs_(SinCabecera, String.Empty)
        Header.Title = cUtilMisc.CalcularTituloDePagina(CCom, pRepJRv)
    End Sub

    ''' <summary>
    ''' JavaScript template whose bracketed tokens are replaced in CargarListadoDeInformes.
    ''' [SUSTITUIRXPFOLDER] and [SUSTITUIRXATTRIBUTES] appear twice, and String.Replace fills every
    ''' occurrence. The script starts a timer that calls autoReloadIFrame and makes the tree element
    ''' reload the page.
    ''' </summary>
    Private pScriptWizardLauncher As String = "
 var baseServer=[SUSTITUIRXPFOLDER];
 var iframeA=$('#iframeA').attr('src');
 var interval=[SUSTITUIRXINTERVAL];
 var MyTimer = window.setInterval(autoReloadIFrame, interval);
 $('#BarraPrincipal_CPArbolFT').attr('class','link');
 $('#BarraPrincipal_CPArbolFT').click(function(){location.reload();});
 var baseTContent = $('#BarraPrincipal_CPTitulo').html();
 var restServer=[SUSTITUIRXRESTSERVER];
 var attributes=[SUSTITUIRXATTRIBUTES];
 var visualizeWizardMode='MASTER';
 var options = { jrsAuth:[SUSTITUIRXAUTENTICACION]
,jrsUrl:[SUSTITUIRXJASPERURL]
,folderUri:[SUSTITUIRXPFOLDER]
,appName:[SUSTITUIRXAPP]
,userName:[SUSTITUIRXIDENTITY]
,params_plan:[SUSTITUIRXPARAMETROS]
,attributes:[SUSTITUIRXATTRIBUTES]}; 
 visualizeWizard.create(options);
 visualizeWizard.launchVisualizeJs(visualizeWizardMode);"


    ''' <summary>
    ''' Evaluates the repository's SQLNbFormulario formula, requires a JRVisor result and a renewed
    ''' identity, then fills the template. Any failed step ends the method without output.
    ''' </summary>
    Public Sub CargarListadoDeInformes()
        Try
            Dim strRutaAcceso As String = String.Empty
            Dim strBaseUri As String = String.Empty
            Dim baseOptions As String = String.Empty
            Dim intervalScript As Integer
            Dim intervalAux As Integer

            Dim pC As New cCalculo_ParaDefinirUnJRVisor(CCom)
            pC.StrCalculo = pRepJRv.SQLNbFormulario

            Dim MError As String = String.Empty
            pC.ActualizarResultadoCalculo(Nothing, Nothing, Nothing, MError, CDebugItem.eTipoCodigo.Pagina, "CargarVisorDeInformes")

            ' A result of any other type ends loading silently, before the identity is renewed.
            If Not TypeOf (pC.Resultado) Is cCalculoFormularioResultadoJRVisor Then Exit Sub
            If Not pRepJRv.RenovarIdentidad(MError) Then Exit Sub
            Dim pR As cCalculoFormularioResultadoJRVisor = CType(pC.Resultado, cCalculoFormularioResultadoJRVisor)

            If pR.miReportInfo Is Nothing Then
                Exit Sub
            Else
                Dim mri As cReportInfo = pR.miReportInfo

                strRutaAcceso = String.Empty


                If mri Is Nothing Then Exit Sub

                Dim miHT As Hashtable = mri.strAtributos
                If (cUtilCadena.IsNotNull(mri.Configuracion.URL)) Then
                    ' The id "srcvisualize" keeps the visualize.js script tag from being added
                    ' twice to the header.
                    If (Me.Page.Header.FindControl("srcvisualize") Is Nothing) Then
                        Header.Controls.Add(cUtilMisc.fAux_HeaderScript(mri.Configuracion.URL, String.Empty, "srcvisualize"))
                    End If
                End If

                ' {jrsAuth:{user:∑,pass:¬,org:π},jrsUrl:'http://localhost:8080/jasperserver',folderUri:'/visualize/Almacen'}
                Dim uJsonAuth As String = cUtilReport_Jasper.RI2ScripDeAutenticacion(CCom, mri)
                ' The server base is the script URL minus its "/client/visualize.js" suffix, so
                ' ".../jasperserver/client/visualize.js" becomes ".../jasperserver".
                strBaseUri = mri.Configuracion.URL.Replace("/client/visualize.js", String.Empty)
                ' The helper's output is wrapped in braces so that it forms an object literal for
                ' jrsAuth.
                uJsonAuth = "{" & uJsonAuth & "}"
                baseOptions = pScriptWizardLauncher.Replace("[SUSTITUIRXAUTENTICACION]", uJsonAuth)
                baseOptions = baseOptions.Replace("[SUSTITUIRXJASPERURL]", cUtilCadena.Str2JavascriptParametro(strBaseUri, "'"))
                baseOptions = baseOptions.Replace("[SUSTITUIRXPFOLDER]", cUtilCadena.Str2JavascriptParametro(pR.miReportInfo.RutaInforme, "'"))
                ' crear el UserName
                Dim strApp As String = CCom.AppKey
                Dim Identity As String = pRepJRv.Identity
                baseOptions = baseOptions.Replace("[SUSTITUIRXRESTSERVER]", cUtilCadena.Str2JavascriptParametro(CCom.Get_ConfigValue2("CONFIG_JASPER_RESTSERVER"), "'"))
                baseOptions = baseOptions.Replace("[SUSTITUIRXAPP]", cUtilCadena.Str2JavascriptParametro(strApp, "'"))
                baseOptions = baseOptions.Replace("[SUSTITUIRXIDENTITY]", cUtilCadena.Str2JavascriptParametro(Identity, "'"))

                ' Refresh interval is the notice time minus 5000 ms, with a floor of 120000. For
                ' example, 300000 gives 295000, while 60000 gives 55000, which is raised to
                ' 120000.
                intervalAux = CInt((cAUxAvisos.TimeMsegAvisos(CCom) - 5000))
                intervalScript = 120000
                If (intervalAux < intervalScript) Then intervalAux = intervalScript

                baseOptions = baseOptions.Replace("[SUSTITUIRXINTERVAL]", intervalAux.ToString)
                ' Cargar todos los atributos
                Dim strParameters As Hashtable = mri.strParameters
                Dim wizardParams As New StringBuilder
                Dim sepAux As String = String.Empty

                ' Builds a JavaScript array of {name, value} objects from the report parameters,
                ' separated by commas after the first entry.
                If (strParameters.Count > 0) Then

                    wizardParams.Append("[")
                    For Each strKey As String In strParameters.Keys
                        Dim objVL As Object = strParameters.Item(strKey)
                        wizardParams.Append(sepAux & "{name:" & cUtilCadena.Str2JavascriptParametro(strKey, "'"))
                        ' Boolean and String are tested before IsNumeric. Without that order, True
                        ' would be caught as numeric and a string such as "7" would lose its
                        ' quotes.
                        If TypeOf (objVL) Is Boolean Then
                            wizardParams.Append(",value:" & CStr(IIf(CBool(objVL), "true", "false")))
                        ElseIf TypeOf (objVL) Is String Then
                            wizardParams.Append(",value:" & cUtilCadena.Str2JavascriptParametro(objVL.ToString, "'"))
                        ElseIf IsNumeric(objVL) Then
                            ' Invariant culture keeps the decimal point as ".", so 2.5 becomes 2.5
                            ' and not the locale's "2,5".
                            wizardParams.Append(",value:" & CDbl(objVL).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            wizardParams.Append(",value:" & cUtilCadena.Str2JavascriptParametro(objVL.ToString, "'"))
                        End If
                        wizardParams.Append("}")
                        sepAux = ","
                    Next
                    wizardParams.Append("]")

                Else

                    ' When there are no parameters, a single placeholder entry is sent, so
                    ' params_plan is never an empty array.
                    wizardParams.Append("[{name:'noseusa',value:'x'}]")
                End If
                baseOptions = baseOptions.Replace("[SUSTITUIRXPARAMETROS]", wizardParams.ToString)

                Dim attributesJ As New StringBuilder
                sepAux = String.Empty
                ' The "height" and "min-height" attributes are not passed to the script. They are
                ' applied as CSS on the preview container, with "px" added to numeric values (500
                ' becomes "500px", "50%" stays as is). Nothing values are skipped, and an empty
                ' table yields the literal null.
                If (miHT.Count > 0) Then
                    attributesJ.Append("[")
                    For Each StrAt As String In miHT.Keys
                        Dim objVL As Object = miHT.Item(StrAt)
                        If (objVL IsNot Nothing) Then
                            If (StrAt.ToLower.Trim = "min-height") Then
                                container_preview_ifr.Style("min-height") = objVL.ToString.Trim & CStr(IIf(IsNumeric(objVL), "px", String.Empty))
                            ElseIf (StrAt.ToLower.Trim = "height") Then
                                container_preview_ifr.Style("height") = objVL.ToString.Trim & CStr(IIf(IsNumeric(objVL), "px", String.Empty))
                            Else
                                'Añadir
                                attributesJ.Append(sepAux & "{name:" & cUtilCadena.Str2JavascriptParametro(StrAt.Trim, "'") & ",value:" & cUtilCadena.Str2JavascriptParametro(objVL.ToString.Trim, "'") & "}")
                                sepAux = ","
                            End If
                        End If
                    Next
                    attributesJ.Append("]")
                Else
                    attributesJ.Append("null")
                End If
                baseOptions = baseOptions.Replace("[SUSTITUIRXATTRIBUTES]", attributesJ.ToString)

                ' The filled script is added only once, under the id "srcvisualizeAuth".
                If (MyBody.FindControl("srcvisualizeAuth") Is Nothing) Then
                    MyBody.Controls.Add(cUtilMisc.fAux_Script(baseOptions, "srcvisualizeAuth"))
                End If

                ' The viewer div takes the full width of the Bootstrap grid row and gets a minimum
                ' height of 600px.
                DivJRViwer.Style("width") = "100%"
                DivJRViwer.Attributes.Item("class") = "row col-lg-12 col-md-12 col-sm-12 col-xs-12"
                DivJRViwer.Style("min-height") = "600px"

                If mri.UsarCredenciales Then
                    iframeA.Attributes("src") = strRutaAcceso
                End If
            End If

        Catch ex As Exception
            ' Any exception during loading is logged and shown as an alert placed in MyBody, and
            ' the page still renders.
            cUtilMisc.LogExcepcionYAlert(Me, ex, CCom, "CargarVisorDeInformes", Me, "MyBody")
        End Try
    End Sub


End Class
