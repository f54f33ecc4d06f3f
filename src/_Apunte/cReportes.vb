Namespace _Apunte

    ''' <summary>
    ''' A report repository: its calculation (SQLNbFormulario, column Calculo) describes the report
    ''' the pages show, and Identity is the user the report server is told about.
    ''' </summary>
    <Serializable()> Public Class cRepositorioJRView
        Inherits cRepositorio
        Public SQLNbFormulario As String = String.Empty
        Public Identity As String = String.Empty

        Public Sub New(ByVal Com As cComunArea)
            MyBase.New(Com)
        End Sub

        Public Shadows Function LoadXId(ByVal aId As String) As Boolean
            If Not MyBase.LoadXId(aId) Then Return False
            SQLNbFormulario = MiCom.BaseDatos.Escalar("SELECT Calculo FROM Repositorio WHERE Id = @p0", aId) & ""
            Return True
        End Function

        ''' <summary>Takes the signed-in user as the identity; False (and why) when there is none.</summary>
        Public Function RenovarIdentidad(ByRef Mensaje As String) As Boolean
            If Not MiCom.ConUsuario Then Mensaje = MiCom.GetWord("¬Usuario no autorizado", Nothing) : Return False
            Identity = MiCom.MiEmpleadoObject.Login
            Return True
        End Function
    End Class

    ''' <summary>The report server's settings: its client library (URL, …/client/visualize.js) and the account the pages log in with.</summary>
    <Serializable()> Public Class cConfigReporting_JasperReports
        Public URL As String = String.Empty
        Public Dominio As String = String.Empty
        Public Usuario As String = String.Empty
        Public Password As String = String.Empty
    End Class

    ''' <summary>An attribute of a report (its box's height…): valor is what was given.</summary>
    <Serializable()> Public Class cReportAtributo
        Public valor As Object

        Public Overrides Function ToString() As String
            Return If(valor, String.Empty).ToString
        End Function
    End Class

    ''' <summary>What a report page shows: the report (or folder) path, its parameters and attributes, and the server's settings.</summary>
    <Serializable()> Public Class cReportInfo
        Public RutaInforme As String = String.Empty
        Public Configuracion As New cConfigReporting_JasperReports
        ''' <summary>Parameter name → value.</summary>
        Public strParameters As New Hashtable
        ''' <summary>Attribute name → cReportAtributo.</summary>
        Public strAtributos As New Hashtable
        ''' <summary>The page opens the server's session in a hidden frame first.</summary>
        Public UsarCredenciales As Boolean

        Public Overrides Function ToString() As String
            Return RutaInforme
        End Function
    End Class

    <Serializable()> Public Class cCalculoFormularioResultadoJRVisor
        Public miReportInfo As cReportInfo
    End Class

    ''' <summary>
    ''' Evaluates a report repository's calculation: an SQL text (with the user's variables, see
    ''' cUtilSustituirVariables) whose rows (Clave, Valor) say "ruta" (the report or folder path),
    ''' "param:&lt;name&gt;", "atrib:&lt;name&gt;" and "credenciales" (1: open the server's session first).
    ''' </summary>
    Public Class cCalculo_ParaDefinirUnJRVisor
        Public StrCalculo As String = String.Empty
        Public Resultado As Object
        Private ReadOnly pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Sub ActualizarResultadoCalculo(ByVal Reservado As Object, ByVal Reservado2 As Object, ByVal Reservado3 As Object, ByRef DebugOError As String, ByVal Tipo As CDebugItem.eTipoCodigo, ByVal Contexto As String)
            Resultado = Nothing
            Try
                Dim RI As New cReportInfo
                RI.Configuracion.URL = pCom.Get_ConfigValue2("CONFIG_JASPER_URL")
                RI.Configuracion.Dominio = pCom.Get_ConfigValue2("CONFIG_JASPER_ORGANIZACION")
                RI.Configuracion.Usuario = pCom.Get_ConfigValue2("CONFIG_JASPER_USUARIO")
                RI.Configuracion.Password = pCom.Get_ConfigValue2("CONFIG_JASPER_PASSWORD")
                For Each Fila As DataRow In pCom.BaseDatos.Tabla(cUtilSustituirVariables.SustituirVariables_Perfil(pCom, StrCalculo)).Rows
                    Dim Clave As String = (Fila("Clave") & "").Trim
                    Select Case True
                        Case Clave.ToLower = "ruta" : RI.RutaInforme = Fila("Valor") & ""
                        Case Clave.ToLower = "credenciales" : RI.UsarCredenciales = cUtilCadena.Str2Bool(Fila("Valor"))
                        Case Clave.StartsWith("param:") : RI.strParameters(Clave.Substring(6)) = Fila("Valor")
                        Case Clave.StartsWith("atrib:") : RI.strAtributos(Clave.Substring(6)) = New cReportAtributo With {.valor = Fila("Valor")}
                    End Select
                Next
                Resultado = New cCalculoFormularioResultadoJRVisor With {.miReportInfo = RI}
            Catch ex As Exception
                DebugOError = Contexto & ": " & ex.Message
            End Try
        End Sub
    End Class

    ''' <summary>The report pages' scripts: the account the browser logs in to the report server with, and the call that draws a report.</summary>
    Public Class cUtilReport_Jasper
        ''' <summary>The account as the body of a script object (no braces): name, password, organization.</summary>
        Public Shared Function RI2ScripDeAutenticacion(ByVal Com As cComunArea, ByVal RI As cReportInfo) As String
            Return "name:" & cUtilCadena.Str2JavascriptParametro(RI.Configuracion.Usuario, "'") & ",password:" & cUtilCadena.Str2JavascriptParametro(RI.Configuracion.Password, "'") &
                   ",organization:" & cUtilCadena.Str2JavascriptParametro(RI.Configuracion.Dominio, "'")
        End Function

        ''' <summary>The script that draws the report into the container (its id) with its parameters.</summary>
        Public Shared Function RI2ScripVisualizeReport(ByVal Com As cComunArea, ByVal RI As cReportInfo, ByVal IdContenedor As String, ByVal UrlVisualize As String) As String
            Dim Parametros As New List(Of String)
            For Each Clave As String In RI.strParameters.Keys
                Parametros.Add(cUtilCadena.Str2JavascriptParametro(Clave, "'") & ":[" & cUtilCadena.Str2JavascriptParametro(RI.strParameters(Clave) & "", "'") & "]")
            Next
            Return "visualize({auth:{" & RI2ScripDeAutenticacion(Com, RI) & "}}, function(v){ v.report({resource:" & cUtilCadena.Str2JavascriptParametro(RI.RutaInforme, "'") &
                   ",container:'#" & IdContenedor & "',params:{" & String.Join(",", Parametros) & "}}); });"
        End Function
    End Class

    Partial Public Class cComunArea
        ''' <summary>The site's folder on disk, ending in a separator.</summary>
        Public ReadOnly Property SessionAppPath As String
            Get
                Return HttpRuntime.AppDomainAppPath
            End Get
        End Property

        ''' <summary>The application's name as the report server knows it.</summary>
        Public ReadOnly Property AppKey As String
            Get
                Return Get_ConfigValue2("CONFIG_APPKEY")
            End Get
        End Property
    End Class
End Namespace

Namespace _Comunes
    ''' <summary>Where a piece of code that is evaluated (a calculation) comes from, for its errors.</summary>
    Public Class CDebugItem
        Public Enum eTipoCodigo
            Pagina = 0
            UserCode = 1
            ReportVisor = 2
        End Enum
    End Class
End Namespace

''' <summary>The notices the pages poll for.</summary>
Public Class cAUxAvisos
    ''' <summary>How often (ms) the notices are read again (CONFIG_TIEMPO_AVISOS, default five minutes).</summary>
    Public Shared Function TimeMsegAvisos(ByVal Com As cComunArea) As Integer
        Return CInt(Com.Get_ConfigValue2LongValue("CONFIG_TIEMPO_AVISOS", 300000))
    End Function
End Class
