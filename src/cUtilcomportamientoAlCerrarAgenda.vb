''' <summary>The page history of the session, where a page that closes goes back to.</summary>
Public Module cUtilcomportamientoAlCerrarAgenda
    Private Const SESION_HISTORICO As String = "COMPORTAMIENTO_ALCERRAR_HISTORICO"

    Private Function Historico(ByVal Sesion As HttpSessionState) As List(Of String)
        Dim Lista As List(Of String) = TryCast(Sesion(SESION_HISTORICO), List(Of String))
        If Lista Is Nothing Then Lista = New List(Of String) : Sesion(SESION_HISTORICO) = Lista
        Return Lista
    End Function

    ''' <summary>Records the page's URL (relative) as the last one visited.</summary>
    Public Sub COMPORTAMIENTO_ALCERRAR_ANTERIOR_RegistrarPaginaenHistorico(ByVal Com As cComunArea, ByVal Pagina As Page)
        Dim Lista As List(Of String) = Historico(Pagina.Session)
        Dim Url As String = URLRelativa(Pagina.Request)
        If Lista.Count = 0 OrElse Lista(Lista.Count - 1) <> Url Then Lista.Add(Url)
    End Sub

    ''' <summary>The last page recorded; empty when none.</summary>
    Public Function COMPORTAMIENTO_ALCERRAR_ANTERIOR_UltimaPaginaEnHistorico(ByVal Com As cComunArea, ByVal Sesion As HttpSessionState) As String
        Dim Lista As List(Of String) = Historico(Sesion)
        Return If(Lista.Count = 0, String.Empty, Lista(Lista.Count - 1))
    End Function

    ''' <summary>Where an item's page goes when it closes in single-window mode: the last other page visited, else the start page.</summary>
    Public Function SalirDeLaPagina_EnModoVentanaUnica_GetNewURL(ByVal Com As cComunArea, ByVal IdAgenda As String, ByVal Sesion As HttpSessionState) As String
        Dim Lista As List(Of String) = Historico(Sesion)
        For i As Integer = Lista.Count - 1 To 0 Step -1
            If Not Lista(i).StartsWith("./WFProceso.aspx", StringComparison.OrdinalIgnoreCase) Then Return Lista(i)
        Next
        Return Com.Get_ConfigValue2String("CONFIG_PAGINA_DE_INICIO", "./WFInicioform.aspx")
    End Function

    ''' <summary>Drops what the session keeps of an item's page.</summary>
    Public Sub LimpiarSesion(ByVal IdAgenda As String, ByVal Sesion As HttpSessionState)
        Sesion.Remove("WFProceso" & IdAgenda)
    End Sub

End Module
