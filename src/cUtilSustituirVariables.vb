''' <summary>Puts the signed-in user's values, and a form's, into a stored text (a list node's SQL, a search).</summary>
Public Class cUtilSustituirVariables

    ''' <summary>
    ''' The text with the user's variables replaced: [@MiContratoId], [@MiPersonalId] and
    ''' [@MiAreaId] (any case); with ConFormulario, [@FRM!field] by the form's field value as an SQL
    ''' text literal ('' doubled quotes). Nothing gives an empty text.
    ''' </summary>
    Public Shared Function SustituirVariables(ByVal Com As _Apunte.cComunArea, ByVal Texto As String, ByVal DatoProceso As Object, ByVal Prefijo As String, ByVal Agenda As Object,
                                              ByVal Formulario As Object, ByVal Modo As _Apunte.cDatoProceso.eModoSqlValue, ByVal ConUsuario As Boolean, ByVal ConAgenda As Boolean,
                                              ByVal ConFormulario As Boolean, ByVal Nivel As Integer) As String
        If String.IsNullOrEmpty(Texto) Then Return String.Empty
        Dim Resultado As String = Texto
        Resultado = Replace(Resultado, "[@MiContratoId]", Com.MiContratoId.ToString, 1, -1, CompareMethod.Text)
        Resultado = Replace(Resultado, "[@MiPersonalId]", Com.MiPersonalId.ToString, 1, -1, CompareMethod.Text)
        Resultado = Replace(Resultado, "[@MiAreaId]", Com.MiAreaId.ToString, 1, -1, CompareMethod.Text)
        Dim F As _Apunte.cCatalogFormulario = TryCast(Formulario, _Apunte.cCatalogFormulario)
        If ConFormulario AndAlso F IsNot Nothing Then
            For Each Campo As _Apunte.cCatalogProcesoCampo In F.CamposFormulario
                Resultado = Replace(Resultado, "[@FRM!" & Campo.Nombre & "]", "'" & Campo.Valor.Replace("'", "''") & "'", 1, -1, CompareMethod.Text)
            Next
        End If
        Return Resultado
    End Function

    ''' <summary>The text with the signed-in user's variables replaced.</summary>
    Public Shared Function SustituirVariables_Perfil(ByVal Com As _Apunte.cComunArea, ByVal Texto As String) As String
        Return SustituirVariables(Com, Texto, Nothing, Nothing, Nothing, Nothing, _Apunte.cDatoProceso.eModoSqlValue.Normal, True, False, False, 0)
    End Function
End Class
