Namespace _Apunte

    ''' <summary>A running process: an agenda item that follows a catalogue process's phases.</summary>
    <Serializable()> Partial Public Class cProceso
        Public Id As Long = 0
        Public AgendaId As Long
        Public CatalogProcesoId As Long
        Public CatalogFaseId As Long
        <NonSerialized()> Private pCom As cComunArea
        Public Enum eSemaforo
            Verde = 0
            Amarillo = 1
            Rojo = 2
        End Enum

        Public FechaHoraInicio As New cCIBFechaHora
        ''' <summary>When the process reached a final phase; empty before.</summary>
        Public FechaHoraFinal As New cCIBFechaHora
        ''' <summary>When the whole process expires.</summary>
        Public FechaHoraCaducidadlProceso As New cCIBFechaHora
        ''' <summary>When the process entered its current phase.</summary>
        Public FechaHoraFase As New cCIBFechaHora
        <NonSerialized()> Private pCatalogProceso As cCatalogProceso
        <NonSerialized()> Private pFase As cCatalogProcesoFase
        <NonSerialized()> Private pFormularios As Collection
        Private pContratos As ArrayList
        Private pBifurcacionEnCurso As cCatalogProcesoRespuesta

        ''' <summary>Loads the process of an agenda item; False when the item has none.</summary>
        Public Function LoadXAgenda(ByVal IdAgenda As String) As Boolean
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT * FROM Proceso WHERE IdAgenda = @p0", IdAgenda)
            If s.EOF Then Return False
            Id = s.Campo("Id") : AgendaId = s.Campo("IdAgenda")
            CatalogProcesoId = s.Campo("CatalogProcesoId") : CatalogFaseId = s.CampoNumSiExiste("CatalogFaseId")
            FechaHoraInicio = New cCIBFechaHora(s.Campo("FechaInicio"))
            FechaHoraFinal = New cCIBFechaHora(s.Campo("FechaFin"))
            FechaHoraCaducidadlProceso = New cCIBFechaHora(s.Campo("FechaCaducidad"))
            FechaHoraFase = New cCIBFechaHora(s.Campo("FechaFase"))
            pFase = Nothing : pContratos = Nothing
            Return True
        End Function


        Public ReadOnly Property CatalogProceso As cCatalogProceso
            Get
                If pCatalogProceso Is Nothing OrElse pCatalogProceso.Id <> CatalogProcesoId Then pCatalogProceso = New cCatalogProceso(pCom, CatalogProcesoId)
                Return pCatalogProceso
            End Get
        End Property

        ''' <summary>The current phase (a new process: the initial one); Recargar reads it again.</summary>
        Public Function CatalogFase(Optional ByVal Recargar As Boolean = False) As cCatalogProcesoFase
            If CatalogFaseId = 0 Then CatalogFaseId = CatalogProceso.FaseInicial.ID
            If pFase Is Nothing OrElse Recargar OrElse pFase.ID <> CatalogFaseId Then pFase = CatalogProceso.Fase(CatalogFaseId)
            Return pFase
        End Function

        ''' <summary>The process's phase changes (ProcesoHistorico rows), oldest first.</summary>
        Public Function HistorialProceso(ByVal Recargar As Boolean) As DataRowCollection
            Return pCom.BaseDatos.Tabla("SELECT * FROM ProcesoHistorico WHERE IdAgenda = @p0 ORDER BY Id", AgendaId).Rows
        End Function

        ''' <summary>The process's forms by name.</summary>
        Public ReadOnly Property Formularios As Collection
            Get
                If pFormularios Is Nothing Then pFormularios = CatalogProceso.Formularios()
                Return pFormularios
            End Get
        End Property

        ''' <summary>The contracts that hold the current phase (a new process: its creator, the current user).</summary>
        Public Function ContratosFaseActual(ByVal Recargar As Boolean) As ArrayList
            If pContratos Is Nothing OrElse Recargar Then
                pContratos = New ArrayList
                If Id = 0 Then
                    pContratos.Add(pCom.MiContratoId)
                Else
                    Dim s As New cSelect_(pCom.BaseDatos, "SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = @p0 ORDER BY Id", AgendaId)
                    Do Until s.EOF
                        pContratos.Add(CLng(s.Campo("ContratoId")))
                        s.MoveNext()
                    Loop
                End If
            End If
            Return pContratos
        End Function

        ''' <summary>Whether the current user holds the current phase.</summary>
        Public ReadOnly Property ControlDelProceso As Boolean
            Get
                Return ContratosFaseActual(False).Contains(pCom.MiContratoId)
            End Get
        End Property

        ''' <summary>How much of the process is done: the current phase's percentage.</summary>
        Public ReadOnly Property PorcentajeCompletado As Integer
            Get
                Return CatalogFase(False).Porcentaje
            End Get
        End Property

        ''' <summary>The phase's traffic light: red past the phase's deadline, amber on its last day, else green.</summary>
        Public ReadOnly Property Semaforo As eSemaforo
            Get
                Dim Dias As Integer = CatalogFase(False).DiasPlazo
                If Dias <= 0 OrElse FechaHoraFase.IsNothing Then Return eSemaforo.Verde
                Dim Plazo As Date = FechaHoraFase.Fecha.AddDays(Dias)
                Dim Ahora As Date = pCom.BaseDatos.Now
                If Ahora > Plazo Then Return eSemaforo.Rojo
                If Ahora > Plazo.AddDays(-1) Then Return eSemaforo.Amarillo
                Return eSemaforo.Verde
            End Get
        End Property

        ''' <summary>Starts a branch's rules: the rules of later moments run for this branch.</summary>
        Public Sub InicializaEjecucionDeReglas_(ByVal Bifurcacion As cCatalogProcesoRespuesta)
            pBifurcacionEnCurso = Bifurcacion
            Bifurcacion.IdAgendaEnCurso = AgendaId
        End Sub

        ''' <summary>Runs the rules of the branch in course that belong to a moment (values set by earlier moments are seen by later ones).</summary>
        Public Sub EjecutarReglasXMomento(ByVal Momento As cRegla.eMomentoDeEjecucion)
            If pBifurcacionEnCurso Is Nothing Then Exit Sub
            cRegla.EjecutarReglas(pCom, CatalogProcesoId, pBifurcacionEnCurso.Id, Momento, AgendaId)
        End Sub

        ''' <summary>
        ''' Moves the process through a branch: the new phase with its people (the phase's role, else
        ''' the current holders), a history row, and the end date when the phase is final.
        ''' </summary>
        Public Function AvanzarProceso(ByVal Bifurcacion As cCatalogProcesoRespuesta, ByRef CambioDeFase As Boolean, ByRef Resultados As cCalculoAccionResultados,
                                       ByVal EjecutarLaAccion As Boolean, ByVal Reservado As Boolean, ByRef Mensaje As String, ByRef ModificaFecha As Boolean, ByRef InvalidarFaseActual As Boolean) As Boolean
            Dim Bd As cbasedatos = pCom.BaseDatos
            Dim Destino As cCatalogProcesoFase = Bifurcacion.CatalogFaseDestino(False)
            pBifurcacionEnCurso = Bifurcacion
            EjecutarReglasXMomento(cRegla.eMomentoDeEjecucion.RolesSiguienteFase)
            Dim Contratos As New List(Of Long)
            For Each C As cContratoRolInfo In Destino.Tipo_Rol.ContratosRol()
                Contratos.Add(C.IdContrato)
            Next
            If Contratos.Count = 0 Then
                For Each C As Long In ContratosFaseActual(True)
                    Contratos.Add(C)
                Next
            End If
            Dim Ahora As String = Bd.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Bd.Ejecutar("INSERT INTO ProcesoHistorico (IdAgenda, CatalogFaseId, CatalogFaseDestinoId, IdBifurcacion, ContratoId, Fecha) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                        AgendaId, CatalogFaseId, Destino.ID, Bifurcacion.Id, pCom.MiContratoId, Ahora)
            Bd.Ejecutar("UPDATE Proceso SET CatalogFaseId = @p0, FechaFase = @p1, FechaFin = @p2 WHERE IdAgenda = @p3", Destino.ID, Ahora, If(Destino.EsFinal, Ahora, Nothing), AgendaId)
            Bd.Ejecutar("DELETE FROM ProcesoContrato WHERE IdAgenda = @p0", AgendaId)
            For Each C As Long In Contratos
                Bd.Ejecutar("INSERT INTO ProcesoContrato (IdAgenda, ContratoId) VALUES (@p0, @p1)", AgendaId, C)
                Dim t As New cAgendaTrabajo With {.IdAgenda = AgendaId, .ContratoId = C, .IdContratoQuienIncorpora = pCom.MiContratoId}
                t.Insert(pCom)
            Next
            CatalogFaseId = Destino.ID
            FechaHoraFase = New cCIBFechaHora(Ahora)
            If Destino.EsFinal Then FechaHoraFinal = New cCIBFechaHora(Ahora)
            pFase = Destino : pContratos = Nothing
            EjecutarReglasXMomento(cRegla.eMomentoDeEjecucion.Despues)
            CambioDeFase = True
            Return True
        End Function

        ''' <summary>The role the employee selector offers when delegating: the current phase's; empty when it has none.</summary>
        Public ReadOnly Property Tipo_Rol_Delegar As String
            Get
                Dim Rol As cCatalogRol = CatalogFase(False).Tipo_Rol
                Return If(Rol.Id = 0, String.Empty, CStr(Rol.Id))
            End Get
        End Property

        ''' <summary>Whether the user may take the phase: a participant who does not hold it, in a phase that is not final.</summary>
        Public Function ElUsuarioActualPuedeAsumir(ByVal B As cCatalogProcesoBoton) As Boolean
            Return Not ControlDelProceso AndAlso Not CatalogFase(False).EsFinal
        End Function

        Public Function ElUsuarioActualPuedeDelegar(ByVal B As cCatalogProcesoBoton) As Boolean
            Return ControlDelProceso AndAlso Not CatalogFase(False).EsFinal
        End Function

        Public Function ElUsuarioActualPuedeAniadirDelegado(ByVal B As cCatalogProcesoBoton) As Boolean
            Return ElUsuarioActualPuedeDelegar(B)
        End Function

        ''' <summary>The contract takes the phase alone; the notice stays among the item's answers.</summary>
        Public Sub AsumirControlDelProceso(ByVal Contrato As Long, ByRef Mensaje As String)
            pCom.BaseDatos.Ejecutar("DELETE FROM ProcesoContrato WHERE IdAgenda = @p0", AgendaId)
            DarControl(Contrato, Contrato, Mensaje)
        End Sub

        ''' <summary>The phase passes from one contract to another; the notice stays among the item's answers.</summary>
        Public Sub DelegarControlDelProceso(ByVal DeContrato As Long, ByVal AContrato As Long, ByRef Mensaje As String)
            pCom.BaseDatos.Ejecutar("DELETE FROM ProcesoContrato WHERE IdAgenda = @p0 AND ContratoId = @p1", AgendaId, DeContrato)
            DarControl(DeContrato, AContrato, Mensaje)
        End Sub

        ''' <summary>Another contract shares the phase (and takes part in the item); the notice stays among the item's answers.</summary>
        Public Sub AniadirDelegadoControlDelProceso(ByVal DeContrato As Long, ByVal AContrato As Long, ByRef Mensaje As String)
            DarControl(DeContrato, AContrato, Mensaje)
        End Sub

        Private Sub DarControl(ByVal DeContrato As Long, ByVal AContrato As Long, ByVal Aviso As String)
            pCom.BaseDatos.Ejecutar("INSERT INTO ProcesoContrato (IdAgenda, ContratoId) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM ProcesoContrato WHERE IdAgenda = @p0 AND ContratoId = @p1)", AgendaId, AContrato)
            Dim t As New cAgendaTrabajo With {.IdAgenda = AgendaId, .ContratoId = AContrato, .IdContratoQuienIncorpora = DeContrato}
            t.Insert(pCom)
            If cUtilCadena.IsNotNull(Aviso) Then
                pCom.BaseDatos.Ejecutar("INSERT INTO AgendaRespuesta (IdAgenda, IdFase, ContratoId, Fecha, Texto) VALUES (@p0, @p1, @p2, datetime('now','localtime'), @p3)", AgendaId, CatalogFaseId, DeContrato, Aviso)
            End If
            pContratos = Nothing
        End Sub

        ''' <summary>Runs the branch's action; its rows are the result functions.</summary>

        Public Sub EjecutarAccion(ByVal Bifurcacion As cCatalogProcesoRespuesta, ByRef Resultados As cCalculoAccionResultados, ByRef Mensaje As String)
            If cUtilCadena.IsNull(Bifurcacion.Accion) Then Exit Sub
            Resultados = New cCalculoAccionResultados(pCom.BaseDatos, Bifurcacion.Accion, AgendaId)
        End Sub

        ''' <summary>A catalogue process as listed to choose from.</summary>
        <Serializable()> Public Class cProcesoNano
            Public Id As String
            Public Nombre As String
        End Class

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>
        ''' The active processes of the catalogue, by name. Restringido keeps those whose name
        ''' contains Filtro.
        ''' </summary>
        Public Shared Function ListaProcesos(ByVal Com As cComunArea, Optional ByVal Restringido As Boolean = False, Optional ByVal Filtro As String = "") As Collection
            Dim Lista As New Collection
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, Nombre FROM CatalogProceso WHERE Activo = 1 AND (@p0 = 0 OR Nombre LIKE '%' || @p1 || '%') ORDER BY Nombre", If(Restringido, 1, 0), If(Filtro, String.Empty))
            Do Until s.EOF
                Lista.Add(New cProcesoNano With {.Id = CStr(s.Campo("Id")), .Nombre = s.Campo("Nombre") & ""}, CStr(s.Campo("Id")))
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>
        ''' Stores a new process in its catalogue's first phase, held by the phase's role or else by
        ''' its creator; it expires after the catalogue's term (DiasPlazo).
        ''' </summary>
        Public Sub Save(ByVal Com As cComunArea)
            If Id <> 0 Then Exit Sub
            If CatalogFaseId = 0 Then
                Dim Fase As Object = Com.BaseDatos.Escalar("SELECT Id FROM CatalogFase WHERE CatalogProcesoId = @p0 ORDER BY Orden, Id LIMIT 1", CatalogProcesoId)
                If Not Fase Is Nothing AndAlso Not IsDBNull(Fase) Then CatalogFaseId = CLng(Fase)
            End If
            Com.BaseDatos.Ejecutar("INSERT INTO Proceso (IdAgenda, CatalogProcesoId, CatalogFaseId, FechaInicio, FechaFase, FechaCaducidad) SELECT @p0, @p1, @p2, datetime('now','localtime'), datetime('now','localtime'), datetime('now','localtime', '+' || COALESCE(DiasPlazo, 30) || ' days') FROM CatalogProceso WHERE Id = @p1", AgendaId, CatalogProcesoId, CatalogFaseId)
            Id = Com.BaseDatos.UltimoId
            Dim Contratos As List(Of Long) = CatalogFase(True).Tipo_Rol.ContratosRol().Select(Function(C) C.IdContrato).ToList
            If Contratos.Count = 0 Then Contratos.Add(Com.MiContratoId)
            For Each C As Long In Contratos
                Com.BaseDatos.Ejecutar("INSERT INTO ProcesoContrato (IdAgenda, ContratoId) VALUES (@p0, @p1)", AgendaId, C)
            Next
            LoadXAgenda(AgendaId)
        End Sub

    End Class
End Namespace
