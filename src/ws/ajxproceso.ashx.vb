''' <summary>
''' The process page's calls without a postback: POST ?m=&lt;method&gt; with a JSON object; the answer
''' is {"d": result}. The page's session state is found by its name (identif, the page's
''' HiddenCurrentValueFormXPage).
''' </summary>
Public Class ajxproceso
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Contexto As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Json As New System.Web.Script.Serialization.JavaScriptSerializer
        Dim Datos As Dictionary(Of String, Object) = Json.Deserialize(Of Dictionary(Of String, Object))(New IO.StreamReader(Contexto.Request.InputStream).ReadToEnd)
        Dim Aux As cWFProcesoAux_ = TryCast(Contexto.Session(CStr(If(Datos.ContainsKey("identif"), Datos("identif"), String.Empty))), cWFProcesoAux_)
        If Aux Is Nothing Then Contexto.Response.StatusCode = 404 : Exit Sub
        Aux.ReabrirBD_()
        Try
            Dim Resultado As Object
            Select Case Contexto.Request.QueryString("m")
                Case "autocompleteUiProyectList"
                    Resultado = Json.Serialize(ProyectosXTexto(Aux.pb_Com, CStr(Datos("query"))))
                Case "WFProceso_autocompletePartUiSearch"
                    Dim Lista As New List(Of Dictionary(Of String, Object))
                    Dim Participantes As Collection = Aux.pAgenda.Participantes(False)
                    For Each E As cEmpleado In cEmpleado.EmpleadosXTextoBusqueda(Aux.pb_Com, CStr(Datos("query")), True, String.Empty, -1, "full")
                        Lista.Add(New Dictionary(Of String, Object) From {{"value", E.IDContrato}, {"label", E.NombreCompleto & If(cUtilCadena.IsNull(E.NbPuesto), String.Empty, " (" & E.NbPuesto & ")")},
                                  {"active", E.Activo}, {"exist", Participantes.Contains(E.IDContrato)}})
                    Next
                    Resultado = Json.Serialize(Lista)
                Case "WFProceso_autocompletePartUiSelected"
                    ' The person picked, as the page's result buttons read it: "contract|mode" for a
                    ' participant or notified person, the contract alone to delegate (D, AD).
                    Dim Modo As String = CStr(If(Datos.ContainsKey("modo"), Datos("modo"), String.Empty))
                    Contexto.Session("PROCESO_" & Aux.pAgenda.IdAgenda & "_INTERCAMBIO") = CStr(Datos("value")) & If(IsNumeric(Modo), "|" & Modo, String.Empty)
                    Resultado = String.Empty
                Case "AsncRespuestas"
                    ' A text not stored yet (kept for the save) is not stored here: the list is what is stored.
                    ' Its reply / notify choice, when given, is kept for the save.
                    If Datos.ContainsKey("t") Then Aux.RespuestaTodos = CBool(Datos("t")) : Aux.RespuestaCreador = CBool(Datos("c"))
                    Resultado = cAuxProceso.HtmlRespuestas(Aux.pb_Com, Aux.pAgenda, Aux.Fecha_AnteriorAcceso)
                Case "NuevaActividadSiguiente"
                    Resultado = NuevaActividadSiguiente(Aux, Datos)
                Case "cfdbuttonOnClickAsincrono"
                    Dim Valores As Dictionary(Of String, Object) = If(cUtilCadena.IsNull(Datos("formulario")), Nothing, Json.Deserialize(Of Dictionary(Of String, Object))(CStr(Datos("formulario"))))
                    Resultado = BotonAsincrono(Aux, CStr(Datos("boton")), Valores)
                Case "autocompleteProyecto_Select"
                    Dim P As cProyecto = cProyecto.LoadXId(Aux.pb_Com, CStr(Datos("value")))
                    If P Is Nothing Then
                        Resultado = Aux.pb_Com.GetWord("¬Valor no encontrado", Nothing)
                    Else
                        Aux.pAgenda.IdProyecto = P.Id : Aux.pAgenda.IdCliente = P.IdCliente
                        Resultado = String.Empty
                    End If
                Case Else
                    Contexto.Response.StatusCode = 404 : Exit Sub
            End Select
            Contexto.Response.ContentType = "application/json"
            Contexto.Response.Write(Json.Serialize(New Dictionary(Of String, Object) From {{"d", Resultado}}))
        Finally
            Aux.pb_Com.BaseDatos.Cerrar()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the item that follows the page's one (IdAnterior), with the date, time, duration,
    ''' kind (and process), subject and project given, its creator as participant and, when asked,
    ''' the current item's participants; answers the address that opens it, or the message of a
    ''' date that is not valid (nothing created).
    ''' </summary>
    Private Shared Function NuevaActividadSiguiente(ByVal Aux As cWFProcesoAux_, ByVal Datos As Dictionary(Of String, Object)) As String
        Dim Com As cComunArea = Aux.pb_Com
        Dim Anterior As cAgenda = Aux.pAgenda
        Dim Nueva As New cAgenda(Com) With {.Tipo = CInt(Datos("tipo")), .Creador = Com.MiEmpleadoObject, .Asunto = CStr(Datos("asunto")), .IdAnterior = Anterior.IdAgenda,
                                            .IdProyecto = Anterior.IdProyecto, .IdCliente = Anterior.IdCliente}
        Dim Dia As Date
        If Not Date.TryParseExact(CStr(Datos("fecha")), Com.FormatoFecha, Com.Cultura, Globalization.DateTimeStyles.None, Dia) Then Return Com.GetWord("¬Error: La fecha no es válida", Nothing)
        Dim Hora As Date
        If Not cControlCampoFechaBase.MyTyparse_Hora(Com, CStr(Datos("hora")), Hora) Then Hora = Dia
        Dim EnSistema As cCIBFechaHora = cUtilMisc.TimeZoneUsuario_A_TimezoneSistema(New cCIBFechaHora(Dia.Year, Dia.Month, Dia.Day, Hora.Hour, Hora.Minute), Com)
        Nueva.Fecha = New cCIBFecha(EnSistema) : Nueva.Hora = New cCIBFecha(EnSistema)
        Nueva.DuracionEstimada = CInt(TimeSpan.Parse(CStr(Datos("duracion")) & ":00").TotalMinutes)
        If Nueva.Tipo = eCatalogAgenda.Proceso Then Nueva.NuevoProceso(CStr(Datos("tipoProceso")))
        Nueva.Participantes(False)
        If CBool(Datos("copiarParticipantes")) Then
            For Each T As cAgendaTrabajo In Anterior.Participantes(True)
                If Not Nueva.Participantes(False).Contains(CStr(T.ContratoId)) Then Nueva.Participantes(False).Add(New cAgendaTrabajo With {.ContratoId = T.ContratoId, .Modo = T.Modo, .IdContratoQuienIncorpora = Com.MiContratoId}, CStr(T.ContratoId))
            Next
        End If
        Dim Err As String = String.Empty
        If Not Nueva.Save(Err) Then Throw New Exception(Err)
        Return Com.CrearCredencial("./WFProceso.aspx?Id=" & Nueva.IdAgenda, String.Empty)
    End Function

    ''' <summary>
    ''' Runs the page's custom button whose hidden button is IdBoton (cabctrlcustom&lt;type&gt;,
    ''' bifctrlcustom&lt;type&gt;) as its click does (WFProceso.EjecutarBotonPersonalizado), on the
    ''' page's form with the values its GetForm&lt;control&gt;() sent (field name: value); answers
    ''' the messages to show.
    ''' </summary>
    Private Shared Function BotonAsincrono(ByVal Aux As cWFProcesoAux_, ByVal IdBoton As String, ByVal Valores As Dictionary(Of String, Object)) As String
        If Aux.Formulario IsNot Nothing AndAlso Valores IsNot Nothing Then
            For Each Campo As cCatalogProcesoCampo In Aux.Formulario.CamposFormulario
                If Valores.ContainsKey(Campo.Nombre) Then Campo.Valor = CStr(Valores(Campo.Nombre))
            Next
        End If
        For Each Grupo As SortedList In Aux.SListBotones.Values
            For Each Orden As ArrayList In Grupo.Values
                For Each B As cCatalogProcesoBoton In Orden
                    If B.EsbotonPredefinido OrElse Not IdBoton.EndsWith("ctrlcustom" & CInt(B.IdTipo)) Then Continue For
                    Dim Resul As New cEjecutorDeFuncionesResultado_ParaUsarEnFormularios(Aux.pb_Com)
                    Dim Err As String = WFProceso.EjecutarBotonPersonalizado(Aux, B, Aux.Formulario, Resul)
                    Return (Resul.Mensajes & " " & Err).Trim
                Next
            Next
        Next
        Return String.Empty
    End Function

    ''' <summary>The projects whose name or client's name contains the text, as the autocomplete lists them.</summary>
    Private Shared Function ProyectosXTexto(ByVal Com As cComunArea, ByVal Texto As String) As List(Of Dictionary(Of String, Object))
        Dim Lista As New List(Of Dictionary(Of String, Object))
        Dim s As New cSelect_(Com.BaseDatos, "SELECT p.Id FROM Proyecto p LEFT JOIN Cliente c ON c.Id = p.IdCliente WHERE p.Nombre LIKE '%' || @p0 || '%' OR c.Nombre LIKE '%' || @p0 || '%' OR CAST(p.Id AS TEXT) = @p0 ORDER BY c.Nombre, p.Nombre", Texto)
        Do Until s.EOF
            Dim P As cProyecto = cProyecto.LoadXId(Com, CStr(s.Campo("Id")))
            Lista.Add(New Dictionary(Of String, Object) From {{"value", P.Id}, {"label", P.NombreClienteYProyecto}, {"active", True}})
            s.MoveNext()
        Loop
        Return Lista
    End Function
End Class
