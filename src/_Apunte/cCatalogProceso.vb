Namespace _Apunte.ComunApunte
    ''' <summary>How a phase's people are chosen: fixed, or picked by the user who advances into it.</summary>
    Public Enum eTipoRol
        Ninguno = 0
        deContratoFijo = 1
        deSeleccionEnFaseGenerica_Por_Usuario_TipoEmpleadoEmpresa = 2
        deSeleccionEnFaseGenerica_por_Tipo_y_Por_Numero_de_contrato = 3
        deSeleccionEnFaseGenerica_Por_Consultor_Tipo = 4
    End Enum
End Namespace

Namespace _Apunte

    ''' <summary>A process of the catalogue: its phases (CatalogFase) and branches (CatalogBifurcacion).</summary>
    <Serializable()> Public Class cCatalogProceso
        Public Id As Long
        Public Nombre As String = String.Empty
        Public Niveles As Integer = 0
        <NonSerialized()> Friend pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea, ByVal aId As Long)
            pCom = Com
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Id, Nombre, (SELECT COUNT(*) FROM CatalogFase f WHERE f.CatalogProcesoId = p.Id) AS Niveles FROM CatalogProceso p WHERE Id = @p0", aId)
            If s.EOF Then Throw New cCIBException(Com, Com.GetWord("¬No existe el proceso", Nothing) & " " & aId, "cCatalogProceso.New")
            Id = aId : Nombre = s.Campo("Nombre") & "" : Niveles = s.CampoNumSiExiste("Niveles")
        End Sub

        Public ReadOnly Property MiCom As cComunArea
            Get
                Return pCom
            End Get
        End Property

        ''' <summary>The first phase (lowest order).</summary>
        Public ReadOnly Property FaseInicial As cCatalogProcesoFase
            Get
                Return Fase(CLng(pCom.BaseDatos.Escalar("SELECT Id FROM CatalogFase WHERE CatalogProcesoId = @p0 ORDER BY Orden, Id LIMIT 1", Id)))
            End Get
        End Property

        Public Function Fase(ByVal IdFase As Long) As cCatalogProcesoFase
            Return New cCatalogProcesoFase(Me, IdFase)
        End Function

        ''' <summary>Every form the process shows (phase, branch and consult forms), keyed by name, none loaded yet.</summary>
        Public Function Formularios() As Collection
            Dim Lista As New Collection
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT Formulario FROM CatalogFase WHERE CatalogProcesoId = @p0 UNION SELECT b.Formulario FROM CatalogBifurcacion b JOIN CatalogFase f ON f.Id = b.CatalogFaseId WHERE f.CatalogProcesoId = @p0 UNION SELECT c.Formulario FROM CatalogFormularioConsulta c JOIN CatalogFase f ON f.Id = c.CatalogFaseId WHERE f.CatalogProcesoId = @p0", Id)
            Do Until s.EOF
                Dim Nombre As String = s.Campo("Formulario") & ""
                If cUtilCadena.IsNotNull(Nombre) AndAlso Not Lista.Contains(Nombre) Then Lista.Add(New cCatalogFormulario_Proceso(pCom, Nombre), Nombre)
                s.MoveNext()
            Loop
            Return Lista
        End Function
    End Class

    ''' <summary>A phase of a catalogue process: its form, branches, buttons and people.</summary>
    <Serializable()> Public Class cCatalogProcesoFase
        Public Enum eCuandoValidarAvanceFase
            AlGuardarFormularioPrincipal = 0
            AlGuardarFormularioPrincipalYPreviamenteALaCarga_ = 1
        End Enum

        Public ID As Long
        Public Texto As String = String.Empty
        Public Orden As Integer
        Public NombreFormulario As String = String.Empty
        Public FormularioXParaLaFaseEnSoloLectura As Boolean = False
        Public EsFormularioDinamico As Boolean = False
        Public DatosComparacion As Object = Nothing
        Public AvanceDeFaseObligatorio_ As Boolean = False
        Public ValidarAlGuardar_ As Boolean = False
        Public CuandoValidarAvanceFase As eCuandoValidarAvanceFase = eCuandoValidarAvanceFase.AlGuardarFormularioPrincipal
        Public EsFinal As Boolean = False
        ''' <summary>How a final phase ends: 1 success.</summary>
        Public CatalogTipoFinal As Integer = 0
        ''' <summary>How much of the process is done on reaching this phase.</summary>
        Public Porcentaje As Integer = 0
        ''' <summary>Days the phase may last (0: no deadline).</summary>
        Public DiasPlazo As Integer = 0
        Public Tipo_Rol As cCatalogRol
        Private pCatalogProceso As cCatalogProceso
        Private pFormulario As cCatalogFormulario_Proceso
        Private pBifurcaciones As Collection

        Public Sub New(ByVal CatalogProceso As cCatalogProceso, ByVal IdFase As Long)
            pCatalogProceso = CatalogProceso
            Dim s As New cSelect_(CatalogProceso.pCom.BaseDatos, "SELECT * FROM CatalogFase WHERE Id = @p0", IdFase)
            If s.EOF Then Throw New cCIBException(CatalogProceso.pCom, CatalogProceso.pCom.GetWord("¬No existe la fase", Nothing) & " " & IdFase, "cCatalogProcesoFase.New")
            ID = IdFase
            Texto = s.Campo("Nombre") & ""
            Orden = s.CampoNumSiExiste("Orden")
            NombreFormulario = s.Campo("Formulario") & ""
            FormularioXParaLaFaseEnSoloLectura = s.CampoNumSiExiste("SoloLectura") <> 0
            AvanceDeFaseObligatorio_ = s.CampoNumSiExiste("AvanceObligatorio") <> 0
            EsFinal = s.CampoNumSiExiste("EsFinal") <> 0
            CatalogTipoFinal = s.CampoNumSiExiste("TipoFinal")
            Porcentaje = s.CampoNumSiExiste("Porcentaje")
            DiasPlazo = s.CampoNumSiExiste("DiasPlazo")
            Tipo_Rol = cCatalogRol.GetApropiateRolObject(CatalogProceso.pCom, s.CampoNumSiExiste("IdRol"), Nothing)
        End Sub

        Public ReadOnly Property CatalogProceso As cCatalogProceso
            Get
                Return pCatalogProceso
            End Get
        End Property

        ''' <summary>The phase's form; Nothing when it has none.</summary>
        Public ReadOnly Property Formulario As cCatalogFormulario_Proceso
            Get
                If pFormulario Is Nothing AndAlso cUtilCadena.IsNotNull(NombreFormulario) Then pFormulario = New cCatalogFormulario_Proceso(pCatalogProceso.pCom, NombreFormulario)
                Return pFormulario
            End Get
        End Property

        ''' <summary>The branches out of the phase, keyed by id.</summary>
        Public ReadOnly Property Bifurcaciones As Collection
            Get
                If pBifurcaciones Is Nothing Then
                    pBifurcaciones = New Collection
                    Dim s As New cSelect_(pCatalogProceso.pCom.BaseDatos, "SELECT Id FROM CatalogBifurcacion WHERE CatalogFaseId = @p0 ORDER BY Orden, Id", ID)
                    Do Until s.EOF
                        Dim B As New cCatalogProcesoRespuesta(pCatalogProceso)
                        B.Load(CStr(s.Campo("Id")))
                        pBifurcaciones.Add(B, B.Id)
                        s.MoveNext()
                    Loop
                End If
                Return pBifurcaciones
            End Get
        End Property

        ''' <summary>The branches that are shown on the branch bar, keyed by id.</summary>
        Public ReadOnly Property Bifurcaciones_Visibles As Collection
            Get
                Dim Lista As New Collection
                For Each B As cCatalogProcesoRespuesta In Bifurcaciones
                    If B.Visible Then Lista.Add(B, B.Id)
                Next
                Return Lista
            End Get
        End Property

        ''' <summary>The phase's buttons.</summary>
        Public ReadOnly Property ProcesoBotones As cCatalogProcesoBotones
            Get
                Return New cCatalogProcesoBotones(pCatalogProceso.pCom, "CatalogFaseId", ID)
            End Get
        End Property

        ''' <summary>The forms the phase lets the user consult read-only, keyed by name (empty when none).</summary>
        Public ReadOnly Property FormulariosEnModoConsulta_ As Collection
            Get
                Return cCatalogFormulario_Proceso.Consulta(pCatalogProceso.pCom, "CatalogFaseId", ID)
            End Get
        End Property

        Public ReadOnly Property InfoFormulariosEnModoConsulta_ As ArrayList
            Get
                Return cInfoFormularioDinamico.Lista(FormulariosEnModoConsulta_)
            End Get
        End Property

        ''' <summary>The contracts that hold the phase's role, keyed by contract id.</summary>
        Public Function GetRolesDeLaFase() As Collection
            Dim Lista As New Collection
            For Each Contrato As cContratoRolInfo In Tipo_Rol.ContratosRol()
                If Not Lista.Contains(CStr(Contrato.IdContrato)) Then Lista.Add(Contrato.IdContrato, CStr(Contrato.IdContrato))
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>A branch out of a phase: the user's answer that advances the process to another phase.</summary>
    <Serializable()> Public Class cCatalogProcesoRespuesta
        Public Enum eModoTransaccion
            Ninguno = 0
            CerrarTransaccionEnResultados = 1
            CerrarTransaccionDespuesDeAccion = 2
            AbrirTransaccionAntesDeAccion = 3
        End Enum

        Public Id As String = String.Empty
        Public Texto As String = String.Empty
        Public Visible As Boolean = True
        Public MsjAyuda As String = String.Empty
        Public Msjconfirm As String = String.Empty
        Public MsjOK As String = String.Empty
        Public ConfirmarAvanceFase As Boolean = False
        Public OmitirValidacion As Boolean = False
        Public ComentarioObligatorio As Boolean = False
        Public DescRespuesta As String = String.Empty
        Public SalirEnAvanceFase As Boolean = False
        Public Modotransaccion As eModoTransaccion = eModoTransaccion.Ninguno
        Public IdFaseOrigen As Long
        Public IdFaseDestino As Long
        Public NombreFormulario As String = String.Empty
        Public FormularioSoloLectura As Boolean = False
        ''' <summary>The branch's action: SQL run with @p0 = the item's id; the rows it returns (TipoFuncion, Valor) are its result functions.</summary>
        Public Accion As String = String.Empty
        ''' <summary>The branch's validation: the column of the item's record that must hold a value, and the message when it does not.</summary>
        Public ValidarCampo As String = String.Empty
        Public ValidarMensaje As String = String.Empty
        Private pCatalogProceso As cCatalogProceso
        Private pFaseDestino As cCatalogProcesoFase

        Public Sub New(ByVal CatalogProceso As cCatalogProceso)

            pCatalogProceso = CatalogProceso
        End Sub

        Public Function Load(ByVal aId As String) As Boolean
            Dim s As New cSelect_(pCatalogProceso.pCom.BaseDatos, "SELECT * FROM CatalogBifurcacion WHERE Id = @p0", aId)
            If s.EOF Then Return False
            Id = CStr(s.Campo("Id"))
            Texto = s.Campo("Texto") & ""
            Visible = s.CampoNumSiExiste("Visible") <> 0
            MsjAyuda = s.Campo("MsjAyuda") & ""
            Msjconfirm = s.Campo("Msjconfirm") & ""
            MsjOK = s.Campo("MsjOK") & ""
            ConfirmarAvanceFase = s.CampoNumSiExiste("ConfirmarAvanceFase") <> 0
            OmitirValidacion = s.CampoNumSiExiste("OmitirValidacion") <> 0
            ComentarioObligatorio = s.CampoNumSiExiste("ComentarioObligatorio") <> 0
            DescRespuesta = s.Campo("DescRespuesta") & ""
            SalirEnAvanceFase = s.CampoNumSiExiste("SalirEnAvanceFase") <> 0
            Modotransaccion = CInt(s.CampoNumSiExiste("ModoTransaccion"))
            IdFaseOrigen = s.CampoNumSiExiste("CatalogFaseId")
            IdFaseDestino = s.CampoNumSiExiste("CatalogFaseDestinoId")
            NombreFormulario = s.Campo("Formulario") & ""
            FormularioSoloLectura = s.CampoNumSiExiste("FormularioSoloLectura") <> 0
            Accion = s.Campo("Accion") & ""
            ValidarCampo = s.Campo("ValidarCampo") & ""
            ValidarMensaje = s.Campo("ValidarMensaje") & ""
            Return True
        End Function

        ''' <summary>The branch's own form; Nothing when it has none.</summary>
        Public ReadOnly Property Formulario As cCatalogFormulario_Proceso
            Get
                If cUtilCadena.IsNull(NombreFormulario) Then Return Nothing
                Return New cCatalogFormulario_Proceso(pCatalogProceso.pCom, NombreFormulario)
            End Get
        End Property

        Public ReadOnly Property InfoFormulario As cInfoFormularioDinamico
            Get
                If Formulario Is Nothing Then Return Nothing
                Return New cInfoFormularioDinamico With {.Formulario = Formulario, .DynaFormSoloLectura = FormularioSoloLectura}
            End Get
        End Property

        ''' <summary>The forms the branch lets the user consult read-only, keyed by name (empty when none).</summary>
        Public Function FormulariosEnModoConsulta_(ByVal Reservado As String) As Collection
            Return cCatalogFormulario_Proceso.Consulta(pCatalogProceso.pCom, "IdBifurcacion", Id)
        End Function

        Public ReadOnly Property InfoFormulariosEnModoConsulta_ As ArrayList
            Get
                Return cInfoFormularioDinamico.Lista(FormulariosEnModoConsulta_(String.Empty))
            End Get
        End Property

        ''' <summary>The phase the branch leads to.</summary>
        Public Function CatalogFaseDestino(ByVal Recargar As Boolean) As cCatalogProcesoFase
            If pFaseDestino Is Nothing OrElse Recargar Then pFaseDestino = pCatalogProceso.Fase(IdFaseDestino)
            Return pFaseDestino
        End Function

        ''' <summary>
        ''' Checks the answer against the form's record as stored (the rules that ran before may have
        ''' written it): "" when ValidarCampo holds a value, else ValidarMensaje.
        ''' </summary>
        Public Function ValidarRespuesta(ByVal Formulario As cCatalogFormulario) As String
            If cUtilCadena.IsNull(ValidarCampo) OrElse Formulario Is Nothing OrElse Formulario.CamposFormulario.Count = 0 Then Return String.Empty
            Dim Tabla As String = CType(Formulario.CamposFormulario(1), cCatalogProcesoCampo).Tabla
            Dim Valor As Object = pCatalogProceso.pCom.BaseDatos.Escalar("SELECT " & ValidarCampo & " FROM " & Tabla & " WHERE Id = @p0", Formulario.IdRegistroDatos)
            Return If(Valor Is Nothing OrElse IsDBNull(Valor) OrElse cUtilCadena.IsNull(Valor), ValidarMensaje, String.Empty)
        End Function

        ''' <summary>The item the branch is being taken for (set when the process starts running it).</summary>
        Friend IdAgendaEnCurso As Long

        ''' <summary>The branch's documents (CatalogBifurcacionDocumento) not signed yet for the item in course, keyed by name (none when empty).</summary>
        Public Function DocumentosParafirmar() As Collection
            Dim Lista As New Collection
            Dim s As New cSelect_(pCatalogProceso.pCom.BaseDatos, "SELECT d.Nombre FROM CatalogBifurcacionDocumento d WHERE d.IdBifurcacion = @p0 AND NOT EXISTS (SELECT 1 FROM AgendaFirma f WHERE f.IdAgenda = @p1 AND f.IdBifurcacion = d.IdBifurcacion AND f.Documento = d.Nombre AND f.Firmado = 1) ORDER BY d.Nombre", Id, IdAgendaEnCurso)
            Do Until s.EOF
                Lista.Add(New cDocumentoFirma With {.IdAgenda = IdAgendaEnCurso, .IdBifurcacion = Id, .Nombre = CStr(s.Campo("Nombre"))}, CStr(s.Campo("Nombre")))
                s.MoveNext()
            Loop
            Return Lista
        End Function
    End Class

    ''' <summary>A form shown besides a phase's own: its form and whether it opens read-only.</summary>
    <Serializable()> Public Class cInfoFormularioDinamico
        Public Formulario As cCatalogFormulario_Proceso
        Public DynaFormSoloLectura As Boolean

        Public ReadOnly Property DynaFormNombreForm As String
            Get
                Return If(Formulario Is Nothing, String.Empty, Formulario.Nombre)
            End Get
        End Property

        Public Shared Function Lista(ByVal Formularios As Collection) As ArrayList
            Dim L As New ArrayList
            For Each F As cCatalogFormulario_Proceso In Formularios
                L.Add(New cInfoFormularioDinamico With {.Formulario = F, .DynaFormSoloLectura = True})
            Next
            Return L
        End Function
    End Class

    ''' <summary>A form of a process: its data is the item's record (the row whose Id is the agenda id).</summary>
    <Serializable()> Public Class cCatalogFormulario_Proceso
        Inherits cCatalogFormulario

        ''' <summary>A form known by its header (name and title).</summary>
        Public Sub New(ByVal Com As cComunArea, ByVal aNombre As String)
            MyBase.New(Com)
            Nombre = aNombre
            Titulo = Com.BaseDatos.Escalar("SELECT Titulo FROM Formulario WHERE Nombre = @p0", aNombre) & ""
            EstadoDecarga = eEstadoDeCargaDelFormulario.CabeceraCargada
        End Sub

        ''' <summary>Reads the item's record; an item with no record yet gets empty values and keeps its id for the first save.</summary>
        Public Sub CargarDatosDelformularioXDatosProceso(ByVal IdAgenda As String)
            Dim Existe As Boolean = False
            For Each Campo As cCatalogProcesoCampo In CamposFormulario
                If CLng(pCom.BaseDatos.Escalar("SELECT COUNT(*) FROM " & Campo.Tabla & " WHERE Id = @p0", IdAgenda)) > 0 Then Existe = True : Exit For
            Next
            CargarDatosDelformularioXId(If(Existe, IdAgenda, String.Empty), False, False, False)
            IdRegistroDatos = IdAgenda
        End Sub

        ''' <summary>The consult forms of CatalogFormularioConsulta whose column Columna is Valor, keyed by name.</summary>
        Friend Shared Function Consulta(ByVal Com As cComunArea, ByVal Columna As String, ByVal Valor As Object) As Collection
            Dim Lista As New Collection
            Dim s As New cSelect_(Com.BaseDatos, "SELECT Formulario FROM CatalogFormularioConsulta WHERE " & Columna & " = @p0 ORDER BY Id", Valor)
            Do Until s.EOF
                Dim Nombre As String = s.Campo("Formulario") & ""
                If Not Lista.Contains(Nombre) Then Lista.Add(New cCatalogFormulario_Proceso(Com, Nombre), Nombre)
                s.MoveNext()
            Loop
            Return Lista
        End Function
    End Class

    ''' <summary>A role of the catalogue (CatalogRol): who gets a phase. Its contracts are in CatalogRolContrato.</summary>
    <Serializable()> Public Class cCatalogRol
        Public Tipo As ComunApunte.eTipoRol = ComunApunte.eTipoRol.Ninguno
        Public Id As Long
        Public Nombre As String = String.Empty
        <NonSerialized()> Protected pCom As cComunArea

        ''' <summary>The role object of a role id (selectable roles get their own kind); a role that does not exist is none.</summary>
        Public Shared Function GetApropiateRolObject(ByVal Com As cComunArea, ByVal IdRol As Object, ByVal Proceso As cProceso) As cCatalogRol
            Dim Tipo As Object = Com.BaseDatos.Escalar("SELECT Tipo FROM CatalogRol WHERE Id = @p0", IdRol)
            Dim eTipo As ComunApunte.eTipoRol = If(Tipo Is Nothing OrElse IsDBNull(Tipo), ComunApunte.eTipoRol.Ninguno, CType(CInt(Tipo), ComunApunte.eTipoRol))
            Dim R As cCatalogRol
            Select Case eTipo
                Case ComunApunte.eTipoRol.deSeleccionEnFaseGenerica_Por_Usuario_TipoEmpleadoEmpresa, ComunApunte.eTipoRol.deSeleccionEnFaseGenerica_por_Tipo_y_Por_Numero_de_contrato, ComunApunte.eTipoRol.deSeleccionEnFaseGenerica_Por_Consultor_Tipo
                    R = New cCatalogRolSeleccionable
                Case Else
                    R = New cCatalogRol
            End Select
            R.pCom = Com
            R.LoadXId(IdRol)
            Return R
        End Function

        Public Function LoadXId(ByVal IdRol As Object) As Boolean
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT Id, Nombre, Tipo FROM CatalogRol WHERE Id = @p0", IdRol)
            If s.EOF Then Return False
            Id = CLng(s.Campo("Id")) : Nombre = s.Campo("Nombre") & "" : Tipo = CInt(s.CampoNumSiExiste("Tipo"))
            Return True
        End Function

        ''' <summary>The contracts that hold the role.</summary>
        Public Overridable Function ContratosRol() As List(Of cContratoRolInfo)
            Dim Lista As New List(Of cContratoRolInfo)
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT ContratoId FROM CatalogRolContrato WHERE IdRol = @p0 ORDER BY ContratoId", Id)
            Do Until s.EOF
                Lista.Add(New cContratoRolInfo With {.IdContrato = CLng(s.Campo("ContratoId"))})
                s.MoveNext()
            Loop
            Return Lista
        End Function
    End Class

    ''' <summary>A role whose holder the advancing user picks (employee selector) among the role's contracts.</summary>
    <Serializable()> Public Class cCatalogRolSeleccionable
        Inherits cCatalogRol
        Private pElegidos As New List(Of Long)

        ''' <summary>The kind of employee offered (the role's id).</summary>
        Public ReadOnly Property Id_Tipo As Long
            Get
                Return Id
            End Get
        End Property

        Public ReadOnly Property HayRol As Boolean
            Get
                Return pElegidos.Count > 0
            End Get
        End Property

        Public Sub AddContrato(ByVal Contrato As Long, ByVal Reservado As Integer, ByVal Reservado2 As Object)
            If Not pElegidos.Contains(Contrato) Then pElegidos.Add(Contrato)
        End Sub

        ''' <summary>Who was picked; before that, who may be picked.</summary>
        Public Overrides Function ContratosRol() As List(Of cContratoRolInfo)
            If pElegidos.Count = 0 Then Return MyBase.ContratosRol()
            Return pElegidos.Select(Function(C) New cContratoRolInfo With {.IdContrato = C}).ToList
        End Function
    End Class
End Namespace

Namespace _Apunte
    ''' <summary>A document an item must have signed to advance through a branch.</summary>
    <Serializable()> Public Class cDocumentoFirma
        Public IdAgenda As Long
        Public IdBifurcacion As String = String.Empty
        Public Nombre As String = String.Empty
    End Class
End Namespace
