Namespace _Comunes

    ''' <summary>
    ''' A date (and, when given, its time) by parts. A date made with no value is empty: IsNothing
    ''' tells so, and Fecha gives Date.MinValue.
    ''' </summary>
    <Serializable()> Public Class cCIBFecha
        Public Anio As Integer = 0
        Public Mes As Integer = 0
        Public Dia As Integer = 0
        Public Hora As Integer = 0
        Public Minuto As Integer = 0
        Public Segundo As Integer = 0

        Public Sub New()
        End Sub

        ''' <summary>From a Date, or a text or database value that reads as one; anything else leaves it empty.</summary>
        Public Sub New(ByVal Valor As Object)
            If TypeOf Valor Is cCIBFecha Then
                Dim F As cCIBFecha = Valor
                Anio = F.Anio : Mes = F.Mes : Dia = F.Dia : Hora = F.Hora : Minuto = F.Minuto : Segundo = F.Segundo
                Exit Sub
            End If
            If Valor Is Nothing OrElse IsDBNull(Valor) OrElse (TypeOf Valor Is String AndAlso cUtilCadena.IsNull(Valor)) Then Exit Sub
            Dim D As Date
            If TypeOf Valor Is Date Then
                D = Valor
            ElseIf Not Date.TryParse(CStr(Valor), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, D) AndAlso
                   Not Date.TryParseExact(CStr(Valor), "yyyyMMddHHmm", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, D) Then
                Exit Sub
            End If
            Anio = D.Year : Mes = D.Month : Dia = D.Day : Hora = D.Hour : Minuto = D.Minute : Segundo = D.Second
        End Sub

        ''' <summary>The day of another date, read in the format given (the time is dropped).</summary>
        Public Sub New(ByVal Valor As cCIBFecha, ByVal Formato As String, ByVal Cultura As Object)
            Me.New(If(Valor Is Nothing OrElse Valor.IsNothing, Nothing, CObj(Valor.Fecha.Date)))
        End Sub

        Public Sub New(ByVal aAnio As Integer, ByVal aMes As Integer, ByVal aDia As Integer, Optional ByVal aHora As Integer = 0, Optional ByVal aMinuto As Integer = 0, Optional ByVal aSegundo As Integer = 0)
            Anio = aAnio : Mes = aMes : Dia = aDia : Hora = aHora : Minuto = aMinuto : Segundo = aSegundo
        End Sub

        Public ReadOnly Property IsNothing As Boolean
            Get
                Return Anio = 0
            End Get
        End Property

        ''' <summary>Whether a date is missing or empty.</summary>
        Public Shared Function IsNothingOrNull(ByVal Valor As cCIBFecha) As Boolean
            Return Valor Is Nothing OrElse Valor.IsNothing
        End Function

        Public ReadOnly Property Fecha As Date
            Get
                If IsNothing Then Return Date.MinValue
                Return New Date(Anio, Mes, Dia, Hora, Minuto, Segundo)
            End Get
        End Property

        Public Overloads Function ToString(ByVal Formato As String) As String
            If IsNothing Then Return String.Empty
            Return Fecha.ToString(Formato)
        End Function

        ''' <summary>As the database stores it: yyyy-MM-dd HH:mm:ss, or Nothing when empty.</summary>
        Public Function ToSql() As Object
            If IsNothing Then Return Nothing
            Return Fecha.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
    End Class

    ''' <summary>A date with its time.</summary>
    <Serializable()> Public Class cCIBFechaHora
        Inherits cCIBFecha

        Public Sub New()
        End Sub

        Public Sub New(ByVal Valor As Object)
            MyBase.New(Valor)
        End Sub

        Public Sub New(ByVal aAnio As Integer, ByVal aMes As Integer, ByVal aDia As Integer, ByVal aHora As Integer, ByVal aMinuto As Integer)
            MyBase.New(aAnio, aMes, aDia, aHora, aMinuto)
        End Sub
    End Class
End Namespace
