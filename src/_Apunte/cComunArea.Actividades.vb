Namespace _Apunte

    Partial Public Class cComunArea

        ''' <summary>Sets the follow-up mark (0 or 1) of the user's own row in an agenda item.</summary>
        Public Sub CambiarMarcaEnPGS(ByVal IdAgenda As Long, ByVal Marca As Integer)
            pBaseDatos.Ejecutar("UPDATE AgendaTrabajo SET Marca = @p0 WHERE IdAgenda = @p1 AND ContratoId = @p2", Marca, IdAgenda, MiContratoId)
        End Sub

        ''' <summary>Sets the read flag (0 or 1) of the user's own row in an agenda item.</summary>
        Public Sub CambiarVistoEnPGS(ByVal IdAgenda As Long, ByVal Visto As Integer)
            pBaseDatos.Ejecutar("UPDATE AgendaTrabajo SET Visto = @p0 WHERE IdAgenda = @p1 AND ContratoId = @p2", Visto, IdAgenda, MiContratoId)
        End Sub
    End Class
End Namespace
