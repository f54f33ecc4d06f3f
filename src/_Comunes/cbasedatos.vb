Namespace _Comunes

    ''' <summary>
    ''' The application's database connection (SQLite). The file named by the connection string
    ''' (or by the APP_DATABASE environment variable) is created from App_Data's SQL scripts (schema
    ''' and seed, run in name order) when it does not exist yet.
    ''' </summary>
    <Serializable()> Public Class cbasedatos
        <NonSerialized()> Private pConexion As Mono.Data.Sqlite.SqliteConnection
        <NonSerialized()> Private pTransaccion As Mono.Data.Sqlite.SqliteTransaction
        Private pNivelTransaccion As Integer = 0
        Private Shared ReadOnly Cerrojo As New Object

        Public Sub New()
            ReAbrir()
        End Sub

        Public Shared Function RutaFichero() As String
            Dim Ruta As String = Environment.GetEnvironmentVariable("APP_DATABASE")
            If String.IsNullOrEmpty(Ruta) Then
                Ruta = New Mono.Data.Sqlite.SqliteConnectionStringBuilder(System.Configuration.ConfigurationManager.ConnectionStrings("Apunte").ConnectionString).DataSource
                Dim Datos As Object = AppDomain.CurrentDomain.GetData("DataDirectory")
                Ruta = Ruta.Replace("|DataDirectory|", If(Datos Is Nothing, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data"), CStr(Datos)))
                If Not IO.Path.IsPathRooted(Ruta) Then Ruta = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Ruta)
            End If
            Return Ruta
        End Function

        ''' <summary>Opens the connection again after the object came back from the session.</summary>
        Public Sub ReAbrir()
            If Not pConexion Is Nothing AndAlso pConexion.State = ConnectionState.Open Then Exit Sub
            Dim Ruta As String = RutaFichero()
            SyncLock Cerrojo
                Dim Nueva As Boolean = Not IO.File.Exists(Ruta)
                pConexion = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Ruta & ";Version=3;")
                pConexion.Open()
                Ejecutar("PRAGMA busy_timeout=5000")
                If Nueva Then
                    Dim Carpeta As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data")
                    Dim Scripts() As String = IO.Directory.GetFiles(Carpeta, "*.sql")
                    Array.Sort(Scripts, StringComparer.Ordinal)
                    For Each Script As String In Scripts
                        Ejecutar(IO.File.ReadAllText(Script))
                    Next
                End If
            End SyncLock
            pTransaccion = Nothing : pNivelTransaccion = 0
        End Sub

        Public Sub Cerrar()
            If Not pConexion Is Nothing Then pConexion.Close()
            pConexion = Nothing
        End Sub

        Public ReadOnly Property Conexion As Mono.Data.Sqlite.SqliteConnection
            Get
                ReAbrir()
                Return pConexion
            End Get
        End Property

        ''' <summary>The database's time (local).</summary>
        Public ReadOnly Property Now As Date
            Get
                Return CDate(Escalar("SELECT datetime('now','localtime')"))
            End Get
        End Property

        Public Function Comando(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Mono.Data.Sqlite.SqliteCommand
            Dim Cmd As New Mono.Data.Sqlite.SqliteCommand(Sql, Conexion)
            If Not pTransaccion Is Nothing Then Cmd.Transaction = pTransaccion
            For i As Integer = 0 To Valores.Length - 1
                Dim v As Object = Valores(i)
                If v Is Nothing Then v = DBNull.Value
                Cmd.Parameters.AddWithValue("@p" & i, v)
            Next
            Return Cmd
        End Function

        ''' <summary>Runs SQL with values as parameters @p0, @p1, ...; returns the rows changed.</summary>
        Public Function Ejecutar(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Integer
            Using Cmd As Mono.Data.Sqlite.SqliteCommand = Comando(Sql, Valores)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function Escalar(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
            Using Cmd As Mono.Data.Sqlite.SqliteCommand = Comando(Sql, Valores)
                Return Cmd.ExecuteScalar()
            End Using
        End Function

        Public Function UltimoId() As Long
            Return CLng(Escalar("SELECT last_insert_rowid()"))
        End Function

        ''' <summary>
        ''' The rows of a query, all of them: no key or NOT NULL rule of the source tables is kept, so
        ''' joins that repeat a key or leave a column empty load as they come.
        ''' </summary>
        Public Function Tabla(ByVal Sql As String, ByVal ParamArray Valores() As Object) As DataTable
            Dim T As New DataTable
            Using Cmd As Mono.Data.Sqlite.SqliteCommand = Comando(Sql, Valores), Lector As Mono.Data.Sqlite.SqliteDataReader = Cmd.ExecuteReader()
                For i As Integer = 0 To Lector.FieldCount - 1
                    Dim Nombre As String = Lector.GetName(i)
                    If T.Columns.Contains(Nombre) Then Nombre &= i.ToString
                    T.Columns.Add(Nombre, Lector.GetFieldType(i))
                Next
                Dim Fila(Lector.FieldCount - 1) As Object
                While Lector.Read()
                    Lector.GetValues(Fila)
                    T.Rows.Add(Fila)
                End While
            End Using
            Return T
        End Function

        Public Sub BeginTransaction()
            If pNivelTransaccion = 0 Then pTransaccion = Conexion.BeginTransaction()
            pNivelTransaccion += 1
        End Sub

        Public Sub CommitTransaction()
            If pNivelTransaccion = 0 Then Exit Sub
            pNivelTransaccion -= 1
            If pNivelTransaccion = 0 Then pTransaccion.Commit() : pTransaccion = Nothing
        End Sub

        Public Sub rollbacktransaction()
            If pNivelTransaccion = 0 Then Exit Sub
            pNivelTransaccion = 0
            pTransaccion.Rollback() : pTransaccion = Nothing
        End Sub
    End Class

    ''' <summary>A forward cursor over the rows a query returns.</summary>
    Public Class cSelect_
        Private pTabla As DataTable
        Private pFila As Integer = 0

        Public Sub New(ByVal Bd As cbasedatos, ByVal Sql As String, ByVal ParamArray Valores() As Object)
            pTabla = Bd.Tabla(Sql, Valores)
        End Sub

        Public ReadOnly Property DataTable As DataTable
            Get
                Return pTabla
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return pFila >= pTabla.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            pFila += 1
        End Sub

        Public Sub MoveFirst()
            pFila = 0
        End Sub

        Public Function Campo(ByVal Columna As Object) As Object
            Return pTabla.Rows(pFila)(Columna)
        End Function

        ''' <summary>The field at a position as a number; PorDefecto when it is empty or no number.</summary>
        Public Function CampoNumSiExiste(ByVal Columna As Integer, ByVal PorDefecto As Double) As Double
            Dim v As Object = Campo(Columna)
            Return If(IsDBNull(v) OrElse Not IsNumeric(v), PorDefecto, Val(v))
        End Function

        ''' <summary>The field as a number, 0 when the column is missing or empty.</summary>
        Public Function CampoNumSiExiste(ByVal Columna As String) As Double
            If Not pTabla.Columns.Contains(Columna) OrElse IsDBNull(Campo(Columna)) Then Return 0
            Return Val(Campo(Columna))
        End Function
    End Class
End Namespace
