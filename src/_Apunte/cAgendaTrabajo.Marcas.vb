Namespace _Apunte

    Partial Public Class cAgendaTrabajo

        ''' <summary>Sets the read flag of the user's own rows in the items Ids ("12,30").</summary>
        Public Shared Sub MarcarComoVistos(ByVal Com As cComunArea, ByVal Visto As Boolean, ByVal Ids As String)
            CambiarEnMisFilas(Com, "Visto", Visto, Ids)
        End Sub

        ''' <summary>Sets the follow-up mark of the user's own rows in the items Ids ("12,30").</summary>
        Public Shared Sub MarcarSeguimientoMasivo(ByVal Com As cComunArea, ByVal Marca As Boolean, ByVal Ids As String)
            CambiarEnMisFilas(Com, "Marca", Marca, Ids)
        End Sub

        Private Shared Sub CambiarEnMisFilas(ByVal Com As cComunArea, ByVal Columna As String, ByVal Valor As Boolean, ByVal Ids As String)
            Dim Valores As New List(Of Object) From {If(Valor, 1, 0), Com.MiContratoId}
            Dim Marcadores As New List(Of String)
            For Each IdTxt As String In Ids.Split(","c)
                Valores.Add(CLng(IdTxt.Trim))
                Marcadores.Add("@p" & (Valores.Count - 1).ToString)
            Next
            Com.BaseDatos.Ejecutar("UPDATE AgendaTrabajo SET " & Columna & " = @p0 WHERE ContratoId = @p1 AND IdAgenda IN (" & String.Join(",", Marcadores) & ")", Valores.ToArray)
        End Sub
    End Class
End Namespace
