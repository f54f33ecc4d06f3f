Namespace _Apunte

    Partial Public Class cComunArea

        ''' <summary>Sets the follow-up mark (0 or 1) of the user's own row in an agenda item.</summary>
        Public Sub CambiarMarcaEnPGS(ByVal IdAgenda As Long, ByVal Marca As Integer)
            cAgendaTrabajo.MarcarSeguimientoMasivo(Me, Marca <> 0, IdAgenda.ToString)
        End Sub

        ''' <summary>Sets the read flag (0 or 1) of the user's own row in an agenda item.</summary>
        Public Sub CambiarVistoEnPGS(ByVal IdAgenda As Long, ByVal Visto As Integer)
            cAgendaTrabajo.MarcarComoVistos(Me, Visto <> 0, IdAgenda.ToString)
        End Sub
    End Class
End Namespace
