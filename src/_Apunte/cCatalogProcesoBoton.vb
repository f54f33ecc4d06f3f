Namespace _Apunte

    ''' <summary>
    ''' A button of the catalogue (table CatalogBoton): a predefined one (section tab, save, answer,
    ''' ...) or a custom action. Grupo says which bar builds it, Seccion where it is placed.
    ''' </summary>
    <Serializable()> Public Class cCatalogProcesoBoton

        ''' <summary>Groups (the bar that builds a button) and placements.</summary>
        Public Enum eBotonSeccion
            Defecto = 0
            Workflow = 1
            Acciones = 2
            Acciones_Asumir_Delegar = 3
            Participantes = 4
            Respuestas = 5
            Documentos = 6
            Seccion = 101
            Control = 102
            eBotones_Botonera_Bifurcaciones = 103
        End Enum

        ''' <summary>The predefined buttons; custom actions have ids from PRIMER_BOTON_PERSONALIZADO on.</summary>
        Public Enum eBotonPredefinido
            aceptar_form = 1
            grabar_form = 2
            refrescar_form = 3
            eliminar_form = 4
            cancelar_form = 5
            imprimir_form = 6
            Responder = 7
            ResponderAlCreador = 8
            ResponderATodos = 9
            anterior = 10
            siguiente = 11
            Add_Siguiente_Paso = 12
            BifAsumir = 13
            BifDelegar = 14
            Btn_aniadir_delegado = 15
            AniadirParticipante = 16
            NotificarParticipante = 17
            marca_posit = 18
            Add_Document_Res = 19
            openNewWin = 20
            ConsultarFormulario_ = 21
            Seccion_Proceso = 30
            Seccion_Datos = 31
            Seccion_Fases = 32
            Seccion_Participantes = 33
            Seccion_Archivos = 34
            Seccion_Seguimiento = 35
            Seccion_Respuestas = 36
        End Enum

        Public Const PRIMER_BOTON_PERSONALIZADO As Integer = 1000

        Public Id As Long
        Public IdTipo As eBotonPredefinido
        Public Grupo As eBotonSeccion = eBotonSeccion.Control
        Public Seccion As eBotonSeccion = eBotonSeccion.Defecto
        Public Orden As Integer
        Public Titulo As String = String.Empty
        Public Tooltip As String = String.Empty
        Public Msjconfirm As String = String.Empty
        Public MsjconfirmType As cApunteGen.eTiposDeAlert = cApunteGen.eTiposDeAlert.Question
        Public Asincrono As Boolean = False
        ''' <summary>A custom button's action: SQL run with @p0 = the item's id; the rows it returns (TipoFuncion, Valor) are its result functions.</summary>
        Public Accion As String = String.Empty
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public ReadOnly Property EsbotonPredefinido As Boolean
            Get
                Return IdTipo < PRIMER_BOTON_PERSONALIZADO
            End Get
        End Property

        ''' <summary>Whether the user may see the button on the item.</summary>
        Public Function ComprobarAcceso(ByVal Agenda As cAgenda) As Boolean
            Return True
        End Function

        Public Function Obtener_Titulo(ByVal Agenda As cAgenda) As String
            Return Titulo
        End Function

        Public Function Obtener_Tooltip(ByVal Agenda As cAgenda) As String
            Return Tooltip
        End Function

        ''' <summary>Whether the custom action may run; Err tells why not.</summary>
        Public Function ValidarAccion(ByVal Agenda As cAgenda, ByVal Formulario As cCatalogFormulario, ByRef Err As String) As Boolean
            If cUtilCadena.IsNull(Accion) Then Err = pCom.GetWord("¬La acción no está definida", Nothing) : Return False
            Return True
        End Function

        ''' <summary>
        ''' Runs the custom action, then gives the item the state it stored (so the page shows it
        ''' and the next save keeps it); Nothing (with Err) when it fails.
        ''' </summary>
        Public Function EvaluarYEjecutaraccion(ByVal Agenda As cAgenda, ByVal Formulario As cCatalogFormulario, ByRef Err As String) As cCalculo_Botones
            Try
                Dim Calculo As New cCalculo_Botones With {.FuncionesResultadoCalculo = New cCalculoAccionResultados(pCom.BaseDatos, Accion, Agenda.IdAgenda)}
                Agenda.EstadoActividad = CInt(pCom.BaseDatos.Escalar("SELECT COALESCE(EstadoActividad, 0) FROM Agenda WHERE Id = @p0", Agenda.IdAgenda))
                Return Calculo
            Catch ex As Exception
                Err = ex.Message
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>What a custom button's action computed: the result functions to run next.</summary>
    Public Class cCalculo_Botones
        Public FuncionesResultadoCalculo As New cCalculoAccionResultados

    End Class

    ''' <summary>The buttons of a phase or of an agenda kind.</summary>
    <Serializable()> Public Class cCatalogProcesoBotones
        Private pBotones As New List(Of cCatalogProcesoBoton)

        ''' <summary>The buttons whose column Columna (CatalogFaseId or TipoAgenda) is Valor, and those of every item, in order.</summary>
        Public Sub New(ByVal Com As cComunArea, ByVal Columna As String, ByVal Valor As Object)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT * FROM CatalogBoton WHERE " & Columna & " = @p0 OR (CatalogFaseId IS NULL AND TipoAgenda IS NULL) ORDER BY Orden, Id", Valor)
            Do Until s.EOF
                pBotones.Add(New cCatalogProcesoBoton(Com) With {.Id = s.Campo("Id"), .IdTipo = CInt(s.Campo("IdTipo")), .Grupo = CInt(s.Campo("Grupo")),
                             .Seccion = CInt(s.CampoNumSiExiste("Seccion")), .Orden = s.CampoNumSiExiste("Orden"), .Titulo = s.Campo("Titulo") & "",
                             .Tooltip = s.Campo("Tooltip") & "", .Msjconfirm = s.Campo("Msjconfirm") & "", .Asincrono = s.CampoNumSiExiste("Asincrono") <> 0,
                             .Accion = s.Campo("Accion") & ""})
                s.MoveNext()
            Loop
        End Sub

        ''' <summary>The buttons by group (eBotonSeccion.Seccion, Control, ...), each group a SortedList of order → buttons.</summary>
        Public Function Get_SeccionesDeBotones() As SortedList
            Dim Grupos As New SortedList
            For Each B As cCatalogProcesoBoton In pBotones
                If Not Grupos.Contains(B.Grupo) Then Grupos.Add(B.Grupo, New SortedList)
                Dim Orden As SortedList = Grupos(B.Grupo)
                If Not Orden.Contains(B.Orden) Then Orden.Add(B.Orden, New ArrayList)
                CType(Orden(B.Orden), ArrayList).Add(B)
            Next
            Return Grupos
        End Function
    End Class
End Namespace
