Namespace _Apunte

    Partial Public Class cComunArea

        ''' <summary>Whether the browser is Internet Explorer 8 or older.</summary>
        Public Function EsExplorer8_O__Menor() As Boolean
            Return cUtilMisc.EsExplorer8_O__Menor(HttpContext.Current.Handler)
        End Function

        ''' <summary>The system's time zone: CONFIG_TIMEZONE's value, else the server's.</summary>
        Public Function TimeZoneSistema() As TimeZoneInfo
            Return TimeZonePorId(Get_ConfigValue2("CONFIG_TIMEZONE"))
        End Function

        ''' <summary>The user's time zone: the employee's own, else the system's.</summary>
        Public Function TimeZoneUsuario() As TimeZoneInfo
            If pEmpleado Is Nothing OrElse cUtilCadena.IsNull(pEmpleado.TimeZone) Then Return TimeZoneSistema()
            Return TimeZonePorId(pEmpleado.TimeZone)
        End Function

        Private Shared Function TimeZonePorId(ByVal Id As String) As TimeZoneInfo
            If cUtilCadena.IsNull(Id) Then Return TimeZoneInfo.Local
            Return TimeZoneInfo.FindSystemTimeZoneById(Id)
        End Function

        ''' <summary>The time zones the employees use (the system's included).</summary>
        Public Function Get_TimeZonesUtilizadas() As List(Of String)
            Dim Lista As New List(Of String) From {TimeZoneSistema.Id}
            Dim s As New cSelect_(pBaseDatos, "SELECT DISTINCT TimeZone FROM Empleado WHERE TimeZone IS NOT NULL AND TimeZone <> ''")
            Do Until s.EOF
                Dim Id As String = TimeZonePorId(CStr(s.Campo("TimeZone"))).Id
                If Not Lista.Contains(Id) Then Lista.Add(Id)
                s.MoveNext()
            Loop
            Return Lista
        End Function
    End Class
End Namespace
