Namespace _Apunte

    ''' <summary>The kinds of agenda item. Several names stand for one kind.</summary>
    Public Enum eCatalogAgenda
        Agenda = 1
        Actividades = 1
        Envio = 2
        Envios = 2
        eAgenda_TipoEnvio = 2
        Reunion = 3
        eAgenda_TipoReunion = 3
        Llamada = 4
        eAgenda_TipoLlamada = 4
        Proceso = 5
        eAgenda_TipoProceso = 5
        Visita = 6
        eAgenda_TipoVisita = 6
        Tarea = 7
        Multiuso = 8
        Persona = 9
        Cuestionario = 10
        ListadeActividades = 11
    End Enum

    ''' <summary>How a participant takes part in an agenda item.</summary>
    Public Enum eModoAgenda
        ModoParticipanteNormal = 0
        ModoParticipanteNotificado = 1
        DESDE_EMISOR_Agenda = 2
    End Enum

    ''' <summary>The agenda catalogue: each kind's name and whether it opens its own form.</summary>
    <Serializable()> Public Class cCatalogAgenda
        Private pTipos As New Dictionary(Of Integer, KeyValuePair(Of String, Boolean))

        Public Sub New(ByVal Com As cComunArea)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Tipo, Nombre, Habilitado FROM CatalogAgenda")
            Do Until s.EOF
                pTipos(CInt(s.Campo("Tipo"))) = New KeyValuePair(Of String, Boolean)(s.Campo("Nombre") & "", s.CampoNumSiExiste("Habilitado") <> 0)
                s.MoveNext()
            Loop
        End Sub

        ''' <summary>Whether items of this kind are created through their form (WFProceso with Id=0).</summary>
        Public Function HabilitadoXtipo(ByVal Tipo As eCatalogAgenda) As Boolean
            Return pTipos.ContainsKey(Tipo) AndAlso pTipos(Tipo).Value
        End Function

        Public Function Nombre(ByVal Tipo As eCatalogAgenda) As String
            Return If(pTipos.ContainsKey(Tipo), pTipos(Tipo).Key, Tipo.ToString)
        End Function
    End Class

    ''' <summary>An agenda item (activity, sending, meeting, call, visit or process).</summary>
    <Serializable()> Partial Public Class cAgenda
        Public IdAgenda As Long = 0
        Public Tipo As eCatalogAgenda = eCatalogAgenda.Agenda
        Public Creador As cEmpleado
        Public Fecha As Date = Date.Now
        Public Minutos As Integer = 0
        Public Asunto As String = String.Empty
        Public Descripcion_ As String = String.Empty
        Public UltimoError As String = String.Empty
        Private pParticipantes As Collection
        Private pProceso As cProceso
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public ReadOnly Property MiCom As cComunArea
            Get
                Return pCom
            End Get
        End Property

        ''' <summary>
        ''' The participants keyed by contract id: cAgendaTrabajo rows once loaded from the
        ''' database, or employees added since. Recargar reads them again.
        ''' </summary>
        Public Function Participantes(ByVal Recargar As Boolean) As Collection
            If pParticipantes Is Nothing Or Recargar Then
                pParticipantes = New Collection
                If IdAgenda > 0 Then
                    For Each t As cAgendaTrabajo In cAgendaTrabajo.ListaXAgenda(pCom, IdAgenda)
                        pParticipantes.Add(t, CStr(t.ContratoId))
                    Next
                End If
            End If
            Return pParticipantes
        End Function

        ''' <summary>Makes this item a process of the catalogue's process type.</summary>
        Public Sub NuevoProceso(ByVal CatalogProcesoId As String)
            Tipo = eCatalogAgenda.Proceso
            pProceso = New cProceso(pCom)
            pProceso.CatalogProcesoId = CLng(CatalogProcesoId)
        End Sub

        Public ReadOnly Property Proceso As cProceso
            Get
                Return pProceso
            End Get
        End Property

        ''' <summary>Stores the item, its new participants and its process in one transaction.</summary>
        Public Function Save(ByRef ErrTxt As String, ByVal SinTransaccion As Boolean, ByVal SinAvisos As Boolean) As Boolean
            Dim Bd As cbasedatos = pCom.BaseDatos
            Try
                If Not SinTransaccion Then Bd.BeginTransaction()
                Dim IdCreador As Long = If(Creador Is Nothing, pCom.MiContratoId, Creador.IDContrato)
                If IdAgenda = 0 Then
                    Bd.Ejecutar("INSERT INTO Agenda (Tipo, Fecha, Minutos, Asunto, Descripcion, IdCreador, FNew, FUltAcc) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, datetime('now','localtime'), strftime('%Y%m%d%H%M','now','localtime'))",
                                CInt(Tipo), Fecha.ToString("yyyy-MM-dd HH:mm:ss"), Minutos, Asunto, Descripcion_, IdCreador)
                    IdAgenda = Bd.UltimoId
                Else
                    Bd.Ejecutar("UPDATE Agenda SET Tipo = @p0, Fecha = @p1, Minutos = @p2, Asunto = @p3, Descripcion = @p4, FUltAcc = strftime('%Y%m%d%H%M','now','localtime') WHERE Id = @p5",
                                CInt(Tipo), Fecha.ToString("yyyy-MM-dd HH:mm:ss"), Minutos, Asunto, Descripcion_, IdAgenda)
                End If
                If Not pParticipantes Is Nothing Then
                    For Each p As Object In pParticipantes
                        Dim Trabajo As cAgendaTrabajo = TryCast(p, cAgendaTrabajo)
                        If Trabajo Is Nothing Then Trabajo = New cAgendaTrabajo With {.ContratoId = DirectCast(p, cEmpleadoBase).IDContrato, .IdContratoQuienIncorpora = pCom.MiContratoId}
                        Trabajo.IdAgenda = IdAgenda
                        Trabajo.Insert(pCom)
                    Next
                End If
                If Not pProceso Is Nothing Then pProceso.AgendaId = IdAgenda : pProceso.Save(pCom)
                If Not SinTransaccion Then Bd.CommitTransaction()
                pParticipantes = Nothing
                Return True
            Catch ex As Exception
                If Not SinTransaccion Then Bd.rollbacktransaction()
                ErrTxt = ex.Message : UltimoError = ex.Message
                Return False
            End Try
        End Function
    End Class

    ''' <summary>One participant's row of an agenda item: mode, read flag and follow-up mark.</summary>
    <Serializable()> Partial Public Class cAgendaTrabajo
        Public Id As Long = 0
        Public IdAgenda As Long
        Public ContratoId As Long
        Public Modo As eModoAgenda = eModoAgenda.ModoParticipanteNormal
        Public Visto As Boolean = False
        Public Marca As Boolean = False
        Public IdContratoQuienIncorpora As Long

        Public Shared Function ListaXAgenda(ByVal Com As cComunArea, ByVal IdAgenda As Long) As List(Of cAgendaTrabajo)
            Dim Lista As New List(Of cAgendaTrabajo)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, IdAgenda, ContratoId, Modo, Visto, Marca, IdContratoQuienIncorpora FROM AgendaTrabajo WHERE IdAgenda = @p0 ORDER BY Id", IdAgenda)
            Do Until s.EOF
                Lista.Add(New cAgendaTrabajo With {.Id = s.Campo("Id"), .IdAgenda = s.Campo("IdAgenda"), .ContratoId = s.Campo("ContratoId"), .Modo = CInt(s.CampoNumSiExiste("Modo")),
                          .Visto = s.CampoNumSiExiste("Visto") <> 0, .Marca = s.CampoNumSiExiste("Marca") <> 0, .IdContratoQuienIncorpora = s.CampoNumSiExiste("IdContratoQuienIncorpora")})
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>Adds this participant to its item, unless they already are one.</summary>
        Public Sub Insert(ByVal Com As cComunArea)
            If Id <> 0 Then Exit Sub
            Com.BaseDatos.Ejecutar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Modo, Visto, Marca, IdContratoQuienIncorpora, CuandoIncorpora) SELECT @p0, @p1, @p2, @p3, @p4, @p5, datetime('now','localtime') WHERE NOT EXISTS (SELECT 1 FROM AgendaTrabajo WHERE IdAgenda = @p0 AND ContratoId = @p1)",
                                   IdAgenda, ContratoId, CInt(Modo), If(Visto, 1, 0), If(Marca, 1, 0), IdContratoQuienIncorpora)
            Id = CLng(Com.BaseDatos.Escalar("SELECT Id FROM AgendaTrabajo WHERE IdAgenda = @p0 AND ContratoId = @p1", IdAgenda, ContratoId))
        End Sub
    End Class
End Namespace
