Partial Public Module cUtilMisc

    ''' <summary>The page title for a repository: the application's name and the repository's extended title (else its name).</summary>
    Public Function CalcularTituloDePagina(ByVal Com As cComunArea, ByVal Rep As cRepositorio) As String
        Return CalcularTituloDePagina(Com, If(cUtilCadena.IsNull(Rep.TituloExtendido), Rep.Nombre, Rep.TituloExtendido))
    End Function

    ''' <summary>A hidden input naming the page's database (its file name), for the page's scripts.</summary>
    Public Function HiddenControlCadenaConex(ByVal Nombre As String, ByVal Bd As cbasedatos) As Control
        Return New HtmlInputHidden With {.ID = "HiddenCadenaConex" & Nombre, .Value = IO.Path.GetFileName(cbasedatos.RutaFichero())}
    End Function
End Module
