Namespace _Apunte

    ''' <summary>An area of the organisation chart, with the areas below it.</summary>
    <Serializable()> Public Class cArea
        Public Id As Long
        Public Nombre As String = String.Empty
        Public Nivel As Integer
        ''' <summary>The area's type (AreaTipo), with the form its areas are edited in; Nothing when it has none.</summary>
        Public AreaTipo As cAreaTipo
        Public IdIcono As Object
        Private pInferiores As New Collection

        ''' <summary>The areas right below, keyed by id; with Todas every area below, at any depth.</summary>
        Public Function AreasInferiores(ByVal Todas As Boolean) As Collection
            If Not Todas Then Return pInferiores
            Dim Lista As New Collection
            For Each A As cArea In pInferiores
                Lista.Add(A, CStr(A.Id))
                For Each B As cArea In A.AreasInferiores(True)
                    Lista.Add(B, CStr(B.Id))
                Next
            Next
            Return Lista
        End Function

        Friend Sub AniadirInferior(ByVal Area As cArea)
            pInferiores.Add(Area, CStr(Area.Id))
        End Sub
    End Class

    ''' <summary>The organisation chart: the areas as a tree (table Area, IdPadre).</summary>
    <Serializable()> Public Class cOrganigramaAreas
        ''' <summary>The areas with no parent, keyed by id.</summary>
        Public AreasRaiz As New Collection
        ''' <summary>Every area, keyed by id.</summary>
        Public TodasLasAreas As New Collection

        Public Sub New(ByVal Com As cComunArea)
            Dim Todas As New Dictionary(Of Long, cArea)
            Dim Padres As New Dictionary(Of Long, Long)
            Dim Tipos As New Dictionary(Of Long, cAreaTipo)
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT Id, Nombre, Formulario FROM AreaTipo").Rows
                Tipos(CLng(Fila("Id"))) = New cAreaTipo With {.Id = CLng(Fila("Id")), .Nombre = Fila("Nombre") & "", .CatalogFormularioDesigner = Fila("Formulario") & ""}
            Next
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, Nombre, IdPadre, Nivel, AreaTipo, IdIcono FROM Area ORDER BY Nivel, Nombre")
            Do Until s.EOF
                Dim A As New cArea With {.Id = CLng(s.Campo("Id")), .Nombre = s.Campo("Nombre") & "", .Nivel = s.CampoNumSiExiste("Nivel"), .IdIcono = s.Campo("IdIcono")}
                If Tipos.ContainsKey(CLng(s.CampoNumSiExiste("AreaTipo"))) Then A.AreaTipo = Tipos(CLng(s.CampoNumSiExiste("AreaTipo")))
                Todas(A.Id) = A
                TodasLasAreas.Add(A, CStr(A.Id))
                If Not IsDBNull(s.Campo("IdPadre")) Then Padres(A.Id) = CLng(s.Campo("IdPadre"))
                s.MoveNext()
            Loop
            For Each A As cArea In Todas.Values
                If Padres.ContainsKey(A.Id) AndAlso Todas.ContainsKey(Padres(A.Id)) Then Todas(Padres(A.Id)).AniadirInferior(A) Else AreasRaiz.Add(A, CStr(A.Id))
            Next
        End Sub
    End Class

    ''' <summary>A type of area (table AreaTipo) and the form (CatalogFormularioDesigner) its areas are edited in.</summary>
    <Serializable()> Public Class cAreaTipo
        Public Id As Long
        Public Nombre As String = String.Empty
        Public CatalogFormularioDesigner As String = String.Empty
    End Class

    ''' <summary>A filter of the organisation chart (table AreaFiltro): the areas of a type, with the areas above them.</summary>
    <Serializable()> Public Class cAreaFiltro
        Public Id As String = String.Empty
        Public Descripcion As String = String.Empty
        Public AreaTipo As Long
        <NonSerialized()> Private pCom As cComunArea

        ''' <summary>The filters, keyed by id.</summary>
        Public Shared Function LeerAreaFiltros(ByVal Com As cComunArea) As Collection
            Dim Lista As New Collection
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT Id, Descripcion, AreaTipo FROM AreaFiltro ORDER BY Descripcion").Rows
                Dim F As New cAreaFiltro With {.Id = CStr(Fila("Id")), .Descripcion = Fila("Descripcion") & "", .AreaTipo = CLng(Fila("AreaTipo")), .pCom = Com}
                Lista.Add(F, F.Id)
            Next
            Return Lista
        End Function

        ''' <summary>The ids of the areas the filter shows: those of its type and every area above them (so the tree reaches them).</summary>
        Public Function FiltrarAreas(ByVal Reservado As Object) As Collection
            Dim Lista As New Collection
            For Each Fila As DataRow In pCom.BaseDatos.Tabla("WITH RECURSIVE Visibles(Id, IdPadre) AS (SELECT Id, IdPadre FROM Area WHERE AreaTipo = @p0 UNION SELECT a.Id, a.IdPadre FROM Area a JOIN Visibles v ON a.Id = v.IdPadre) SELECT DISTINCT Id FROM Visibles", AreaTipo).Rows
                Lista.Add(CStr(Fila("Id")), CStr(Fila("Id")))
            Next
            Return Lista
        End Function
    End Class

    Partial Public Class cComunArea
        ''' <summary>The organisation chart (read again with Recargar).</summary>
        Public Function OrganigramaAreas(ByVal Recargar As Boolean) As cOrganigramaAreas
            Return New cOrganigramaAreas(Me)
        End Function
    End Class
End Namespace
