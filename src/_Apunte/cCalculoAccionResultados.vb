Namespace _Apunte

    ''' <summary>One result function an action computed: what to do (TiPoFuncion) with which value.</summary>
    <Serializable()> Public Class cAccionResultadoCalculo
        Public Enum eTipoFuncion
            ''' <summary>Tell the user Valor.</summary>
            Mensaje = 1
            ''' <summary>Go to the URL Valor.</summary>
            Redireccion = 2
            ''' <summary>Open the agenda item whose id is Valor.</summary>
            AbrirAgenda = 3
            ''' <summary>Run no more results.</summary>
            Detener = 4
        End Enum

        Public TiPoFuncion As eTipoFuncion
        Public Valor As String = String.Empty
    End Class

    ''' <summary>The result functions of an action: the rows (TipoFuncion, Valor) that its SQL returns.</summary>
    <Serializable()> Public Class cCalculoAccionResultados
        Public Resultados As New List(Of cAccionResultadoCalculo)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Bd As cbasedatos, ByVal Sql As String, ByVal ParamArray Valores() As Object)
            Me.New(Bd, New cSelect_(Bd, Sql, Valores))
        End Sub

        ''' <summary>The result functions in the rows of a query already run.</summary>
        Public Sub New(ByVal Bd As cbasedatos, ByVal s As cSelect_)
            Do Until s.EOF
                Resultados.Add(New cAccionResultadoCalculo With {.TiPoFuncion = CInt(s.CampoNumSiExiste("TipoFuncion")), .Valor = s.Campo("Valor") & ""})
                s.MoveNext()
            Loop
        End Sub
    End Class

    ''' <summary>Runs result functions: their message, where to go next and whether to go on.</summary>
    Public Class cEjecutorDeFuncionesResultado
        Public MensajeDeInformacionAlUsuario As String = String.Empty
        Public URL2Redirect As String = String.Empty
        Public IdAgenda2Redirect As String = String.Empty
        Public Continuar As Boolean = True
        Protected pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>The URL that opens an agenda item.</summary>
        Protected Overridable Function UrlAgenda(ByVal IdAgenda As String) As String
            Return "./WFProceso.aspx?Id=" & IdAgenda
        End Function

        ''' <summary>Runs one result; ValorCalculado gets an error text when it fails.</summary>
        Public Sub EjecutarFuncionResultado(ByVal Resultado As cAccionResultadoCalculo, ByVal Reservado As Boolean, ByRef ValorCalculado As String)
            MensajeDeInformacionAlUsuario = String.Empty : URL2Redirect = String.Empty : IdAgenda2Redirect = String.Empty
            Select Case Resultado.TiPoFuncion
                Case cAccionResultadoCalculo.eTipoFuncion.Mensaje
                    MensajeDeInformacionAlUsuario = pCom.GetWord(Resultado.Valor, Nothing)
                Case cAccionResultadoCalculo.eTipoFuncion.Redireccion
                    URL2Redirect = pCom.CrearCredencial(Resultado.Valor, String.Empty)
                Case cAccionResultadoCalculo.eTipoFuncion.AbrirAgenda
                    IdAgenda2Redirect = Resultado.Valor
                    URL2Redirect = pCom.CrearCredencial(UrlAgenda(Resultado.Valor), String.Empty)
                Case cAccionResultadoCalculo.eTipoFuncion.Detener
                    Continuar = False
                Case Else
                    ValorCalculado = pCom.GetWord("¬Función de resultado desconocida", Nothing) & " " & CInt(Resultado.TiPoFuncion)
            End Select
        End Sub
    End Class
End Namespace
