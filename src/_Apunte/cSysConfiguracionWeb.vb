Namespace _Apunte

    ''' <summary>The layout settings of the process page, read from Configuracion.</summary>
    Public Class cSysConfiguracionWeb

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
                Dim e As ePosicionSecciones
                If [Enum].TryParse(Of ePosicionSecciones)(If(Valor, String.Empty).Trim, True, e) Then Return e
                Return ePosicionSecciones.Arriba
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
                Dim e As ePosicionBifurcaciones
                If [Enum].TryParse(Of ePosicionBifurcaciones)(If(Valor, String.Empty).Trim, True, e) Then Return e
                Return ePosicionBifurcaciones.Arriba
            End Function
        End Class

        ''' <summary>Where the action buttons go in the left layout (CONFIG_PROCESO_ACCIONES_POSICION).</summary>
        Public Class PosicionAcciones
            Public Enum PosicionAcciones
                Arriba = 0
                Izquierda = 1
            End Enum

            Public Shared Function Str2ePosicionAcciones(ByVal Valor As String) As PosicionAcciones
                Dim e As PosicionAcciones
                If [Enum].TryParse(Of PosicionAcciones)(If(Valor, String.Empty).Trim, True, e) Then Return e
                Return PosicionAcciones.Arriba
            End Function
        End Class

        ''' <summary>How an agenda item is presented (CONFIG_AGENDA_MODO_PRESENTACION).</summary>
        Public Class MododoDePresentacionAgenda
            Public Enum eMododoDePresentacionAgenda
                Normal = 0
                Simple = 1
            End Enum

            Public Shared Function Str2eMododoDePresentacionAgenda(ByVal Valor As String) As eMododoDePresentacionAgenda
                Dim e As eMododoDePresentacionAgenda
                If [Enum].TryParse(Of eMododoDePresentacionAgenda)(If(Valor, String.Empty).Trim, True, e) Then Return e
                Return eMododoDePresentacionAgenda.Normal
            End Function
        End Class
    End Class
End Namespace
