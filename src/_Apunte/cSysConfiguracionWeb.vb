Namespace _Apunte

    ''' <summary>The layout settings of the process page, read from Configuracion.</summary>
    Public Class cSysConfiguracionWeb

        ''' <summary>A setting's value as a member of its enum (by name, ignoring case); Defecto when it is none.</summary>
        Private Shared Function Str2Enum(Of T As Structure)(ByVal Valor As String, ByVal Defecto As T) As T
            Dim e As T
            If [Enum].TryParse(Of T)(If(Valor, String.Empty).Trim, True, e) Then Return e
            Return Defecto
        End Function

        ''' <summary>Where the section tabs go (CONFIG_PROCESO_SECCIONES_POSICION).</summary>
        Public Class PosicionSecciones
            Public Enum ePosicionSecciones
                Arriba = 0
                Izquierda = 1
                Left = 1
                Vertical = 2
                Lateral_1 = 3
                TabLateral = 4
            End Enum

            Public Shared Function Str2ePosicionSecciones(ByVal Valor As String) As ePosicionSecciones
                Return Str2Enum(Valor, ePosicionSecciones.Arriba)
            End Function

            Public Shared Function PosicionConfig(ByVal Com As cComunArea) As ePosicionSecciones
                Return Str2ePosicionSecciones(Com.Get_ConfigValue2("CONFIG_PROCESO_SECCIONES_POSICION"))
            End Function
        End Class

        ''' <summary>Where the branch bar goes (CONFIG_PROCESO_BIFIRCACIONES_POSICION).</summary>
        Public Class PosicionBifurcaciones
            Public Enum ePosicionBifurcaciones
                Arriba = 0
                Abajo = 1
                Derecha = 1
                Ambas = 2
            End Enum

            Public Shared Function Str2ePosicionBifurcaciones(ByVal Valor As String) As ePosicionBifurcaciones
                Return Str2Enum(Valor, ePosicionBifurcaciones.Arriba)
            End Function
        End Class

        ''' <summary>Where the action buttons go in the left layout (CONFIG_PROCESO_ACCIONES_POSICION).</summary>
        Public Class PosicionAcciones
            Public Enum PosicionAcciones
                Arriba = 0
                Izquierda = 1
            End Enum

            Public Shared Function Str2ePosicionAcciones(ByVal Valor As String) As PosicionAcciones
                Return Str2Enum(Valor, PosicionAcciones.Arriba)
            End Function
        End Class

        ''' <summary>How an agenda item is presented (CONFIG_AGENDA_MODO_PRESENTACION).</summary>
        Public Class MododoDePresentacionAgenda
            Public Enum eMododoDePresentacionAgenda
                Normal = 0
                Simple = 1
            End Enum

            Public Shared Function Str2eMododoDePresentacionAgenda(ByVal Valor As String) As eMododoDePresentacionAgenda
                Return Str2Enum(Valor, eMododoDePresentacionAgenda.Normal)
            End Function
        End Class
    End Class
End Namespace
