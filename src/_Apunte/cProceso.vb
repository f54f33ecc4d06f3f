Namespace _Apunte

    ''' <summary>A running process: an agenda item that follows a catalogue process's phases.</summary>
    <Serializable()> Partial Public Class cProceso
        Public Id As Long = 0
        Public AgendaId As Long
        Public CatalogProcesoId As Long
        Public CatalogFaseId As Long
        <NonSerialized()> Private pCom As cComunArea

        ''' <summary>A catalogue process as listed to choose from.</summary>
        <Serializable()> Public Class cProcesoNano
            Public Id As String
            Public Nombre As String
        End Class

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>
        ''' The active processes of the catalogue, by name. Restringido keeps those whose name
        ''' contains Filtro.
        ''' </summary>
        Public Shared Function ListaProcesos(ByVal Com As cComunArea, ByVal Restringido As Boolean, ByVal Filtro As String) As Collection
            Dim Lista As New Collection
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, Nombre FROM CatalogProceso WHERE Activo = 1 AND (@p0 = 0 OR Nombre LIKE '%' || @p1 || '%') ORDER BY Nombre", If(Restringido, 1, 0), If(Filtro, String.Empty))
            Do Until s.EOF
                Lista.Add(New cProcesoNano With {.Id = CStr(s.Campo("Id")), .Nombre = s.Campo("Nombre") & ""}, CStr(s.Campo("Id")))
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>Stores a new process in its catalogue's first phase.</summary>
        Public Sub Save(ByVal Com As cComunArea)
            If Id <> 0 Then Exit Sub
            If CatalogFaseId = 0 Then
                Dim Fase As Object = Com.BaseDatos.Escalar("SELECT Id FROM CatalogFase WHERE CatalogProcesoId = @p0 ORDER BY Orden, Id LIMIT 1", CatalogProcesoId)
                If Not Fase Is Nothing AndAlso Not IsDBNull(Fase) Then CatalogFaseId = CLng(Fase)
            End If
            Com.BaseDatos.Ejecutar("INSERT INTO Proceso (IdAgenda, CatalogProcesoId, CatalogFaseId, FechaInicio) VALUES (@p0, @p1, @p2, datetime('now','localtime'))", AgendaId, CatalogProcesoId, CatalogFaseId)
            Id = Com.BaseDatos.UltimoId
        End Sub
    End Class
End Namespace
