''' <summary>Puts the signed-in user's values into a stored text (a list node's SQL).</summary>
Public Class cUtilSustituirVariables

    ''' <summary>
    ''' The text with the user's variables replaced: [@MiContratoId], [@MiPersonalId] and
    ''' [@MiAreaId] (any case). Nothing gives an empty text.
    ''' </summary>
    Public Shared Function SustituirVariables(ByVal Com As _Apunte.cComunArea, ByVal Texto As String, ByVal DatoProceso As Object, ByVal Prefijo As String, ByVal Agenda As Object,
                                              ByVal Formulario As Object, ByVal Modo As _Apunte.cDatoProceso.eModoSqlValue, ByVal ConUsuario As Boolean, ByVal ConAgenda As Boolean,
                                              ByVal ConFormulario As Boolean, ByVal Nivel As Integer) As String
        If String.IsNullOrEmpty(Texto) Then Return String.Empty
        Dim Resultado As String = Texto
        Resultado = Replace(Resultado, "[@MiContratoId]", Com.MiContratoId.ToString, 1, -1, CompareMethod.Text)
        Resultado = Replace(Resultado, "[@MiPersonalId]", Com.MiPersonalId.ToString, 1, -1, CompareMethod.Text)
        Resultado = Replace(Resultado, "[@MiAreaId]", Com.MiAreaId.ToString, 1, -1, CompareMethod.Text)
        Return Resultado
    End Function
End Class
