Namespace _Apunte

    ''' <summary>The kinds of agenda item.</summary>
    Public Enum eCatalogAgenda
        ''' <summary>
        ''' The values are the Tipo keys of the CatalogAgenda rows that cCatalogAgenda reads, and
        ''' the integer stored in Agenda.Tipo. cAgenda.LoadXId converts the stored integer back to
        ''' this enum.
        ''' </summary>
        Agenda = 1
        Envio = 2
        Reunion = 3
        Llamada = 4
        Proceso = 5
        Visita = 6
        Tarea = 7
        Multiuso = 8
        Persona = 9
        Cuestionario = 10
        ListadeActividades = 11
    End Enum

    ''' <summary>How a participant takes part in an agenda item.</summary>
    Public Enum eModoAgenda
        ''' <summary>
        ''' Stored as an integer in Agenda.Modo and AgendaTrabajo.Modo. VerCabeceraCompleta hides
        ''' the full header only from ModoParticipanteNotificado.
        ''' </summary>
        ModoParticipanteNormal = 0
        ModoParticipanteNotificado = 1
        DESDE_EMISOR_Agenda = 2
    End Enum

    ''' <summary>The agenda catalogue: each kind's name and whether it opens its own form.</summary>
    <Serializable()> Public Class cCatalogAgenda
        ''' <summary>
        ''' Kind number to (name, enabled). The indexer overwrites, so a kind read twice keeps the
        ''' last row's values.
        ''' </summary>
        Private pTipos As New Dictionary(Of Integer, KeyValuePair(Of String, Boolean))
        ''' <summary>
        ''' Default duration in minutes for each kind, taken from the Minutos column.
        ''' </summary>
        Private pMinutos As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Reads the whole catalogue once, at construction. Later lookups never touch the database,
        ''' so only a new instance sees later changes to CatalogAgenda.
        ''' </summary>
        Public Sub New(ByVal Com As cComunArea)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Tipo, Nombre, Habilitado, Minutos FROM CatalogAgenda")
            Do Until s.EOF
                ' Concatenating "" turns a null name into empty text. Any non-zero Habilitado
                ' counts as enabled.
                pTipos(CInt(s.Campo("Tipo"))) = New KeyValuePair(Of String, Boolean)(s.Campo("Nombre") & "", s.CampoNumSiExiste("Habilitado") <> 0)
                pMinutos(CInt(s.Campo("Tipo"))) = s.CampoNumSiExiste("Minutos")

                s.MoveNext()
            Loop
        End Sub

        ''' <summary>Whether items of this kind are created through their form (WFProceso with Id=0).</summary>
        Public Function HabilitadoXtipo(ByVal Tipo As eCatalogAgenda) As Boolean
            ' A kind absent from the catalogue counts as not enabled.
            Return pTipos.ContainsKey(Tipo) AndAlso pTipos(Tipo).Value
        End Function

        Public Function Nombre(ByVal Tipo As eCatalogAgenda) As String
            ' A kind absent from the catalogue falls back to the enum member's name, for example
            ' Llamada.
            Return If(pTipos.ContainsKey(Tipo), pTipos(Tipo).Key, Tipo.ToString)
        End Function

        ''' <summary>The duration a new item of the kind starts with, in minutes.</summary>
        Public Function MinutosPredefinidosXtipo(ByVal Tipo As eCatalogAgenda) As Integer
            ' A kind absent from the catalogue starts with 0 minutes.
            Return If(pMinutos.ContainsKey(Tipo), pMinutos(Tipo), 0)
        End Function
    End Class

    ''' <summary>An agenda item (activity, sending, meeting, call, visit or process).</summary>
    <Serializable()> Partial Public Class cAgenda
        ''' <summary>Empty while the item is not stored.</summary>
        Public IdAgenda As String = String.Empty
        ''' <summary>
        ''' A new item defaults to the plain Agenda kind until NuevoProceso or the caller changes
        ''' it.
        ''' </summary>
        Public Tipo As eCatalogAgenda = eCatalogAgenda.Agenda
        Public Creador As cEmpleado
        ''' <summary>The creator's personal (employee) id.</summary>
        Public DNICreador As Long
        ''' <summary>Day and time in the system's time zone; Hora repeats the time.</summary>
        Public Fecha As New cCIBFecha
        Public Hora As New cCIBFecha
        ''' <summary>
        ''' In minutes. Minutos shows it as hours and minutes, and Save stores it in Agenda.Minutos.
        ''' </summary>
        Public DuracionEstimada As Integer = 0
        Public Asunto As String = String.Empty
        Public Descripcion_ As String = String.Empty
        Public IdActividad As String = String.Empty
        Public IdCliente As String = String.Empty
        Public IdProyecto As String = String.Empty
        Public Modo As eModoAgenda = eModoAgenda.ModoParticipanteNormal
        Public EstadoActividad As Integer = 0
        Public IdAnterior As String = String.Empty
        ''' <summary>
        ''' Save sets FNew on the first insert and sets Fact on every save. FUltAcc is written by
        ''' the database clock on insert and on update.
        ''' </summary>
        Public FNew As New cCIBFechaHora
        Public Fact As New cCIBFechaHora
        Public FUltAcc As New cCIBFechaHora
        ''' <summary>
        ''' Holds the message of the last Save that failed. A later successful save does not clear
        ''' it.
        ''' </summary>
        Public UltimoError As String = String.Empty
        ''' <summary>
        ''' Filled lazily by Participantes. Nothing means not loaded and forces a read on the next
        ''' access.
        ''' </summary>
        Private pParticipantes As Collection
        Private pProceso As cProceso
        ''' <summary>
        ''' Cached by Formulario. LoadXId resets it, and LimpiarIds clears its record id.
        ''' </summary>
        Private pFormulario As cCatalogFormulario
        Private pArchivos As Collection

        ''' <summary>The update stamp as this object last read or wrote it: the concurrent-change check compares it.</summary>
        Private pFactLeida As String = String.Empty
        ''' <summary>
        ''' Not serialized. A deserialized item has no context, and every member that reaches the
        ''' database through pCom depends on it.
        ''' </summary>
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public ReadOnly Property MiCom As cComunArea
            Get
                Return pCom
            End Get
        End Property

        ''' <summary>The duration (DuracionEstimada, in minutes) as hours and minutes, HHMM: 90 minutes are 130.</summary>
        Public ReadOnly Property Minutos As Integer
            Get
                ' Integer division gives the hours and Mod the remaining minutes. For 90 minutes
                ' this is 1*100+30 = 130; for 135 minutes it is 2*100+15 = 215.
                Return (DuracionEstimada \ 60) * 100 + DuracionEstimada Mod 60
            End Get
        End Property

        Public ReadOnly Property Titulo As String
            Get
                Return Asunto
            End Get
        End Property

        ''' <summary>Loads the item (True); a missing item raises a cCIBException.</summary>
        Public Function LoadXId(ByVal Id As String) As Boolean
            ' The left join keeps an item whose creator contract has no Contrato row; IdEmpleado
            ' is then null.
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT a.*, c.IdEmpleado FROM Agenda a LEFT JOIN Contrato c ON c.Id = a.IdCreador WHERE a.Id = @p0", Id)
            ' A missing row raises instead of returning False, so this function only ever returns
            ' True.
            If s.EOF Then Throw New cCIBException(pCom, pCom.GetWord("¬El recurso al que intenta acceder no se encuentra o está deshabilitado", Nothing) & " [" & Id & "]", "cAgenda.LoadXId")
            IdAgenda = CStr(s.Campo("Id"))
            Tipo = CInt(s.Campo("Tipo"))
            Fecha = New cCIBFecha(s.Campo("Fecha"))
            ' Hora is built from the loaded Fecha. Save later joins Fecha's day with Hora's hour
            ' and minute.
            Hora = New cCIBFecha(Fecha)
            DuracionEstimada = s.CampoNumSiExiste("Minutos")
            Asunto = s.Campo("Asunto") & ""
            Descripcion_ = s.Campo("Descripcion") & ""
            IdActividad = s.Campo("IdActividad") & ""
            IdProyecto = s.Campo("IdProyecto") & ""
            IdCliente = s.Campo("IdCliente") & ""
            Modo = CInt(s.CampoNumSiExiste("Modo"))
            EstadoActividad = s.CampoNumSiExiste("EstadoActividad")
            IdAnterior = s.Campo("IdAnterior") & ""
            FNew = New cCIBFechaHora(s.Campo("FNew"))
            Fact = New cCIBFechaHora(s.Campo("FechaActualizacion"))
            ' The raw stamp text is kept for EsModificacionConcurrente, which compares strings,
            ' not dates.
            pFactLeida = s.Campo("FechaActualizacion") & ""
            FUltAcc = New cCIBFechaHora(s.Campo("FUltAcc"))
            DNICreador = s.CampoNumSiExiste("IdEmpleado")
            Creador = New cEmpleado(pCom)
            ' Creador is looked up by contract id, while DNICreador holds the employee id from the
            ' join.
            Creador.LoadXContrato(s.CampoNumSiExiste("IdCreador"))
            ' Cached participants, form and process belong to whatever was loaded before, so they
            ' are dropped. Participants and form reload lazily on their next access.
            pParticipantes = Nothing
            pFormulario = Nothing
            pProceso = Nothing
            ' Only process items look up their process. If none is linked to this item, pProceso
            ' stays Nothing and EsProceso is False.
            If Tipo = eCatalogAgenda.Proceso Then
                pProceso = New cProceso(pCom)
                If Not pProceso.LoadXAgenda(IdAgenda) Then pProceso = Nothing
            End If
            Return True
        End Function

        ''' <summary>
        ''' The participants keyed by contract id: cAgendaTrabajo rows once loaded from the
        ''' database, or employees added since. Recargar reads them again. An item not stored yet
        ''' has its creator as participant.
        ''' </summary>
        Public Function Participantes(ByVal Recargar As Boolean) As Collection
            ' Or evaluates both sides. A first access or Recargar rebuilds the collection, which
            ' drops any participants added in memory by AddParticipantes that Save has not stored
            ' yet.
            If pParticipantes Is Nothing Or Recargar Then
                pParticipantes = New Collection
                If cUtilCadena.IsNotNull(IdAgenda) Then
                    For Each t As cAgendaTrabajo In cAgendaTrabajo.ListaXAgenda(pCom, CLng(IdAgenda))
                        ' Keyed by contract id as text, so ParticipanteActual, AddParticipantes
                        ' and Save's own checks can test membership with Contains.
                        pParticipantes.Add(t, CStr(t.ContratoId))
                    Next
                ElseIf Not Creador Is Nothing Then
                    ' An unstored item lists its creator as a participant who has already seen it.
                    ' Save later inserts this row with the new item id.
                    pParticipantes.Add(New cAgendaTrabajo With {.ContratoId = Creador.IDContrato, .IdContratoQuienIncorpora = Creador.IDContrato, .Visto = True}, Creador.IDContrato)
                End If
            End If
            Return pParticipantes
        End Function

        ''' <summary>
        ''' The current user's participant row; Nothing when the user takes no part. A
        ''' super-administrator, who sees every item, gets a row of their own that is not stored.
        ''' </summary>
        Public ReadOnly Property ParticipanteActual As cAgendaTrabajo
            Get
                ' Participantes(False) reads the database at most once per cache life. The lookup
                ' key is the current user's contract id as text.
                Dim Clave As String = CStr(pCom.MiContratoId)
                ' A super-administrator who is not a participant gets a row built here that is
                ' never stored. Its Id stays 0, so setting Marca on it changes memory only.
                If Not Participantes(False).Contains(Clave) Then Return If(pCom.SUPERADMINISTRADOR, New cAgendaTrabajo(pCom) With {.IdAgenda = IdAgenda, .ContratoId = pCom.MiContratoId}, Nothing)
                Return TryCast(Participantes(False)(Clave), cAgendaTrabajo)
            End Get
        End Property

        ''' <summary>Adds the current user as a participant of the stored item.</summary>
        Public Sub AniadirComoParticipanteAlUsuarioActual()
            ' The row is inserted at once; Insert skips it if the user already takes part.
            ' Participantes(True) then reloads, so the cache holds the stored row with its Id.
            Dim t As New cAgendaTrabajo With {.IdAgenda = IdAgenda, .ContratoId = pCom.MiContratoId, .IdContratoQuienIncorpora = pCom.MiContratoId}

            t.Insert(pCom)
            Participantes(True)
        End Sub

        ''' <summary>Marks the item unseen for every other participant (Todos), or else for its creator (Creador).</summary>
        Public Sub CambiarANoVistoRestoDeParticipantes(ByVal Todos As Boolean, ByVal Creador As Boolean, Optional ByVal Reservado As Boolean = False)
            ' Does nothing for an unstored item or when neither flag is set.
            If cUtilCadena.IsNull(IdAgenda) OrElse Not (Todos Or Creador) Then Exit Sub
            pCom.BaseDatos.Ejecutar("UPDATE AgendaTrabajo SET Visto = 0 WHERE IdAgenda = @p0 AND ContratoId <> @p1 AND (@p2 = 1 OR ContratoId = (SELECT IdCreador FROM Agenda WHERE Id = @p0))", IdAgenda, pCom.MiContratoId, If(Todos, 1, 0))
        End Sub

        ''' <summary>The project the item belongs to; Nothing when none.</summary>
        Public ReadOnly Property Proyecto As cProyecto
            Get
                ' Not cached: every access runs a new query, including each read made by NbCliente
                ' and NBProyecto.
                If cUtilCadena.IsNull(IdProyecto) Then Return Nothing
                Return cProyecto.LoadXId(pCom, IdProyecto)
            End Get
        End Property

        Public ReadOnly Property NbCliente As String
            Get
                ' Empty text when the item has no project or its project id matches no row.
                Return If(Proyecto Is Nothing, String.Empty, Proyecto.NbCliente)
            End Get
        End Property

        Public ReadOnly Property NBProyecto As String
            Get
                Return If(Proyecto Is Nothing, String.Empty, Proyecto.Nombre)
            End Get
        End Property

        Public ReadOnly Property NombreCompletoCreador As String
            Get
                Return If(Creador Is Nothing, String.Empty, Creador.NombreCompleto)
            End Get
        End Property

        Public ReadOnly Property EsProceso As Boolean
            Get
                ' True only once a process has been loaded or created by NuevoProceso, not merely
                ' because Tipo is Proceso.
                Return Proceso IsNot Nothing
            End Get
        End Property

        ''' <summary>The item's contact people (AgendaContacto).</summary>
        Public Function Contactos(ByVal Recargar As Boolean) As Collection
            ' Built from AgendaContacto rows on every call, in Id order.
            Dim Lista As New Collection
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT * FROM AgendaContacto WHERE IdAgenda = @p0 ORDER BY Id", IdAgenda)
            Do Until s.EOF
                Lista.Add(New cAgendaContacto With {.NombreCompleto = s.Campo("Nombre") & "", .NbPuesto = s.Campo("Puesto") & "", .Telefono = s.Campo("Telefono") & "", .Movil = s.Campo("Movil") & "",
                                                    .Fax = s.Campo("Fax") & "", .eMail = s.Campo("eMail") & "", .Direccion = s.Campo("Direccion") & ""})
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>Whether the user sees the whole header: a notified participant sees the answers only.</summary>
        Public ReadOnly Property VerCabeceraCompleta As Boolean
            Get
                Dim Yo As cAgendaTrabajo = ParticipanteActual
                ' A user who takes no part (Nothing) also sees the whole header.
                Return Yo Is Nothing OrElse Yo.Modo <> eModoAgenda.ModoParticipanteNotificado
            End Get
        End Property

        ''' <summary>The item kind's own form (CatalogAgenda.Formulario) over the item's record; Nothing when the kind has none.</summary>
        Public ReadOnly Property Formulario As cCatalogFormulario
            Get
                ' Looked up once and then cached. A kind with no form is not cached, so the lookup
                ' is repeated on each access.
                If pFormulario Is Nothing Then
                    Dim Nombre As Object = pCom.BaseDatos.Escalar("SELECT Formulario FROM CatalogAgenda WHERE Tipo = @p0", CInt(Tipo))
                    ' A null, DBNull or empty name all mean the kind has no form.
                    If Nombre Is Nothing OrElse IsDBNull(Nombre) OrElse cUtilCadena.IsNull(Nombre) Then Return Nothing
                    pFormulario = New cCatalogFormulario(pCom)
                    ' LoadXNombre is told whether the item is stored and given its id, so a stored
                    ' item's form loads that record. A failed load leaves the cache empty.
                    If Not pFormulario.LoadXNombre(CStr(Nombre), Nothing, True, cUtilCadena.IsNotNull(IdAgenda), IdAgenda, String.Empty, False) Then pFormulario = Nothing
                End If
                Return pFormulario
            End Get
        End Property

        ''' <summary>The buttons of the item's kind.</summary>
        Public ReadOnly Property ProcesoBotones As cCatalogProcesoBotones
            Get
                ' A new object on each access, chosen by the item's kind under "TipoAgenda".
                Return New cCatalogProcesoBotones(pCom, "TipoAgenda", CInt(Tipo))
            End Get
        End Property

        ''' <summary>Makes this item a process of the catalogue's process type.</summary>
        Public Function NuevoProceso(ByVal CatalogProcesoId As String) As cProceso
            ' Changes the kind in memory only; Save writes it. AgendaId 0 marks the process as not
            ' linked yet, and Save sets it to the item's id once the item row exists.
            Tipo = eCatalogAgenda.Proceso
            pProceso = New cProceso(pCom)
            pProceso.CatalogProcesoId = CLng(CatalogProcesoId)
            pProceso.AgendaId = 0
            Return pProceso
        End Function

        Public ReadOnly Property Proceso As cProceso
            Get
                Return pProceso
            End Get
        End Property

        ''' <summary>The item's files keyed by id (files not stored yet by their temporary path's hash).</summary>
        Public Function Archivos(ByVal Recargar As Boolean) As Collection
            ' The same lazy pattern as Participantes. A reload drops files that were added in
            ' memory and not saved.
            If pArchivos Is Nothing Or Recargar Then
                pArchivos = New Collection
                If cUtilCadena.IsNotNull(IdAgenda) Then
                    Dim s As New cSelect_(pCom.BaseDatos, "SELECT Id, Nombre, Descripcion, IdContrato, Tamano FROM AgendaArchivo WHERE IdAgenda = @p0 ORDER BY Id", IdAgenda)
                    Do Until s.EOF
                        ' Rows read from the database carry their Id, so Save skips them and
                        ' inserts only files without an Id.
                        pArchivos.Add(New cAgendaArchivo(pCom) With {.Id = CStr(s.Campo("Id")), .Nombre = s.Campo("Nombre") & "", .Descripcion = s.Campo("Descripcion") & "",
                                      .IdContrato = s.CampoNumSiExiste("IdContrato"), .Tamano = s.CampoNumSiExiste("Tamano"), .IdOrigen = IdAgenda}, CStr(s.Campo("Id")))
                        s.MoveNext()
                    Loop
                End If
            End If
            Return pArchivos
        End Function

        ''' <summary>The current user's follow-up mark on the item.</summary>
        Public ReadOnly Property Marca As Boolean
            Get
                Dim Yo As cAgendaTrabajo = ParticipanteActual
                ' False when the user is not a participant.
                Return Yo IsNot Nothing AndAlso Yo.Marca
            End Get
        End Property

        ''' <summary>The item this one follows; Nothing when none.</summary>
        Public ReadOnly Property Anterior As cAgenda
            Get
                ' Loads the previous item on each access. LoadXId raises if IdAnterior points to
                ' no row.
                If cUtilCadena.IsNull(IdAnterior) Then Return Nothing
                Dim A As New cAgenda(pCom)
                A.LoadXId(IdAnterior)
                ' On the returned copy the description is replaced by the subject; Siguientes does
                ' the same for each follower.
                A.Descripcion_ = A.Asunto
                Return A
            End Get
        End Property

        ''' <summary>The items that follow this one (their IdAnterior is this item), keyed by id.</summary>
        Public Function Siguientes(ByVal Recargar As Boolean) As Collection
            Dim Lista As New Collection
            ' An unstored item can have no followers, so the query is skipped.
            If cUtilCadena.IsNull(IdAgenda) Then Return Lista
            ' Ordered by date, and by id among items on the same date. Each follower is then
            ' loaded in full by its own query.
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT Id FROM Agenda WHERE IdAnterior = @p0 ORDER BY Fecha, Id", IdAgenda)
            Do Until s.EOF
                Dim A As New cAgenda(pCom)
                A.LoadXId(CStr(s.Campo("Id")))
                A.Descripcion_ = A.Asunto
                ' Keyed by item id. Ids are unique, so Add never meets a duplicate key.
                Lista.Add(A, A.IdAgenda)
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>Adds participants (cAgendaTrabajo) in memory; Save stores them.</summary>

        Public Sub AddParticipantes(ByVal Nuevos As Collection, ByRef Sql As String)
            ' Contains first loads the participants if needed, which also makes pParticipantes
            ' non-Nothing before Add. A contract already present is skipped, so the first entry
            ' for it wins.
            For Each T As cAgendaTrabajo In Nuevos
                If Not Participantes(False).Contains(CStr(T.ContratoId)) Then pParticipantes.Add(T, CStr(T.ContratoId))
            Next
        End Sub

        ''' <summary>Whether someone stored the item after this object read or wrote it.</summary>
        Public Function EsModificacionConcurrente() As Boolean
            ' An unstored item cannot have been saved by someone else.
            If cUtilCadena.IsNull(IdAgenda) Then Return False
            Dim Actual As Object = pCom.BaseDatos.Escalar("SELECT FechaActualizacion FROM Agenda WHERE Id = @p0", IdAgenda)
            Dim sActual As String = If(Actual Is Nothing OrElse IsDBNull(Actual), String.Empty, CStr(Actual))
            ' Save writes stamps as yyyy-MM-dd HH:mm:ss, with fields in order from year to second,
            ' so an ordinal text comparison orders them by time. An equal stamp, or a null one
            ' (empty text), does not count as a change.
            Return String.CompareOrdinal(sActual, pFactLeida) > 0
        End Function

        ''' <summary>Reads the item's update date (Fact) again, for display.</summary>
        Public Sub Actualizar_FechaDeActualizacion()
            If cUtilCadena.IsNull(IdAgenda) Then Exit Sub
            ' Only Fact is refreshed. pFactLeida is unchanged, so the concurrency check still
            ' compares against what this object last read or wrote.
            Fact = New cCIBFechaHora(pCom.BaseDatos.Escalar("SELECT FechaActualizacion FROM Agenda WHERE Id = @p0", IdAgenda))
        End Sub

        ''' <summary>Adds an answer of the current user in the item's current phase.</summary>
        Public Function AddRespuesta(ByVal Texto As String) As Boolean
            ' Returns False and writes nothing for empty text or an unstored item.
            If cUtilCadena.IsNull(Texto) OrElse cUtilCadena.IsNull(IdAgenda) Then Return False
            ' The phase is the process's current catalogue phase, or null for an item without a
            ' process. The time comes from the database's local clock.
            pCom.BaseDatos.Ejecutar("INSERT INTO AgendaRespuesta (IdAgenda, IdFase, ContratoId, Fecha, Texto) VALUES (@p0, @p1, @p2, datetime('now','localtime'), @p3)",
                                    IdAgenda, If(pProceso Is Nothing, Nothing, CObj(pProceso.CatalogFaseId)), pCom.MiContratoId, Texto)
            Return True
        End Function

        ''' <summary>Forgets the ids of a save that did not complete, so that the item counts as new again.</summary>
        Public Sub LimpiarIds()
            ' An empty IdAgenda makes Save take the insert branch. Participants reload lazily and,
            ' for an unstored item, start again from the creator.
            IdAgenda = String.Empty
            If Not pProceso Is Nothing Then pProceso.Id = 0
            If Not pFormulario Is Nothing Then pFormulario.IdRegistroDatos = String.Empty
            pParticipantes = Nothing
        End Sub

        ''' <summary>Deletes the item with its participants, answers and process.</summary>
        Public Function Delete(ByRef Mensaje As String, Optional ByVal ConTransaccion As Boolean = False) As Boolean
            ' An item that was never stored counts as deleted.
            If cUtilCadena.IsNull(IdAgenda) Then Return True
            Dim Bd As cbasedatos = pCom.BaseDatos
            Try
                If ConTransaccion Then Bd.BeginTransaction()
                ' Child rows go first, then the item row. Without ConTransaccion, tables already
                ' cleared before an error stay cleared, and the message comes back with False.
                For Each Tabla As String In {"AgendaTrabajo", "AgendaRespuesta", "ProcesoHistorico", "ProcesoContrato", "Proceso"}
                    Bd.Ejecutar("DELETE FROM " & Tabla & " WHERE IdAgenda = @p0", IdAgenda)
                Next
                Bd.Ejecutar("DELETE FROM Agenda WHERE Id = @p0", IdAgenda)
                If ConTransaccion Then Bd.CommitTransaction()
                Return True
            Catch ex As Exception
                ' Rolls back only a transaction that this call began.
                If ConTransaccion Then Bd.rollbacktransaction()
                Mensaje = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Stores the item, its new participants, its kind's form and its process in one transaction.</summary>
        Public Function Save(ByRef ErrTxt As String, Optional ByVal SinTransaccion As Boolean = False, Optional ByVal SinAvisos As Boolean = False) As Boolean
            Dim Bd As cbasedatos = pCom.BaseDatos
            Try
                ' SinTransaccion lets a caller include this save in its own transaction; that
                ' caller then commits or rolls back.
                If Not SinTransaccion Then Bd.BeginTransaction()
                ' A new item with no loaded creator is created by the current user. On update
                ' IdCreador is not written.
                Dim IdCreador As Long = If(Creador Is Nothing, pCom.MiContratoId, Creador.IDContrato)
                ' An item without a date takes the database's current time, and Hora copies it.
                If Fecha.IsNothing Then Fecha = New cCIBFecha(Bd.Now) : Hora = New cCIBFecha(Fecha)
                ' The stored date joins Fecha's day with Hora's hour and minute, so changing Hora
                ' alone moves the time. Seconds are dropped.
                Dim FechaSql As Object = New cCIBFecha(Fecha.Anio, Fecha.Mes, Fecha.Dia, Hora.Hora, Hora.Minuto).ToSql
                ' One stamp serves FNew, FechaActualizacion, Fact and pFactLeida, so this object's
                ' next concurrency check matches its own write.
                Dim Ahora As String = Bd.Now.ToString("yyyy-MM-dd HH:mm:ss")
                ' Empty optional ids are stored as null rather than as empty text.
                Dim Nulo As Func(Of String, Object) = Function(v) If(cUtilCadena.IsNull(v), Nothing, CObj(v))
                If cUtilCadena.IsNull(IdAgenda) Then
                    ' @p11 appears twice, so FNew and FechaActualizacion get the same value.
                    ' FUltAcc instead uses the database's own yyyyMMddHHmm text.
                    Bd.Ejecutar("INSERT INTO Agenda (Tipo, Fecha, Minutos, Asunto, Descripcion, IdCreador, IdProyecto, IdCliente, IdActividad, Modo, IdAnterior, FNew, FUltAcc, FechaActualizacion) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, strftime('%Y%m%d%H%M','now','localtime'), @p11)",
                                CInt(Tipo), FechaSql, DuracionEstimada, Asunto, Descripcion_, IdCreador, Nulo(IdProyecto), Nulo(IdCliente), Nulo(IdActividad), CInt(Modo), Nulo(IdAnterior), Ahora)
                    ' The new id is read right after the insert, before any other insert in this
                    ' save.
                    IdAgenda = Bd.UltimoId.ToString
                    FNew = New cCIBFechaHora(Ahora)
                Else
                    ' The update leaves the creator, Modo and IdAnterior as stored. It does write
                    ' EstadoActividad, which the insert leaves to the table.
                    Bd.Ejecutar("UPDATE Agenda SET Tipo = @p0, Fecha = @p1, Minutos = @p2, Asunto = @p3, Descripcion = @p4, IdProyecto = @p5, IdCliente = @p6, IdActividad = @p7, EstadoActividad = @p8, FUltAcc = strftime('%Y%m%d%H%M','now','localtime'), FechaActualizacion = @p9 WHERE Id = @p10",
                                CInt(Tipo), FechaSql, DuracionEstimada, Asunto, Descripcion_, Nulo(IdProyecto), Nulo(IdCliente), Nulo(IdActividad), EstadoActividad, Ahora, IdAgenda)
                End If
                Fact = New cCIBFechaHora(Ahora) : pFactLeida = Ahora
                ' Loads the participants if needed, so a new item with a creator holds at least
                ' that creator.
                Participantes(False)
                For Each p As Object In pParticipantes
                    Dim Trabajo As cAgendaTrabajo = TryCast(p, cAgendaTrabajo)
                    ' An entry that is not a cAgendaTrabajo is taken as an employee, added as seen
                    ' and incorporated by the current user. Any other type raises, and the save
                    ' rolls back.
                    If Trabajo Is Nothing Then Trabajo = New cAgendaTrabajo With {.ContratoId = DirectCast(p, cEmpleadoBase).IDContrato, .IdContratoQuienIncorpora = pCom.MiContratoId, .Visto = True}
                    Trabajo.IdAgenda = IdAgenda
                    ' Insert skips rows that already have an Id and, through NOT EXISTS, contracts
                    ' already on the item, so saving again does not duplicate participants.
                    Trabajo.Insert(pCom)
                Next
                ' The files added since the last save.
                If Not pArchivos Is Nothing Then
                    For Each A As cAgendaArchivo In pArchivos
                        If cUtilCadena.IsNull(A.Id) Then
                            A.IdOrigen = IdAgenda
                            If Not A.Insert() Then Throw New Exception(pCom.GetWord("¬Error al guardar el archivo", Nothing) & " " & A.Nombre)
                        End If
                    Next
                    ' Reset so that the next access reloads the files with their new ids.
                    pArchivos = Nothing
                End If
                ' The form's data is written only when the form has fields, keyed by the item's
                ' id.
                If Not pFormulario Is Nothing AndAlso pFormulario.CamposFormulario.Count > 0 Then
                    pFormulario.IdRegistroDatos = IdAgenda
                    If Not pFormulario.GuardarDatosDelFormulario(ErrTxt) Then Throw New Exception(ErrTxt)
                End If
                ' The process is linked to the item and saved inside the same transaction as the
                ' item.
                If Not pProceso Is Nothing Then pProceso.AgendaId = CLng(IdAgenda) : pProceso.Save(pCom)
                If Not SinTransaccion Then Bd.CommitTransaction()
                ' Cleared after the commit so that the next access reads the stored rows with
                ' their ids.
                pParticipantes = Nothing
                Return True
            Catch ex As Exception
                If Not SinTransaccion Then Bd.rollbacktransaction()
                ' The message goes to both ErrTxt and UltimoError. An IdAgenda set by a failed
                ' insert stays in memory; LimpiarIds clears it.
                ErrTxt = ex.Message : UltimoError = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>The text of an activity state (0 pending, 1 in progress, 2 finished).</summary>
        Public Shared Function strXEstadoActividad(ByVal Estado As Integer) As String
            ' Any value other than 1 or 2, negatives included, reads as pending.
            Select Case Estado
                Case 1 : Return "¬En curso"
                Case 2 : Return "¬Finalizada"
                Case Else : Return "¬Pendiente"
            End Select
        End Function

        ''' <summary>The icon of an activity state (table Icono).</summary>
        Public Shared Function IcoXEstadoActividad(ByVal Estado As Integer) As Integer
            ' For example, state 2 gives 102. The state is not range-checked.
            Return 100 + Estado
        End Function
    End Class

    ''' <summary>A project: its client and whether it is private to its participants.</summary>
    <Serializable()> Public Class cProyecto
        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
        Public IdCliente As String = String.Empty
        Public NbCliente As String = String.Empty
        Public Privado As Boolean = False

        ''' <summary>
        ''' Returns Nothing when no project has the id. The left join keeps a project without a
        ''' client, whose client name is then empty.
        ''' </summary>
        Public Shared Function LoadXId(ByVal Com As cComunArea, ByVal Id As String) As cProyecto
            Dim s As New cSelect_(Com.BaseDatos, "SELECT p.Id, p.Nombre, p.IdCliente, p.Privado, c.Nombre AS NbCliente FROM Proyecto p LEFT JOIN Cliente c ON c.Id = p.IdCliente WHERE p.Id = @p0", Id)
            If s.EOF Then Return Nothing
            Return New cProyecto With {.Id = CStr(s.Campo("Id")), .Nombre = s.Campo("Nombre") & "", .IdCliente = s.Campo("IdCliente") & "", .NbCliente = s.Campo("NbCliente") & "", .Privado = s.CampoNumSiExiste("Privado") <> 0}
        End Function

        Public ReadOnly Property NombreClienteYProyecto As String
            Get
                ' Gives "client - project", or only the project's name when there is no client
                ' name.
                Return If(cUtilCadena.IsNull(NbCliente), Nombre, NbCliente & " - " & Nombre)
            End Get
        End Property
    End Class

    ''' <summary>One participant's row of an agenda item: mode, read flag and follow-up mark.</summary>
    <Serializable()> Partial Public Class cAgendaTrabajo
        Public Id As Long = 0
        Public IdAgenda As String = String.Empty
        Public ContratoId As Long
        Public Modo As eModoAgenda = eModoAgenda.ModoParticipanteNormal
        Public Visto As Boolean = False
        ''' <summary>
        ''' Private so that writes go through Marca, which stores them. ListaXAgenda sets the field
        ''' directly, so loading writes nothing.
        ''' </summary>
        Private pMarca As Boolean = False
        Public IdContratoQuienIncorpora As Long
        Public FUltAcc As Object
        Public ParticipanteNb As String = String.Empty
        Public ParticipanteApell As String = String.Empty
        Public QuienIncorporaNb As String = String.Empty
        Public QuienIncorporaApell As String = String.Empty
        Public CuandoIncorpora As New cCIBFecha
        <NonSerialized()> Private pCom As cComunArea

        ''' <summary>
        ''' An instance made this way has no context. Marca then changes memory only, and storing
        ''' the row needs Insert(Com).
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>The user's follow-up mark; setting it stores it on a stored row.</summary>
        Public Property Marca As Boolean
            Get
                Return pMarca
            End Get
            Set(ByVal Valor As Boolean)
                pMarca = Valor
                ' Only a stored row (Id not 0) made with a context is written. Otherwise the mark
                ' stays in memory, and Insert stores it later.
                If Id <> 0 AndAlso pCom IsNot Nothing Then pCom.BaseDatos.Ejecutar("UPDATE AgendaTrabajo SET Marca = @p0 WHERE Id = @p1", If(Valor, 1, 0), Id)
            End Set
        End Property

        ''' <summary>Adds this participant to its item (as Insert(Com), with the context it was made with).</summary>
        Public Sub Insert()
            Insert(pCom)
        End Sub

        Public Shared Function ListaXAgenda(ByVal Com As cComunArea, ByVal IdAgenda As Long) As List(Of cAgendaTrabajo)
            Dim Lista As New List(Of cAgendaTrabajo)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, IdAgenda, ContratoId, Modo, Visto, Marca, IdContratoQuienIncorpora, FUltAcc FROM AgendaTrabajo WHERE IdAgenda = @p0 ORDER BY Id", IdAgenda)
            Do Until s.EOF
                ' Each row gets the given context, so later changes to Marca are stored.
                Lista.Add(New cAgendaTrabajo(Com) With {.Id = s.Campo("Id"), .IdAgenda = s.Campo("IdAgenda"), .ContratoId = s.Campo("ContratoId"), .Modo = CInt(s.CampoNumSiExiste("Modo")),
                          .Visto = s.CampoNumSiExiste("Visto") <> 0, .pMarca = s.CampoNumSiExiste("Marca") <> 0, .IdContratoQuienIncorpora = s.CampoNumSiExiste("IdContratoQuienIncorpora"), .FUltAcc = s.Campo("FUltAcc")})
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>Adds this participant to its item, unless they already are one.</summary>
        Public Sub Insert(ByVal Com As cComunArea)
            ' A row that already has an Id is not inserted again.
            If Id <> 0 Then Exit Sub
            ' The NOT EXISTS guard turns a second insert for the same item and contract into a
            ' no-op, even from a fresh object.
            Com.BaseDatos.Ejecutar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Modo, Visto, Marca, IdContratoQuienIncorpora, CuandoIncorpora) SELECT @p0, @p1, @p2, @p3, @p4, @p5, datetime('now','localtime') WHERE NOT EXISTS (SELECT 1 FROM AgendaTrabajo WHERE IdAgenda = @p0 AND ContratoId = @p1)",
                                   IdAgenda, ContratoId, CInt(Modo), If(Visto, 1, 0), If(Marca, 1, 0), IdContratoQuienIncorpora)
            ' The id is read back by item and contract, so when the guard skipped the insert it is
            ' the existing row's id.
            Id = CLng(Com.BaseDatos.Escalar("SELECT Id FROM AgendaTrabajo WHERE IdAgenda = @p0 AND ContratoId = @p1", IdAgenda, ContratoId))
        End Sub
    End Class
End Namespace
