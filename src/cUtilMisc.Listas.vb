''' <summary>The string checks of cUtilCadena, to be called unqualified.</summary>
Partial Public Module cUtilMisc

    Public Function IsNull(ByVal Valor As Object) As Boolean
        Return cUtilCadena.IsNull(Valor)
    End Function

    Public Function IsNotNull(ByVal Valor As Object) As Boolean
        Return cUtilCadena.IsNotNull(Valor)
    End Function

    Public Function Str2StrNum(ByVal Valor As Object, ByVal PorDefecto As String) As String
        Return cUtilCadena.Str2StrNum(Valor, PorDefecto)
    End Function
End Module
