''' <summary>Result functions run by WFProceso after a branch's action: agenda links keep the page's window mode.</summary>
Public Class cEjecutorDeFuncionesResultado_En_WFProceso_Al_AvanzarFase
    Inherits cEjecutorDeFuncionesResultado
    Private pNuevaVentana As Boolean

    Public Sub New(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal Agenda As cAgenda, ByVal NuevaVentana As Boolean)
        MyBase.New(Com)
        pNuevaVentana = NuevaVentana
    End Sub

    Protected Overrides Function UrlAgenda(ByVal IdAgenda As String) As String
        Return MyBase.UrlAgenda(IdAgenda) & If(pNuevaVentana, String.Empty, "&navigate=1")
    End Function
End Class

''' <summary>
''' Result functions run on a page with a form: messages are shown, a redirect is followed.
''' Without a page (a call with no postback) the messages are only kept in Mensajes.
''' </summary>
Public Class cEjecutorDeFuncionesResultado_ParaUsarEnFormularios
    Inherits cEjecutorDeFuncionesResultado
    Private pPagina As Page
    Public Mensajes As String = String.Empty

    Public Sub New(ByVal Control As Control, ByVal Pagina As Page)
        MyBase.New(CType(Pagina.Session(cComunArea.SESION), cComunArea))
        pPagina = Pagina
    End Sub

    Public Sub New(ByVal Com As cComunArea)
        MyBase.New(Com)
    End Sub

    ''' <summary>Runs the results in order until one stops them; Err collects the failures.</summary>
    Public Sub EjecutarFuncionesResultado(ByVal Calculo As cCalculoAccionResultados, ByRef Err As String)
        Dim Url As String = String.Empty
        For Each R As cAccionResultadoCalculo In Calculo.Resultados
            Dim Valor As String = String.Empty
            EjecutarFuncionResultado(R, True, Valor)
            If cUtilCadena.IsNotNull(Valor) Then Err = (Err & " " & Valor).Trim
            Mensajes = (Mensajes & " " & MensajeDeInformacionAlUsuario).Trim
            If cUtilCadena.IsNotNull(MensajeDeInformacionAlUsuario) AndAlso pPagina IsNot Nothing Then cUtilMisc.sMensajeAlert(MensajeDeInformacionAlUsuario, String.Empty, cApunteGen.eTiposDeAlert.Information, pPagina, "MyBody")
            If cUtilCadena.IsNotNull(URL2Redirect) Then Url = URL2Redirect
            If Not Continuar Then Exit For
        Next
        If cUtilCadena.IsNotNull(Url) AndAlso pPagina IsNot Nothing Then cUtilMisc.fAux_Script(pPagina, "location.href=" & cUtilCadena.Str2JavascriptParametro(Url, "'") & ";")
    End Sub
End Class
