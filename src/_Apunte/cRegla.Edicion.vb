Namespace _Apunte

    ''' <summary>What the rule editor and the rules list read and write of a rule: its versions, conditions and the branches it is linked to.</summary>
    Partial Public Class cRegla
        ''' <summary>
        ''' Cache for TodasLasVersiones; LoadXId, Save, BorrarVersion and ReordenarVersiones set it
        ''' to Nothing so the next read queries REGLA_VERSION again.
        ''' </summary>
        Private pVersiones As Collection
        ''' <summary>
        ''' Cache for GetAplicaciones, including any Seleccionado flags the editor has changed but
        ''' not saved yet; Desligar and LoadXId drop it.
        ''' </summary>
        Private pAplicaciones As Collection
        ''' <summary>
        ''' The CatalogProcesoID that pAplicaciones was built for. GetAplicaciones compares it with
        ''' the current value, so switching the rule to another process rebuilds the branch list for
        ''' the new process.
        ''' </summary>
        Private pAplicacionesProceso As String

        ''' <summary>Loads the rule; False when there is none with that id.</summary>
        Public Function LoadXId(ByVal IdRegla As String) As Boolean
            ' The LEFT JOIN lets a rule with no process, or a missing one, still load; the joined
            ' name comes back as the Proceso column and fills CatalogProcesoNB.
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT r.*, p.Nombre AS Proceso FROM REGLA r LEFT JOIN CatalogProceso p ON p.Id = r.IdCatalogProceso WHERE r.ID = @p0", IdRegla)
            If s.EOF Then Return False
            ID = CStr(s.Campo("ID")) : Nombre = s.Campo("Nombre") & "" : Descripcion = s.Campo("Descripcion") & ""
            ' Estado is stored as a number, and any non-zero value reads as active.
            Estado = s.CampoNumSiExiste("Estado") <> 0 : Orden = s.CampoNumSiExiste("Orden")
            TipoRegla = CInt(s.CampoNumSiExiste("TipoRegla")) : MomentoEjecucion = CInt(s.CampoNumSiExiste("MomentoEjecucion"))
            CatalogProcesoID = s.Campo("IdCatalogProceso") & "" : CatalogProcesoNB = s.Campo("Proceso") & ""
            OrigenDeDatosNB = s.Campo("OrigenDeDatosNB") & "" : ObjetoResultadoNB = s.Campo("ObjetoResultadoNB") & "" : ObjetoDictamenNB = s.Campo("ObjetoDictamenNB") & ""
            ' Drops the caches from any earlier load, so versions and branches are read for the
            ' newly loaded ID.
            pVersiones = Nothing : pAplicaciones = Nothing
            Return True
        End Function

        ''' <summary>The data source (REGLA_ORIGENDATOS) that OrigenDeDatosNB names; Nothing when none.</summary>
        Public ReadOnly Property OrigenDeDatos As cReglaOrigenDatos
            Get
                ' Not cached: each read runs LoadXNombre again, so OrigenDeDatosTitulo and
                ' OrigenDeDatosTipo each query on their own.
                Return cReglaOrigenDatos.LoadXNombre(pCom, OrigenDeDatosNB)
            End Get
        End Property

        Public ReadOnly Property OrigenDeDatosTitulo As String
            Get
                ' A blank OrigenDeDatosNB or an unknown source gives an empty title, not an error.
                Dim Origen As cReglaOrigenDatos = OrigenDeDatos
                Return If(Origen Is Nothing, String.Empty, Origen.Titulo)
            End Get
        End Property

        Public ReadOnly Property OrigenDeDatosTipo As String
            Get
                Dim Origen As cReglaOrigenDatos = OrigenDeDatos
                If Origen Is Nothing Then Return String.Empty
                ' Every Tipo value other than Unico is shown as the multiple label.
                Return pCom.GetWord(If(Origen.Tipo = cReglaOrigenDatos.eTipo.Unico, "¬Único", "¬Múltiple"), Nothing)
            End Get
        End Property

        ''' <summary>Whether a process has run one of its versions.</summary>
        Public ReadOnly Property EnUso As Boolean
            Get
                ' Loads the versions if they are not cached yet and stops at the first one in use.
                ' A rule with no versions is not in use, so Delete will go ahead for it.
                For Each V As cReglaVersion In TodasLasVersiones
                    If V.EnUso Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>The rule's versions in creation order, keyed by id.</summary>
        Public ReadOnly Property TodasLasVersiones As Collection
            Get
                If pVersiones Is Nothing Then
                    pVersiones = New Collection
                    ' Ordered by Id, so the version with the highest id ends up last in the
                    ' collection, and VersionActual relies on that position.
                    Dim s As New cSelect_(pCom.BaseDatos, "SELECT * FROM REGLA_VERSION WHERE IdRegla = @p0 ORDER BY Id", ID)
                    Do Until s.EOF
                        Dim V As New cReglaVersion(pCom) With {.Id = CStr(s.Campo("Id")), .MiRegla = Me, .NombreVersion = s.Campo("Nombre") & "", .EnUso = s.CampoNumSiExiste("EnUso") <> 0,
                                                              .FechaCreacionVersion = New cCIBFecha(s.Campo("FCreacion")), .FechaIniVersion = New cCIBFecha(s.Campo("FIni")), .FechaFinVersion = New cCIBFecha(s.Campo("FFin"))}
                        ' Keyed by the id as a string, so VersionActual can look a version up with
                        ' CStr of IdVersionEnVigor.
                        pVersiones.Add(V, V.Id)
                        s.MoveNext()
                    Loop
                End If
                Return pVersiones
            End Get
        End Property

        ''' <summary>The version a process runs now (IdVersionEnVigor), else the newest one.</summary>
        Public ReadOnly Property VersionActual As cReglaVersion
            Get
                ' With no versions the result is Nothing, and callers must handle it.
                If TodasLasVersiones.Count = 0 Then Return Nothing
                Dim IdVersion As Object = IdVersionEnVigor()
                ' Nothing, DBNull, or an id that is not among this rule's versions all fall
                ' through to the last version. Example: versions 4, 7, 9 with 7 in force give 7;
                ' with no value they give 9.
                If IdVersion IsNot Nothing AndAlso Not IsDBNull(IdVersion) AndAlso TodasLasVersiones.Contains(CStr(IdVersion)) Then Return TodasLasVersiones(CStr(IdVersion))
                ' Collection indexes start at 1, so index Count is the last item, the one with the
                ' highest id.
                Return TodasLasVersiones(TodasLasVersiones.Count)
            End Get
        End Property

        ''' <summary>Reads the versions again.</summary>
        Public Sub ReordenarVersiones(ByVal Reservado As Boolean)
            ' Reservado is not read; this only clears the cache, and the next TodasLasVersiones
            ' re-reads the versions in id order.
            pVersiones = Nothing
        End Sub

        ''' <summary>The branches of the rule's process, keyed by id; Seleccionado those the rule is linked to.</summary>
        Public Function GetAplicaciones(ByVal Forzar As Boolean) As Collection
            ' Forzar rebuilds the list from the database and drops any unsaved Seleccionado
            ' changes made in the editor.
            If pAplicaciones Is Nothing OrElse Forzar OrElse pAplicacionesProceso <> CatalogProcesoID Then
                pAplicaciones = New Collection
                pAplicacionesProceso = CatalogProcesoID
                ' @p1 is the rule's own ID, and EXISTS gives 0 or 1 for each branch; a rule not
                ' saved yet has an empty ID, so no branch shows as linked. The order follows phase
                ' order, then branch order.
                Dim s As New cSelect_(pCom.BaseDatos, "SELECT b.Id, f.Nombre AS Fase, b.Texto, EXISTS (SELECT 1 FROM REGLA_APLICACION a WHERE a.IdRegla = @p1 AND a.IdRespuesta = b.Id) AS Ligada FROM CatalogBifurcacion b JOIN CatalogFase f ON f.Id = b.CatalogFaseId WHERE f.CatalogProcesoId = @p0 ORDER BY f.Orden, f.Id, b.Orden, b.Id", CatalogProcesoID, ID)
                Do Until s.EOF
                    Dim A As New cReglaAplicacion With {.IdElemento = CStr(s.Campo("Id")), .FaseOrigenNB = s.Campo("Fase") & "", .ElementoNb = s.Campo("Texto") & "", .Seleccionado = s.CampoNumSiExiste("Ligada") <> 0}
                    pAplicaciones.Add(A, A.IdElemento)
                    s.MoveNext()
                Loop
            End If
            Return pAplicaciones
        End Function

        ''' <summary>Stores the rule, its branches and the version being edited with its conditions; a new rule gets its first version.</summary>
        Public Function Save(ByVal Reservado As Boolean, ByRef MsgError As String, ByVal Version As cReglaVersion) As Boolean
            ' Each check stops at the first missing field and writes nothing.
            If cUtilCadena.IsNull(Nombre) Then MsgError = pCom.GetWord("¬El nombre de la regla es obligatorio", Nothing) : Return False
            If cUtilCadena.IsNull(CatalogProcesoID) Then MsgError = pCom.GetWord("¬Seleccione un workflow", Nothing) : Return False
            If cUtilCadena.IsNull(OrigenDeDatosNB) Then MsgError = pCom.GetWord("¬Seleccione un origen de datos", Nothing) : Return False
            Dim Bd As cbasedatos = pCom.BaseDatos
            ' Trimmed: the host writes the text box's indentation into its text.
            Dim Valores() As Object = {Nombre, Descripcion.Trim, If(Estado, 1, 0), Orden, CInt(TipoRegla), CInt(MomentoEjecucion), CatalogProcesoID, OrigenDeDatosNB, ObjetoResultadoNB, ObjetoDictamenNB, ID}
            ' One transaction covers the rule row, its branch links and the version, so a failure
            ' in any of them undoes all of them.
            Bd.BeginTransaction()
            Try
                If cUtilCadena.IsNull(ID) Then
                    Bd.Ejecutar("INSERT INTO REGLA (Nombre, Descripcion, Estado, Orden, TipoRegla, MomentoEjecucion, IdCatalogProceso, OrigenDeDatosNB, ObjetoResultadoNB, ObjetoDictamenNB) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", Valores)
                    ' UltimoId is read straight after the INSERT, before any other statement, so
                    ' it is the new rule's id.
                    ID = CStr(Bd.UltimoId)
                    ' For a new rule, whatever version was passed in is replaced by a fresh first
                    ' version with no Id. Its Save therefore inserts it, and because it is not in
                    ' use it is editable.
                    Version = New cReglaVersion(pCom) With {.MiRegla = Me, .NombreVersion = "Version.1", .FechaCreacionVersion = New cCIBFecha(Bd.Now)}
                Else
                    Bd.Ejecutar("UPDATE REGLA SET Nombre = @p0, Descripcion = @p1, Estado = @p2, Orden = @p3, TipoRegla = @p4, MomentoEjecucion = @p5, IdCatalogProceso = @p6, OrigenDeDatosNB = @p7, ObjetoResultadoNB = @p8, ObjetoDictamenNB = @p9 WHERE ID = @p10", Valores)
                End If
                ' The links are replaced as a whole: every row for this rule is deleted, then only
                ' the branches marked Seleccionado in the cached list are inserted again.
                Bd.Ejecutar("DELETE FROM REGLA_APLICACION WHERE IdRegla = @p0", ID)
                For Each A As cReglaAplicacion In GetAplicaciones(False)
                    If A.Seleccionado Then Bd.Ejecutar("INSERT INTO REGLA_APLICACION (IdRegla, IdRespuesta) VALUES (@p0, @p1)", ID, A.IdElemento)
                Next
                ' A version save that fails throws, so the Catch rolls back the rule too. A
                ' version that is not editable is skipped without notice, and its condition edits
                ' are not stored.
                If Version IsNot Nothing AndAlso Version.Editable AndAlso Not Version.Save(MsgError) Then Throw New cCIBException(pCom, MsgError, "cRegla.Save")
                Bd.CommitTransaction()
            Catch ex As Exception
                Bd.rollbacktransaction()
                MsgError = ex.Message
                Return False
            End Try
            ' Reset after the commit so the first version of a new rule shows up on the next read.
            pVersiones = Nothing
            Return True
        End Function

        ''' <summary>Deletes the rule with its versions, conditions and links; refused while in use.</summary>
        Public Function Delete(ByRef MsgError As String) As Boolean
            ' EnUso is the only guard. The deletes below run without a transaction, children
            ' first: conditions, versions, links, then the rule.
            If EnUso Then MsgError = pCom.GetWord("¬La regla está en uso y no puede borrarse", Nothing) : Return False
            Dim Bd As cbasedatos = pCom.BaseDatos
            ' Conditions hold only a version id, so they are reached through a subquery on this
            ' rule's versions.
            Bd.Ejecutar("DELETE FROM REGLA_CONDICION WHERE IdVersion IN (SELECT Id FROM REGLA_VERSION WHERE IdRegla = @p0)", ID)
            Bd.Ejecutar("DELETE FROM REGLA_VERSION WHERE IdRegla = @p0", ID)
            Bd.Ejecutar("DELETE FROM REGLA_APLICACION WHERE IdRegla = @p0", ID)
            Bd.Ejecutar("DELETE FROM REGLA WHERE ID = @p0", ID)
            Return True
        End Function

        ''' <summary>Unlinks the rule from a branch.</summary>
        Public Function Desligar(ByVal IdRespuesta As String, ByRef MsgError As String) As Boolean
            ' Always returns True; clearing the cache makes the next GetAplicaciones read the
            ' remaining links.
            pCom.BaseDatos.Ejecutar("DELETE FROM REGLA_APLICACION WHERE IdRegla = @p0 AND IdRespuesta = @p1", ID, IdRespuesta)
            pAplicaciones = Nothing
            Return True
        End Function

        ''' <summary>Gives the rule a new place in the order the rules run in.</summary>
        Public Function Renumerar(ByVal NuevoOrden As Integer, ByRef MsgError As String) As Boolean
            ' Only this rule's Orden changes, and other rules are not shifted. Rules that share an
            ' Orden fall back to ID order in CargarReglas.
            pCom.BaseDatos.Ejecutar("UPDATE REGLA SET Orden = @p0 WHERE ID = @p1", NuevoOrden, ID)
            Orden = NuevoOrden
            Return True
        End Function

        ''' <summary>Deletes a version with its conditions; refused while in use, not editable, or the only one.</summary>
        Public Function BorrarVersion(ByVal Version As cReglaVersion, ByRef Msg As String) As Boolean
            If Version.EnUso OrElse Not Version.Editable Then Msg = "¬La versión está en uso" : Return False
            ' Keeps at least one version, so VersionActual always has one to fall back on.
            If TodasLasVersiones.Count <= 1 Then Msg = "¬La regla necesita al menos una versión" : Return False
            ' The conditions are deleted first because they point at the version row.
            pCom.BaseDatos.Ejecutar("DELETE FROM REGLA_CONDICION WHERE IdVersion = @p0", Version.Id)
            pCom.BaseDatos.Ejecutar("DELETE FROM REGLA_VERSION WHERE Id = @p0", Version.Id)
            pVersiones = Nothing
            Return True
        End Function

        ''' <summary>Schedules a version: processes run it from Desde (system time) on.</summary>
        Public Function ActivarVersion(ByVal Version As cReglaVersion, ByVal Desde As cCIBFecha, ByRef Msg As String) As Boolean
            If Version.EnUso OrElse Not Version.Editable Then Msg = "¬La versión está en uso" : Return False
            ' Only FIni changes; FFin is untouched. The in-memory version is updated as well, so
            ' NombreVersionCompleto shows the new date without a reload.
            pCom.BaseDatos.Ejecutar("UPDATE REGLA_VERSION SET FIni = @p0 WHERE Id = @p1", Desde.ToSql, Version.Id)
            Version.FechaIniVersion = Desde
            Return True
        End Function

        ''' <summary>The moment the rule runs at, as the editor names it.</summary>
        Public Function strMomentoEjecucionRegla() As String
            ' Case Else covers Despues and also any value that has no case of its own.
            Select Case MomentoEjecucion
                Case eMomentoDeEjecucion.Antes : Return "¬1. Antes de Avanzar de fase"
                Case eMomentoDeEjecucion.Validar : Return "¬2. Después de validar avance de fase"
                Case eMomentoDeEjecucion.Destino : Return "¬3. Después de calcular fase destino"
                Case eMomentoDeEjecucion.RolesSiguienteFase : Return "¬4. Despues de definir roles siguiente fase"
                Case Else : Return "¬5. Despues de avanzar de fase"
            End Select
        End Function
    End Class

    ''' <summary>A version of a rule (REGLA_VERSION) with its condition tree; conditions not stored yet carry temporary ids.</summary>
    <Serializable()> Public Class cReglaVersion
        ''' <summary>
        ''' Empty until stored; Save uses that to choose INSERT over UPDATE.
        ''' </summary>
        Public Id As String = String.Empty
        Public MiRegla As cRegla
        Public NombreVersion As String = String.Empty
        Public EnUso As Boolean
        Public FechaCreacionVersion As New cCIBFecha
        Public FechaIniVersion As New cCIBFecha
        Public FechaFinVersion As New cCIBFecha
        <NonSerialized()> Private pCom As cComunArea
        ''' <summary>
        ''' The condition tree being edited in memory. Nothing means it has not been loaded, and
        ''' Save then leaves the stored conditions as they are.
        ''' </summary>
        Private pCondiciones As Collection
        ''' <summary>
        ''' Counts up for each condition added or copied on this instance, so the temporary ids N1,
        ''' N2 and so on never repeat within it.
        ''' </summary>
        Private pUltimoTemporal As Integer

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public ReadOnly Property NombreVersionCompleto As String
            Get
                ' Example: "Version.1" with a start date reads as "Version.1 (date)" in the user's
                ' date-time format; without a start date it is the bare name.
                Return NombreVersion & If(FechaIniVersion.IsNothing, String.Empty, " (" & FechaIniVersion.ToString(pCom.FormatoFechaHora) & ")")
            End Get
        End Property

        ''' <summary>A version a process has run stays as it is (unless versions are off: the only one is always edited).</summary>
        Public ReadOnly Property Editable As Boolean
            Get
                ' When the versioning setting is off, every version is editable even while in use.
                Return Not EnUso OrElse Not pCom.Habilitado("CONFIG_PROCESO_MOTOR_DE_REGLAS_VERSIONADO")
            End Get
        End Property

        ''' <summary>Stores the version and, in place of the stored ones, its conditions.</summary>
        Public Function Save(ByRef MsgError As String) As Boolean
            Dim Bd As cbasedatos = pCom.BaseDatos
            ' A new version is inserted with EnUso 0. An existing one only has its name updated
            ' here; its dates are changed elsewhere, as in ActivarVersion.
            If cUtilCadena.IsNull(Id) Then
                Bd.Ejecutar("INSERT INTO REGLA_VERSION (IdRegla, Nombre, EnUso, FCreacion, FIni, FFin) VALUES (@p0, @p1, 0, @p2, @p3, @p4)", MiRegla.ID, NombreVersion, FechaCreacionVersion.ToSql, FechaIniVersion.ToSql, FechaFinVersion.ToSql)
                Id = CStr(Bd.UltimoId)
            Else
                Bd.Ejecutar("UPDATE REGLA_VERSION SET Nombre = @p0 WHERE Id = @p1", NombreVersion, Id)
            End If
            If pCondiciones Is Nothing Then Return True
            ' Delete-and-reinsert gives every stored condition a new id and turns the temporary
            ' ids into real ones. Clearing pCondiciones afterwards makes the next GetCondiciones
            ' read those ids back.
            Bd.Ejecutar("DELETE FROM REGLA_CONDICION WHERE IdVersion = @p0", Id)
            GuardarCondiciones(pCondiciones, Nothing)
            pCondiciones = Nothing
            Return True
        End Function

        Private Sub GuardarCondiciones(ByVal Lista As Collection, ByVal IdPadre As Object)
            ' Orden restarts at 1 in each sibling list, so the position in the Collection becomes
            ' the stored order.
            Dim Orden As Integer = 0
            For Each C As cReglaCondicion In Lista
                Orden += 1
                pCom.BaseDatos.Ejecutar("INSERT INTO REGLA_CONDICION (IdVersion, IdPadre, Orden, TipoResultado, Campo, Operador, Valor, Resultado, Dictamen) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                                        Id, IdPadre, Orden, CInt(C.TipoResultado), C.Campo, C.Operador, C.Valor, C.Resultado, C.Dictamen)
                ' UltimoId is read right after the parent's INSERT and before any child is
                ' written, so it is the parent's new id; the tree is written depth-first.
                GuardarCondiciones(C.CondicionesSiguientes, pCom.BaseDatos.UltimoId)
            Next
        End Sub

        ''' <summary>The top conditions, each with its own (CondicionesSiguientes), in order.</summary>
        Public Function GetCondiciones(ByVal Forzar As Boolean) As Collection
            ' Forzar discards any unsaved edits to the tree.
            If pCondiciones Is Nothing OrElse Forzar Then pCondiciones = LeerCondiciones(Nothing)
            Return pCondiciones
        End Function

        Private Function LeerCondiciones(ByVal IdPadre As Object) As Collection
            Dim Lista As New Collection
            ' COALESCE turns both a NULL IdPadre and a Nothing parameter into 0, so the call with
            ' Nothing picks the top-level rows. The CAST lets a parent id passed as a string
            ' compare as a number.
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT * FROM REGLA_CONDICION WHERE IdVersion = @p0 AND COALESCE(IdPadre, 0) = COALESCE(CAST(@p1 AS INTEGER), 0) ORDER BY Orden, Id", Id, IdPadre)
            Do Until s.EOF
                Dim C As cReglaCondicion = cReglaCondicion.DesdeFila(s)
                C.MiVersion = Me
                ' Recurses with one query per condition to build its children.
                C.CondicionesSiguientes = LeerCondiciones(C.ID)
                Lista.Add(C, C.ID)
                s.MoveNext()
            Loop
            Return Lista
        End Function

        ''' <summary>How deep the condition tree goes.</summary>
        Public ReadOnly Property Condiciones_NumNiveles As Integer
            Get
                Return Niveles(GetCondiciones(False))
            End Get
        End Property

        ''' <summary>
        ''' An empty list gives 0 and a leaf counts as 1. Example: A holding B holding C gives 3.
        ''' </summary>
        Private Function Niveles(ByVal Lista As Collection) As Integer
            Dim Maximo As Integer = 0
            For Each C As cReglaCondicion In Lista
                Maximo = Math.Max(Maximo, 1 + Niveles(C.CondicionesSiguientes))
            Next
            Return Maximo
        End Function

        ''' <summary>The condition with that id and the list that holds it; Nothing when none.</summary>
        Private Function Buscar(ByVal IdCondicion As String, ByVal Lista As Collection, ByRef Contenedor As Collection, ByRef Padre As cReglaCondicion) As cReglaCondicion
            ' Depth-first search. Contenedor is set to the list that directly holds the match, so
            ' it can be removed or reordered there.
            For Each C As cReglaCondicion In Lista
                If C.ID = IdCondicion Then Contenedor = Lista : Return C
                Dim Hallada As cReglaCondicion = Buscar(IdCondicion, C.CondicionesSiguientes, Contenedor, Padre)
                If Hallada IsNot Nothing Then
                    ' Only the innermost frame above the match finds Padre still Nothing, so Padre
                    ' is the direct parent. Example: A holding B holding C, searching C, sets
                    ' Padre to B. A match at the top level leaves Padre Nothing.
                    If Padre Is Nothing Then Padre = C
                    Return Hallada
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Adds a condition at the end of the top level (Padre Nothing) or under Padre, whose result gives way to its conditions.</summary>
        Public Function AniadirCondicionSiguiente(ByVal Padre As cReglaCondicion, ByRef Msg As String) As cReglaCondicion
            If Not Editable Then Msg = "¬La versión está en uso" : Return Nothing
            ' The temporary id only has to be unique within this tree until Save replaces it.
            pUltimoTemporal += 1
            Dim Nueva As New cReglaCondicion With {.ID = "N" & pUltimoTemporal, .MiVersion = Me}
            If Padre Is Nothing Then
                GetCondiciones(False).Add(Nueva, Nueva.ID)
            Else
                ' The parent's own result and verdict are cleared, because its outcome now comes
                ' from its children.
                Padre.TipoResultado = cReglaCondicion.eTipoReglaResultado.Expresion_Siguiente_Condicion
                Padre.Resultado = String.Empty : Padre.Dictamen = String.Empty
                Padre.CondicionesSiguientes.Add(Nueva, Nueva.ID)
            End If
            Return Nueva
        End Function

        Public Function AniadirCondicionSiguienteXId(ByVal IdCondicion As String, ByRef Msg As String) As cReglaCondicion
            Dim Padre As cReglaCondicion = Buscar(IdCondicion, GetCondiciones(False), Nothing, Nothing)
            ' An unknown id gives Nothing with a message and changes nothing.
            If Padre Is Nothing Then Msg = "¬La condición no existe" : Return Nothing
            Return AniadirCondicionSiguiente(Padre, Msg)
        End Function

        ''' <summary>Deletes a condition that holds no others; a parent left without any gives a result again.</summary>
        Public Function BorrarCondicion(ByVal IdCondicion As String, ByVal Reservado As Boolean, ByRef Msg As String) As Boolean
            Dim Lista As Collection = Nothing, Padre As cReglaCondicion = Nothing
            Dim C As cReglaCondicion = Buscar(IdCondicion, GetCondiciones(False), Lista, Padre)
            ' Only leaves can be deleted; an unknown id gets the same refusal. The change stays in
            ' memory until Save.
            If C Is Nothing OrElse C.CondicionesSiguientes.Count > 0 Then Msg = "¬Sólo se puede borrar una condición sin condiciones" : Return False
            ' Removing by key works because every list is keyed by the condition's ID.
            Lista.Remove(IdCondicion)
            ' A parent with no children left goes back to No_Hay; its result and verdict were
            ' already cleared when its first child was added.
            If Padre IsNot Nothing AndAlso Padre.CondicionesSiguientes.Count = 0 Then Padre.TipoResultado = cReglaCondicion.eTipoReglaResultado.No_Hay
            Return True
        End Function

        ''' <summary>Moves a condition one place up (-1) or down (+1) among its siblings.</summary>
        Public Function ReordenarCondicion(ByVal IdCondicion As String, ByVal Incremento As Integer, ByRef Msg As String) As Boolean
            Dim Lista As Collection = Nothing
            Dim C As cReglaCondicion = Buscar(IdCondicion, GetCondiciones(False), Lista, Nothing)
            If C Is Nothing Then Msg = "¬La condición no existe" : Return False
            ' A Collection cannot insert at a position under a key, so the items are copied into a
            ' List, moved there, and the Collection is rebuilt. Example: moving C up (-1) in [A,
            ' B, C] gives [A, C, B].
            Dim Orden As New List(Of cReglaCondicion)
            For Each X As cReglaCondicion In Lista
                Orden.Add(X)
            Next
            Dim Pos As Integer = Orden.IndexOf(C)
            ' A move past either end does nothing but still returns True.
            If Pos + Incremento < 0 OrElse Pos + Incremento >= Orden.Count Then Return True
            Orden.RemoveAt(Pos)
            Orden.Insert(Pos + Incremento, C)
            ' Lista is the same Collection the parent or pCondiciones holds, so clearing and
            ' refilling it reorders the tree in place.
            Lista.Clear()
            For Each X As cReglaCondicion In Orden
                Lista.Add(X, X.ID)
            Next
            Return True
        End Function

        ''' <summary>Takes a copy of another version's conditions (none when Origen is Nothing) and stores them.</summary>
        Public Sub Copiarcondiciones(ByVal Origen As cReglaVersion)
            ' Replaces the in-memory tree. With Origen Nothing the empty collection makes Save
            ' delete this version's stored conditions.
            pCondiciones = New Collection
            If Origen IsNot Nothing Then Copiar(Origen.GetCondiciones(False), pCondiciones)
            Save(String.Empty)
        End Sub

        Private Sub Copiar(ByVal Desde As Collection, ByVal Hacia As Collection)
            For Each C As cReglaCondicion In Desde
                pUltimoTemporal += 1
                ' Each copy gets a fresh temporary id and belongs to this version, so Save inserts
                ' it as a new row.
                Dim Copia As New cReglaCondicion With {.ID = "N" & pUltimoTemporal, .MiVersion = Me, .TipoResultado = C.TipoResultado, .Campo = C.Campo, .Operador = C.Operador, .Valor = C.Valor, .Resultado = C.Resultado, .Dictamen = C.Dictamen}
                Copiar(C.CondicionesSiguientes, Copia.CondicionesSiguientes)
                Hacia.Add(Copia, Copia.ID)
            Next
        End Sub
    End Class

    ''' <summary>A branch a rule may be linked to.</summary>
    <Serializable()> Public Class cReglaAplicacion
        Public IdElemento As String = String.Empty
        Public FaseOrigenNB As String = String.Empty
        Public ElementoNb As String = String.Empty
        ''' <summary>
        ''' Set from the database by GetAplicaciones and changed by the editor; cRegla.Save stores a
        ''' link for each branch where it is True.
        ''' </summary>
        Public Seleccionado As Boolean
    End Class

    ''' <summary>A column of a data source.</summary>
    <Serializable()> Public Class cReglaDato
        Public Nombre As String = String.Empty
        Public Titulo As String = String.Empty
    End Class

    ''' <summary>A data source rules read and write (REGLA_ORIGENDATOS): a table with one row (Unico) or several (Multiple) per item.</summary>
    <Serializable()> Public Class cReglaOrigenDatos
        Public Enum eTipo
            Unico = 0
            Multiple = 1
        End Enum

        Public Nombre As String = String.Empty
        Public Titulo As String = String.Empty
        Public Tipo As eTipo = eTipo.Unico
        Public Listadatos As New List(Of cReglaDato)

        ''' <summary>The source and its table's columns (but the row id); Nothing when there is none of that name.</summary>
        Public Shared Function LoadXNombre(ByVal Com As cComunArea, ByVal Nombre As String) As cReglaOrigenDatos
            If cUtilCadena.IsNull(Nombre) Then Return Nothing
            ' The name match ignores case. If several rows match, the first one the cursor returns
            ' is used.
            Dim s As New cSelect_(Com.BaseDatos, "SELECT * FROM REGLA_ORIGENDATOS WHERE lower(Nombre) = lower(@p0)", Nombre)
            If s.EOF Then Return Nothing
            Dim O As New cReglaOrigenDatos With {.Nombre = CStr(s.Campo("Nombre")), .Titulo = s.Campo("Titulo") & "", .Tipo = CInt(s.CampoNumSiExiste("Tipo"))}
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT name FROM pragma_table_info(@p0) WHERE name <> 'Id' ORDER BY cid", CStr(s.Campo("Tabla"))).Rows
                O.Listadatos.Add(New cReglaDato With {.Nombre = CStr(Fila("name")), .Titulo = CStr(Fila("name"))})
            Next
            Return O
        End Function
    End Class

    ''' <summary>An entry of a drop-down list.</summary>
    Public Class cUtilListItem
        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
    End Class

    ''' <summary>
    ''' Adds nothing to cUtilListItem; it only gives data-source lists a type of their own.
    ''' </summary>
    Public Class cUtilListItemOrigeneDeDatos
        Inherits cUtilListItem
    End Class

    ''' <summary>What the rule editor may choose: the processes, and each process's data sources.</summary>
    Public Class cReglaOrigenesDeDatosAutorizados
        Public Shared Function CargarLista_TiposProcesoParaReglas(ByVal Com As cComunArea, ByVal SoloActivos As Boolean) As List(Of cUtilListItem)
            Dim Lista As New List(Of cUtilListItem)
            ' When SoloActivos is False, @p0 = 0 holds for every row, so inactive processes are
            ' listed too.
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT Id, Nombre FROM CatalogProceso WHERE Activo = 1 OR @p0 = 0 ORDER BY Nombre", If(SoloActivos, 1, 0)).Rows
                Lista.Add(New cUtilListItem With {.Id = CStr(Fila("Id")), .Nombre = CStr(Fila("Nombre"))})
            Next
            Return Lista
        End Function

        Public Shared Function CargarLista_OrigenesDeDatos(ByVal Com As cComunArea, ByVal IdProceso As String) As List(Of cUtilListItemOrigeneDeDatos)
            Dim Lista As New List(Of cUtilListItemOrigeneDeDatos)
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT Nombre, Titulo FROM REGLA_ORIGENDATOS WHERE IdCatalogProceso = @p0 ORDER BY Titulo", IdProceso).Rows
                ' The Id is lower-cased and trimmed; LoadXNombre matches names without regard to
                ' case.
                Lista.Add(New cUtilListItemOrigeneDeDatos With {.Id = CStr(Fila("Nombre")).ToLower.Trim, .Nombre = Fila("Titulo") & ""})
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>The rules of the catalogue, for the rules list.</summary>
    Public Class cReglasMotor
        ''' <summary>A rule under the process, phase and branch it is linked to (none: IDRespuesta empty).</summary>
        Public Class cReglaParaAgrupacion
            Public IDProceso As String = String.Empty
            Public IDFase As String = String.Empty
            Public IDRespuesta As String = String.Empty
            Public FaseNB As String = String.Empty
            Public BifurcacionNB As String = String.Empty
            ''' <summary>
            ''' A rule with no links still appears once, with IDFase, IDRespuesta and the names
            ''' empty, because the null columns read as "".
            ''' </summary>
            Public IdRegla As String = String.Empty
        End Class

        ''' <summary>Every rule, keyed by id, in order.</summary>
        Public Shared Function CargarReglas(ByVal Com As cComunArea) As Collection
            Dim Lista As New Collection
            ' Runs one LoadXId query per rule. Rules with equal Orden come out in ID order.
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT ID FROM REGLA ORDER BY Orden, ID").Rows
                Dim R As New cRegla(Com)
                ' A rule that fails to load is left out of the list.
                If R.LoadXId(CStr(Fila("ID"))) Then Lista.Add(R, R.ID)
            Next
            Return Lista
        End Function

        ''' <summary>The rules by process, then phase and branch (each link a row), in order.</summary>
        Public Shared Function CargarAgrupacionReglas(ByVal Com As cComunArea, ByVal Reglas As Collection) As ArrayList
            Dim Lista As New ArrayList
            ' The LEFT JOINs give one row per link, plus one row for each rule with no links. In
            ' SQLite, NULLs sort first in ascending order, so within a process the unlinked rules
            ' come before the phases.
            For Each Fila As DataRow In Com.BaseDatos.Tabla("SELECT r.ID, r.IdCatalogProceso, f.Id AS IdFase, a.IdRespuesta, f.Nombre AS Fase, b.Texto FROM REGLA r LEFT JOIN REGLA_APLICACION a ON a.IdRegla = r.ID LEFT JOIN CatalogBifurcacion b ON b.Id = a.IdRespuesta LEFT JOIN CatalogFase f ON f.Id = b.CatalogFaseId ORDER BY r.IdCatalogProceso, f.Orden, f.Id, b.Orden, a.IdRespuesta, r.Orden, r.ID").Rows
                Lista.Add(New cReglaParaAgrupacion With {.IdRegla = CStr(Fila("ID")), .IDProceso = Fila("IdCatalogProceso") & "", .IDFase = Fila("IdFase") & "", .IDRespuesta = Fila("IdRespuesta") & "",
                                                         .FaseNB = Fila("Fase") & "", .BifurcacionNB = Fila("Texto") & ""})
            Next
            Return Lista
        End Function
    End Class
End Namespace
