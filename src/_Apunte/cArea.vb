Namespace _Apunte

    ''' <summary>An area of the organisation chart, with the areas below it.</summary>
    <Serializable()> Public Class cArea
        Public Id As Long
        Public Nombre As String = String.Empty
        Public Nivel As Integer
        Public AreaTipo As Long
        Public IdIcono As Object
        Private pInferiores As New Collection

        ''' <summary>The areas right below, keyed by id.</summary>
        Public Function AreasInferiores(ByVal Recargar As Boolean) As Collection
            Return pInferiores
        End Function

        Friend Sub AniadirInferior(ByVal Area As cArea)
            pInferiores.Add(Area, CStr(Area.Id))
        End Sub
    End Class

    ''' <summary>The organisation chart: the areas as a tree (table Area, IdPadre).</summary>
    <Serializable()> Public Class cOrganigramaAreas
        ''' <summary>The areas with no parent, keyed by id.</summary>
        Public AreasRaiz As New Collection

        Public Sub New(ByVal Com As cComunArea)
            Dim Todas As New Dictionary(Of Long, cArea)
            Dim Padres As New Dictionary(Of Long, Long)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, Nombre, IdPadre, Nivel, AreaTipo, IdIcono FROM Area ORDER BY Nivel, Nombre")
            Do Until s.EOF
                Dim A As New cArea With {.Id = CLng(s.Campo("Id")), .Nombre = s.Campo("Nombre") & "", .Nivel = s.CampoNumSiExiste("Nivel"), .AreaTipo = s.CampoNumSiExiste("AreaTipo"), .IdIcono = s.Campo("IdIcono")}
                Todas(A.Id) = A
                If Not IsDBNull(s.Campo("IdPadre")) Then Padres(A.Id) = CLng(s.Campo("IdPadre"))
                s.MoveNext()
            Loop
            For Each A As cArea In Todas.Values
                If Padres.ContainsKey(A.Id) AndAlso Todas.ContainsKey(Padres(A.Id)) Then Todas(Padres(A.Id)).AniadirInferior(A) Else AreasRaiz.Add(A, CStr(A.Id))
            Next
        End Sub
    End Class

    Partial Public Class cComunArea
        ''' <summary>The organisation chart (read again with Recargar).</summary>
        Public Function OrganigramaAreas(ByVal Recargar As Boolean) As cOrganigramaAreas
            Return New cOrganigramaAreas(Me)
        End Function
    End Class
End Namespace
