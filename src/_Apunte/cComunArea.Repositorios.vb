Namespace _Apunte

    Partial Public Class cComunArea
        ''' <summary>The development form schema, read instead of the catalogue by development repositories; Nothing when none is loaded.</summary>
        Public MiEsquemaXMLDev As cSys_EsquemaXMLBase

        ''' <summary>The repository with that id, or Nothing.</summary>
        Public Function RepositorioXId(ByVal Id As String, ByVal Reservado As Object) As cRepositorio
            Dim Rep As New cRepositorio(Me)
            If Not Rep.LoadXId(Id) Then Return Nothing
            If Rep.Tipo = cRepositorio.eTipo.JasperReports Then
                Dim Informe As New cRepositorioJRView(Me)
                Informe.LoadXId(Id)
                Return Informe
            End If
            Return Rep
        End Function

        ''' <summary>The first repository of that type, or Nothing.</summary>
        Public Function RepositorioXTipo(ByVal Tipo As cRepositorio.eTipo, ByVal Reservado As Object) As cRepositorio
            Dim Id As Object = pBaseDatos.Escalar("SELECT Id FROM Repositorio WHERE Tipo = @p0 ORDER BY Id LIMIT 1", CInt(Tipo))
            If Id Is Nothing OrElse IsDBNull(Id) Then Return Nothing
            Return RepositorioXId(CStr(Id), Reservado)
        End Function

        ''' <summary>The repositories that are not hidden, by name.</summary>
        Public Function RepositoriosVisibles() As List(Of cRepositorio)
            Dim Lista As New List(Of cRepositorio)
            For Each Fila As DataRow In pBaseDatos.Tabla("SELECT Id FROM Repositorio WHERE Oculto = 0 ORDER BY Nombre").Rows
                Lista.Add(RepositorioXId(CStr(Fila("Id")), Nothing))
            Next
            Return Lista
        End Function
    End Class
End Namespace
