''' <summary>The string checks the pages call unqualified, as cUtilCadena has them.</summary>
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
