Namespace _Apunte

    ''' <summary>
    ''' The signed-in user's context, kept in the session: who the user is (from the intranet
    ''' login), the database, configuration, visibility keys and translations.
    ''' </summary>
    <Serializable()> Partial Public Class cComunArea
        Public Const SESION As String = "VariablesGlobales"

        ''' <summary>
        ''' Created once in the constructor. Every query of the context goes through it: options,
        ''' settings, translations and the log.
        ''' </summary>
        Private pBaseDatos As cbasedatos
        ''' <summary>
        ''' Stays Nothing when the login has no active contract. The Mi properties then give 0 or an
        ''' empty string instead of failing, and ConUsuario reports which case holds.
        ''' </summary>
        Private pEmpleado As cEmpleado
        ''' <summary>
        ''' Stays empty unless a login matched. In that case the constructor fills it with
        ''' RamdomString(32).
        ''' </summary>
        Private pToken As String = String.Empty
        ''' <summary>
        ''' Built on the first read of CatalogAgenda and reused afterwards.
        ''' </summary>
        Private pCatalogAgenda As cCatalogAgenda
        ''' <summary>
        ''' The URLs passed to CrearCredencial, each kept once.
        ''' </summary>
        Private pCredenciales As New List(Of String)
        ''' <summary>
        ''' Starts on, so GetWord queries Traduccion until a page turns translation off.
        ''' </summary>
        Private pTraducir As Boolean = True
        Public Idioma As String = "es"

        ''' <summary>Opens the context for a login; an unknown or inactive login leaves no user.</summary>
        Public Sub New(ByVal Login As String)
            pBaseDatos = New cbasedatos
            ' Matches the login without regard to case and only through an active contract, taking
            ' the lowest contract id when there are several. A Nothing login is sent as an empty
            ' string, so the parameter is never null.
            Dim Contrato As Object = pBaseDatos.Escalar("SELECT c.Id FROM Contrato c JOIN Empleado e ON e.Id = c.IdEmpleado WHERE lower(e.Login) = lower(@p0) AND c.Activo = 1 ORDER BY c.Id LIMIT 1", If(Login, String.Empty))
            ' Escalar may return Nothing or DBNull for no row, and either one means no user.
            If Not Contrato Is Nothing AndAlso Not IsDBNull(Contrato) Then
                pEmpleado = New cEmpleado(Me)
                ' Loading by contract makes the employee's IDContrato the contract chosen above.
                pEmpleado.LoadXContrato(CLng(Contrato))
                ' The token is made only when there is a user, so an anonymous context keeps the
                ' empty token.
                pToken = cUtilCadena.RamdomString(32)
            End If
        End Sub

        Public ReadOnly Property BaseDatos As cbasedatos
            Get
                Return pBaseDatos
            End Get
        End Property

        Public ReadOnly Property ConUsuario As Boolean
            Get
                Return Not pEmpleado Is Nothing
            End Get
        End Property

        Public ReadOnly Property MiEmpleadoObject As cEmpleado
            Get
                Return pEmpleado
            End Get
        End Property

        Public ReadOnly Property MiContratoId As Long
            Get
                ' 0 stands for no user here and in the id properties below.
                Return If(pEmpleado Is Nothing, 0, CLng(pEmpleado.IDContrato))
            End Get
        End Property

        Public ReadOnly Property MiPersonalId As Long
            Get
                Return If(pEmpleado Is Nothing, 0, pEmpleado.Id)
            End Get
        End Property

        Public ReadOnly Property MiAreaId As Long
            Get
                Return If(pEmpleado Is Nothing, 0, pEmpleado.IdArea)
            End Get
        End Property

        Public ReadOnly Property MiNombre As String
            Get
                Return If(pEmpleado Is Nothing, String.Empty, pEmpleado.NombreCompleto)
            End Get
        End Property

        Public ReadOnly Property MiDNI As String
            Get
                Return If(pEmpleado Is Nothing, String.Empty, pEmpleado.DNI)
            End Get
        End Property

        ''' <summary>The session's token, which a link carries as tk= to open a page.</summary>
        Public ReadOnly Property MiToken As String
            Get
                Return pToken
            End Get
        End Property

        Public ReadOnly Property SUPERADMINISTRADOR As Boolean
            Get
                Return Not pEmpleado Is Nothing AndAlso pEmpleado.SuperAdministrador
            End Get
        End Property

        ''' <summary>Development mode (form designer, "DEV" repository): CONFIG_DESARROLLO.</summary>
        Public ReadOnly Property DesarrolloActivo As Boolean
            Get
                Return Habilitado("CONFIG_DESARROLLO")
            End Get
        End Property

        Public ReadOnly Property CatalogAgenda As cCatalogAgenda
            Get
                ' Lazy creation, so a context that never needs the catalogue never builds it.
                If pCatalogAgenda Is Nothing Then pCatalogAgenda = New cCatalogAgenda(Me)
                Return pCatalogAgenda
            End Get
        End Property

#Region "Configuración, opciones y traducción"
        ''' <summary>Whether GetWord translates: pages set it from their "traducir" parameter; an empty value leaves it.</summary>
        Public Property Traducir As Object
            Get
                Return pTraducir
            End Get
            Set(ByVal Valor As Object)
                ' Any non-empty value goes through Str2Bool. The getter returns the stored Boolean
                ' boxed as Object.
                If cUtilCadena.IsNotNull(Valor) Then pTraducir = cUtilCadena.Str2Bool(Valor)
            End Set
        End Property

        Private Function Opcion(ByVal Clave As String, ByVal Columna As String) As Object
            ' The column name is spliced into the SQL text because it cannot be a parameter; the
            ' callers below pass Visible, Habilitado or Valor. The key itself is a parameter.
            Return pBaseDatos.Escalar("SELECT " & Columna & " FROM Opcion WHERE Clave = @p0", Clave)
        End Function

        ''' <summary>Whether an option is shown; a key that is not in Opcion is not.</summary>
        Public Function EsVisible(ByVal Clave As String) As Boolean
            Dim v As Object = Opcion(Clave, "Visible")
            ' The Nothing and DBNull checks come first so CLng never sees a missing row. Any
            ' non-zero value counts as visible, for example 2.
            Return Not v Is Nothing AndAlso Not IsDBNull(v) AndAlso CLng(v) <> 0
        End Function

        ''' <summary>Whether a feature is on; a key that is not in Opcion is off.</summary>
        Public Function Habilitado(ByVal Clave As String) As Boolean
            Dim v As Object = Opcion(Clave, "Habilitado")
            Return Not v Is Nothing AndAlso Not IsDBNull(v) AndAlso CLng(v) <> 0
        End Function

        Public Function GetOpcionValue(ByVal Clave As String) As String
            Dim v As Object = Opcion(Clave, "Valor")
            ' A missing key and a NULL column both give an empty string.
            Return If(v Is Nothing OrElse IsDBNull(v), String.Empty, CStr(v))
        End Function

        Private Function ConfigValue(ByVal Clave As String, ByVal Columna As String) As String
            ' Works like Opcion but reads the Configuracion table, and it normalizes a missing row
            ' or NULL to an empty string.
            Dim v As Object = pBaseDatos.Escalar("SELECT " & Columna & " FROM Configuracion WHERE Clave = @p0", Clave)
            Return If(v Is Nothing OrElse IsDBNull(v), String.Empty, CStr(v))
        End Function

        ''' <summary>A setting's first value, a switch (on: 1, true, si…).</summary>
        Public Function Get_ConfigValue1(ByVal Clave As String) As Boolean
            Return cUtilCadena.Str2Bool(ConfigValue(Clave, "Valor1"))
        End Function

        Public Function Get_ConfigValue2(ByVal Clave As String) As String
            Return ConfigValue(Clave, "Valor2")
        End Function

        Public Function Get_ConfigValue2String(ByVal Clave As String, ByVal PorDefecto As String) As String
            Dim v As String = Get_ConfigValue2(Clave)
            ' PorDefecto is used whenever Valor2 is missing or NULL, because those already arrive
            ' here as an empty string.
            Return If(cUtilCadena.IsNull(v), PorDefecto, v)
        End Function

        Public Function Get_ConfigValue2LongValue(ByVal Clave As String, ByVal PorDefecto As Long) As Long
            Dim v As String = Get_ConfigValue2(Clave)
            ' IsNumeric guards CLng, so missing or non-numeric text gives PorDefecto. For example,
            ' "12" gives 12, and "12.7" rounds to 13 when it is accepted.
            Return If(IsNumeric(v), CLng(v), PorDefecto)
        End Function

        Public Function Get_ConfigValue2DoubleValue(ByVal Clave As String, ByVal PorDefecto As Double) As Double
            Dim v As String = Get_ConfigValue2(Clave)
            ' Val reads the text with a period as decimal separator, for example "2.5" gives 2.5.
            Return If(IsNumeric(v), Val(v), PorDefecto)
        End Function

        ''' <summary>
        ''' Translates a text: "¬" marks a translation key. The text's translation in the user's
        ''' language when there is one, else the text without its marks.
        ''' </summary>
        Public Function GetWord(ByVal Texto As String, Optional ByVal Parametros As Object = Nothing) As String
            If Texto Is Nothing Then Return String.Empty
            ' Text without the mark is returned untouched and costs no query.
            If Not Texto.Contains("¬") Then Return Texto
            If pTraducir Then
                ' The lookup key is the text with every mark removed and then trimmed. For
                ' example, "¬La acción no está definida" is looked up as "La acción no está
                ' definida" in the current Idioma.
                Dim v As Object = pBaseDatos.Escalar("SELECT Texto FROM Traduccion WHERE Clave = @p0 AND Idioma = @p1", Texto.Replace("¬", String.Empty).Trim, Idioma)
                If Not v Is Nothing AndAlso Not IsDBNull(v) Then Return CStr(v)
            End If
            ' The fallback also applies when translation is off or no row exists. It strips the
            ' marks but does not trim, so surrounding spaces are kept.
            Return Texto.Replace("¬", String.Empty)
        End Function

        Public ReadOnly Property Cultura As Globalization.CultureInfo
            Get
                ' Fixed to es-ES whatever Idioma holds.
                Return Globalization.CultureInfo.GetCultureInfo("es-ES")
            End Get
        End Property

        Public ReadOnly Property FormatoFecha As String
            Get
                Return "dd/MM/yyyy"
            End Get
        End Property

        Public ReadOnly Property FormatoHora As String
            Get
                Return "HH:mm"
            End Get
        End Property

        Public ReadOnly Property FormatoFechaHora As String
            Get
                ' Gives "dd/MM/yyyy HH:mm".
                Return FormatoFecha & " " & FormatoHora
            End Get
        End Property
#End Region

        ''' <summary>Records that this session was given a link to the URL; returns the URL.</summary>
        Public Function CrearCredencial(ByVal Url As String, ByVal Clave As String) As String
            ' The URL is returned unchanged. Recording it is the only side effect, and a repeated
            ' URL is not added twice.
            If Not pCredenciales.Contains(Url) Then pCredenciales.Add(Url)
            Return Url
        End Function

        ''' <summary>Writes a row to the application log and returns its id.</summary>
        Public Function Log(ByVal Texto As String, ByVal Tipo As String, Optional ByVal Usuario As String = Nothing, Optional ByVal Origen As String = Nothing) As Long
            ' A Nothing Usuario falls back to MiNombre, which is empty when there is no user. The
            ' timestamp is taken by the database in its local time.
            pBaseDatos.Ejecutar("INSERT INTO Log (Fecha, Tipo, Texto, Usuario, Origen) VALUES (datetime('now','localtime'), @p0, @p1, @p2, @p3)", Tipo, Texto, If(Usuario, MiNombre), Origen)
            ' Read right after the insert on the same database object, so no other statement may
            ' run in between or the id would belong to that statement.
            Return pBaseDatos.UltimoId
        End Function

        Public Sub BorrarLog(ByVal IdLog As Long)
            pBaseDatos.Ejecutar("DELETE FROM Log WHERE Id = @p0", IdLog)
        End Sub

        Public Sub TrataError(ByVal Mensaje As String, ByVal Origen As String)
            ' Goes through Log with type ERROR, so the user column gets MiNombre.
            Log(Mensaje, "ERROR", Nothing, Origen)
        End Sub
    End Class
End Namespace
