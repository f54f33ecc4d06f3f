Namespace _Apunte

    Partial Public Class cDatoProceso
        ''' <summary>How a substituted value is written: as it is, or for an SQL text.</summary>
        Public Enum eModoSqlValue
            Normal = 0
            Sql = 1
        End Enum
    End Class
End Namespace
