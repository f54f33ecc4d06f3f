Namespace _Apunte

    ''' <summary>What a file belongs to.</summary>
    Public Enum eTipoOrigenArchivo
        AgendaTrabajo = 1
    End Enum

    ''' <summary>A file of an agenda item (table AgendaArchivo, contents included); until stored it lives at RutaArchivoTemporal.</summary>
    <Serializable()> Public Class cAgendaArchivo
        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
        Public Descripcion As String = String.Empty
        Public Modificado As Boolean
        Public IdContrato As Long
        Public QuienIncorporaNb As String = String.Empty
        Public QuienIncorporaApell As String = String.Empty
        Public RutaArchivoTemporal As String = String.Empty
        Public Tamano As Long
        Public TipoOrigen As eTipoOrigenArchivo = eTipoOrigenArchivo.AgendaTrabajo
        Public IdOrigen As String = String.Empty
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>Stores the file (read from its temporary path) for its item; Id becomes its row.</summary>
        Public Function Insert() As Boolean
            Try
                pCom.BaseDatos.Ejecutar("INSERT INTO AgendaArchivo (IdAgenda, Nombre, Descripcion, IdContrato, Tamano, Fecha, Contenido) VALUES (@p0, @p1, @p2, @p3, @p4, datetime('now','localtime'), @p5)",
                                        IdOrigen, Nombre, Descripcion, IdContrato, Tamano, IO.File.ReadAllBytes(RutaArchivoTemporal))
                Id = pCom.BaseDatos.UltimoId.ToString
                Modificado = False
                Return True
            Catch ex As Exception
                pCom.TrataError(ex.Message, "cAgendaArchivo.Insert")
                Return False
            End Try
        End Function
    End Class
End Namespace
