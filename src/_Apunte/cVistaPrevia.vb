Namespace _Apunte

    ''' <summary>
    ''' The preview of an item's messages (its answers) as the print view and the process page show
    ''' them: newest first, the ones newer than the reader's previous access marked unread (sinleer).
    ''' </summary>
    Public Class cVistaPrevia
        Public ConAgendaTrabajo As Boolean = True
        Public ConArchivos As Boolean = True
        Public ConHistorialProceso As Boolean = True
        ''' <summary>The HTML of the last preview made.</summary>
        Public HtmlC As New Text.StringBuilder
        Private ReadOnly pCom As cComunArea
        Private ReadOnly pMail As Boolean

        Public Sub New(ByVal Com As cComunArea, ByVal Mail As Boolean)
            pCom = Com
            pMail = Mail
        End Sub

        ''' <summary>Writes the item's answers into HtmlC; returns how many there are, and in Nuevas how many are newer than AnteriorAcceso.</summary>
        Public Function GenerarPreviewWebMensajes(ByVal IdAgenda As String, ByVal AnteriorAcceso As cCIBFecha, ByVal Reservado As String, ByRef Nuevas As Integer) As Integer
            HtmlC = New Text.StringBuilder("<ul class='list-group PWRespuestas'>")
            Nuevas = 0
            Dim Total As Integer = 0
            If cUtilCadena.IsNotNull(IdAgenda) Then
                Dim s As New cSelect_(pCom.BaseDatos, "SELECT r.Fecha, r.Texto, e.Nombre || ' ' || COALESCE(e.Apellidos, '') AS Quien FROM AgendaRespuesta r LEFT JOIN Contrato c ON c.Id = r.ContratoId LEFT JOIN Empleado e ON e.Id = c.IdEmpleado WHERE r.IdAgenda = @p0 ORDER BY r.Fecha DESC, r.Id DESC", IdAgenda)
                Dim Desde As String = If(cCIBFecha.IsNothingOrNull(AnteriorAcceso), String.Empty, CStr(AnteriorAcceso.ToSql))
                Do Until s.EOF
                    Dim Fecha As String = CStr(s.Campo("Fecha"))
                    Dim Texto As String = Text.RegularExpressions.Regex.Replace(s.Campo("Texto") & "", "\[%(.*?)%\]", Function(m) pCom.GetWord(m.Groups(1).Value, Nothing))
                    Dim SinLeer As Boolean = String.CompareOrdinal(Fecha, Desde) > 0
                    If SinLeer Then Nuevas += 1
                    Total += 1
                    HtmlC.Append("<li class='list-group-item" & If(SinLeer, " sinleer", String.Empty) & "'" & If(pMail, " style='list-style:none'", String.Empty) & "><b>" & HttpUtility.HtmlEncode(s.Campo("Quien") & "") & "</b> <small>" &
                                 HttpUtility.HtmlEncode(cUtilMisc.TimezoneSistema_A_TimeZoneUsuario(New cCIBFechaHora(Fecha), pCom).ToString(pCom.FormatoFechaHora)) & "</small><div>" & HttpUtility.HtmlEncode(Texto).Replace(vbLf, "<br/>") & "</div></li>")
                    s.MoveNext()
                Loop
            End If
            HtmlC.Append("</ul>")
            Return Total
        End Function
    End Class

    ''' <summary>A contact person of an item (AgendaContacto).</summary>
    Public Class cAgendaContacto
        Public NombreCompleto As String = String.Empty
        Public NbPuesto As String = String.Empty
        Public Telefono As String = String.Empty
        Public Movil As String = String.Empty
        Public Fax As String = String.Empty
        Public eMail As String = String.Empty
        Public Direccion As String = String.Empty
    End Class

    ''' <summary>
    ''' A single-use token (table Token) that stands for an action of a user: deftk.aspx?tk= checks
    ''' it, spends it and goes on to the page the action names.
    ''' </summary>
    Public Class cToken
        Public Enum TiposDeAutenticacion
            SinCredencial = 0
            ConCredencial = 1
        End Enum

        ''' <summary>Stores a token for the contract's action; returns it. Usos is how many times it may be spent, Dias how long it lasts.</summary>
        Public Shared Function CrearToken(ByVal Com As cComunArea, ByVal IdContrato As String, ByVal Autenticacion As TiposDeAutenticacion, ByVal Reservado As Boolean, ByVal UnSoloUso As Boolean,
                                          ByVal Usos As Integer, ByVal Dias As Integer, ByVal Reservado2 As Object, ByVal Reservado3 As Object, ByVal Accion As String) As String
            Dim Token As String = cUtilCadena.RamdomString(32)
            Com.BaseDatos.Ejecutar("INSERT INTO Token (Token, IdContrato, Autenticacion, Usos, Caduca, Accion) VALUES (@p0, @p1, @p2, @p3, datetime('now','localtime', @p4), @p5)",
                                   Token, IdContrato, CInt(Autenticacion), If(UnSoloUso, 1, Usos), "+" & Dias & " days", Accion)
            Return Token
        End Function

        ''' <summary>Spends one use of the token if it is valid for the contract and not expired; returns its action, or Nothing.</summary>
        Public Shared Function Consumir(ByVal Com As cComunArea, ByVal Token As String) As String
            Dim Accion As Object = Com.BaseDatos.Escalar("SELECT Accion FROM Token WHERE Token = @p0 AND IdContrato = @p1 AND Usos > 0 AND Caduca > datetime('now','localtime')", Token, CStr(Com.MiContratoId))
            If Accion Is Nothing OrElse IsDBNull(Accion) Then Return Nothing
            Com.BaseDatos.Ejecutar("UPDATE Token SET Usos = Usos - 1 WHERE Token = @p0", Token)
            Return CStr(Accion)
        End Function
    End Class

    ''' <summary>A form field that holds a subform: its rows are shown as a table, a page at a time.</summary>
    <Serializable()> Public Class cCatalogProcesoCampo_Formulario
        Inherits cCatalogProcesoCampo
        Public TamanioDePagina As Integer = 50
        ''' <summary>The subform's data: its fields.</summary>
        Public MiDatoProcesoFormulario As New cDatoProcesoFormulario

        ''' <summary>The subform's rows of the record (Tabla.IdPadre): column 0 the row id, the others "Tabla|Campo".</summary>
        Public Function ObtenerRowsParaMostrarTabla_(ByVal IdRegistroDatos As String, ByVal Reservado As Boolean, ByVal Reservado2 As String, ByVal Reservado3 As Integer) As cSelect_
            Dim Columnas As New Text.StringBuilder("Id")
            For Each C As cCatalogProcesoCampo In MiDatoProcesoFormulario.Campos(False)
                Columnas.Append(", " & C.Columna & " AS """ & C.Tabla & "|" & C.Nombre & """")
            Next
            Return New cSelect_(MiDatoProcesoFormulario.Com.BaseDatos, "SELECT " & Columnas.ToString & " FROM " & Tabla & " WHERE IdPadre = @p0 ORDER BY Id", IdRegistroDatos)
        End Function
    End Class

    ''' <summary>A subform's definition: its fields keyed by name.</summary>
    <Serializable()> Public Class cDatoProcesoFormulario
        Public Com As cComunArea
        Private ReadOnly pCampos As New Collection

        Public Function Campos(ByVal Recargar As Boolean) As Collection
            Return pCampos
        End Function
    End Class

    ''' <summary>A form field that holds a file: its value is the file's name, its content is kept in AgendaArchivo.</summary>
    <Serializable()> Public Class cCatalogProcesoCampo_Archivo
        Inherits cCatalogProcesoCampo
    End Class
End Namespace
