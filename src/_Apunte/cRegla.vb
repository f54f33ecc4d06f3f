Namespace _Apunte

    ''' <summary>
    ''' A business rule of the catalogue (table REGLA): at its moment of a process's advance through
    ''' the branches it is linked to (REGLA_APLICACION), it walks the conditions of its current
    ''' version over the item's row of its data source, and writes the result it reaches into
    ''' ObjetoResultadoNB (assigned, or added for the incremental kind) and the verdict into
    ''' ObjetoDictamenNB.
    ''' </summary>
    <Serializable()> Partial Public Class cRegla
        ''' <summary>When a rule runs while a process advances.</summary>
        Public Enum eMomentoDeEjecucion
            Antes = 1
            Validar = 2
            Destino = 3
            RolesSiguienteFase = 4
            Despues = 5
        End Enum

        ''' <summary>How the result is written: assigned, or added to the value there.</summary>
        Public Enum eTipoRegla
            asignacionDirecta = 1
            asignacionIncremental = 2
        End Enum

        Public ID As String = String.Empty
        Public Nombre As String = String.Empty
        Public Descripcion As String = String.Empty
        Public Estado As Boolean = True
        Public Orden As Integer
        Public TipoRegla As eTipoRegla = eTipoRegla.asignacionDirecta
        Public MomentoEjecucion As eMomentoDeEjecucion = eMomentoDeEjecucion.Despues
        Public CatalogProcesoID As String = String.Empty
        Public CatalogProcesoNB As String = String.Empty
        Public OrigenDeDatosNB As String = String.Empty
        Public ObjetoResultadoNB As String = String.Empty
        Public ObjetoDictamenNB As String = String.Empty
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Friend ReadOnly Property MiCom As cComunArea
            Get
                Return pCom
            End Get
        End Property

        ''' <summary>Runs, in order, the active rules of a process linked to a branch for a moment, over the item's data.</summary>
        Public Shared Sub EjecutarReglas(ByVal Com As cComunArea, ByVal CatalogProcesoId As Long, ByVal IdBifurcacion As String, ByVal Momento As eMomentoDeEjecucion, ByVal IdAgenda As Long)
            Dim s As New cSelect_(Com.BaseDatos, "SELECT r.* FROM REGLA r JOIN REGLA_APLICACION a ON a.IdRegla = r.ID WHERE a.IdRespuesta = @p0 AND r.Estado = 1 AND r.MomentoEjecucion = @p1 AND r.IdCatalogProceso = @p2 ORDER BY r.Orden, r.ID",
                                  IdBifurcacion, CInt(Momento), CatalogProcesoId)
            Do Until s.EOF
                Dim R As New cRegla(Com) With {.ID = CStr(s.Campo("ID")), .Nombre = s.Campo("Nombre") & "", .Orden = s.CampoNumSiExiste("Orden"), .TipoRegla = CInt(s.CampoNumSiExiste("TipoRegla")),
                                               .OrigenDeDatosNB = s.Campo("OrigenDeDatosNB") & "", .ObjetoResultadoNB = s.Campo("ObjetoResultadoNB") & "", .ObjetoDictamenNB = s.Campo("ObjetoDictamenNB") & ""}
                R.Ejecutar(IdAgenda)
                s.MoveNext()
            Loop
        End Sub

        ''' <summary>
        ''' The version in force now: the one scheduled latest among those already started, else the
        ''' first one never scheduled (a new version runs once it is scheduled).
        ''' </summary>
        Friend Function IdVersionEnVigor() As Object
            Return pCom.BaseDatos.Escalar("SELECT Id FROM REGLA_VERSION WHERE IdRegla = @p0 AND (FIni IS NULL OR FIni <= @p1) AND (FFin IS NULL OR FFin > @p1) ORDER BY FIni IS NULL, FIni DESC, Id LIMIT 1",
                                          ID, pCom.BaseDatos.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        End Function

        ''' <summary>Evaluates the rule's version in force over the item's row and writes what it reaches.</summary>
        Public Sub Ejecutar(ByVal IdAgenda As Long)
            Dim Bd As cbasedatos = pCom.BaseDatos
            Dim IdVersion As Object = IdVersionEnVigor()
            If IdVersion Is Nothing OrElse IsDBNull(IdVersion) Then Exit Sub
            Dim Tabla As String = CStr(Bd.Escalar("SELECT Tabla FROM REGLA_ORIGENDATOS WHERE lower(Nombre) = lower(@p0)", OrigenDeDatosNB))
            Dim Fila As New cSelect_(Bd, "SELECT * FROM " & Tabla & " WHERE Id = @p0", IdAgenda)
            Dim Hoja As cReglaCondicion = cReglaCondicion.Evaluar(pCom, CStr(IdVersion), Nothing, If(Fila.EOF, Nothing, Fila.DataTable.Rows(0)))
            If Hoja Is Nothing Then Exit Sub
            If Fila.EOF Then Bd.Ejecutar("INSERT INTO " & Tabla & " (Id) VALUES (@p0)", IdAgenda)
            If cUtilCadena.IsNotNull(ObjetoResultadoNB) Then
                Dim Valor As Object = Hoja.Resultado
                If TipoRegla = eTipoRegla.asignacionIncremental Then Valor = If(Fila.EOF, 0, Val(Fila.Campo(ObjetoResultadoNB) & "")) + Val(Hoja.Resultado)
                Bd.Ejecutar("UPDATE " & Tabla & " SET " & ObjetoResultadoNB & " = @p0 WHERE Id = @p1", Valor, IdAgenda)
            End If
            If cUtilCadena.IsNotNull(ObjetoDictamenNB) Then Bd.Ejecutar("UPDATE " & Tabla & " SET " & ObjetoDictamenNB & " = @p0 WHERE Id = @p1", Hoja.Dictamen, IdAgenda)
            Bd.Ejecutar("UPDATE REGLA_VERSION SET EnUso = 1 WHERE Id = @p0", IdVersion)
        End Sub
    End Class

    ''' <summary>
    ''' A condition of a rule's version (REGLA_CONDICION): Campo Operador Valor over the data row. A
    ''' condition that holds either leads to its own conditions (Expresion_Siguiente_Condicion) or
    ''' gives the rule's result and verdict. An empty Campo always holds.
    ''' </summary>
    <Serializable()> Public Class cReglaCondicion
        Public Enum eTipoReglaResultado
            No_Hay = 0
            Expresion_Siguiente_Condicion = 1
        End Enum

        Public ID As String = String.Empty
        Public TipoResultado As eTipoReglaResultado = eTipoReglaResultado.No_Hay
        Public Campo As String = String.Empty
        Public Operador As String = "="
        Public Valor As String = String.Empty
        Public Resultado As String = String.Empty
        Public Dictamen As String = String.Empty
        ''' <summary>The conditions tried when this one holds (TipoResultado Expresion_Siguiente_Condicion), keyed by id.</summary>
        Public CondicionesSiguientes As New Collection
        Public MiVersion As cReglaVersion

        ''' <summary>The first condition that holds at a level, descending into its conditions; Nothing when none holds.</summary>
        Public Shared Function Evaluar(ByVal Com As cComunArea, ByVal IdVersion As String, ByVal IdPadre As Object, ByVal Fila As DataRow) As cReglaCondicion
            Dim s As New cSelect_(Com.BaseDatos, "SELECT * FROM REGLA_CONDICION WHERE IdVersion = @p0 AND COALESCE(IdPadre, 0) = COALESCE(CAST(@p1 AS INTEGER), 0) ORDER BY Orden, Id", IdVersion, IdPadre)
            Do Until s.EOF
                Dim C As cReglaCondicion = DesdeFila(s)
                If C.Cumple(Fila) Then
                    If C.TipoResultado = eTipoReglaResultado.Expresion_Siguiente_Condicion Then Return Evaluar(Com, IdVersion, C.ID, Fila)
                    Return C
                End If
                s.MoveNext()
            Loop
            Return Nothing
        End Function

        ''' <summary>The condition in the cursor's current row.</summary>
        Friend Shared Function DesdeFila(ByVal s As cSelect_) As cReglaCondicion
            Return New cReglaCondicion With {.ID = CStr(s.Campo("Id")), .TipoResultado = CInt(s.CampoNumSiExiste("TipoResultado")), .Campo = s.Campo("Campo") & "",
                                             .Operador = s.Campo("Operador") & "", .Valor = s.Campo("Valor") & "", .Resultado = s.Campo("Resultado") & "", .Dictamen = s.Campo("Dictamen") & ""}
        End Function

        ''' <summary>Whether the condition holds on the row: numbers compare as numbers, the rest as text; "vacio" / "novacio" test for a value.</summary>
        Public Function Cumple(ByVal Fila As DataRow) As Boolean
            If cUtilCadena.IsNull(Campo) Then Return True
            Dim Dato As String = If(Fila Is Nothing OrElse IsDBNull(Fila(Campo)), String.Empty, CStr(Fila(Campo)))
            Select Case Operador.Trim.ToLower
                Case "vacio" : Return cUtilCadena.IsNull(Dato)
                Case "novacio" : Return cUtilCadena.IsNotNull(Dato)
                Case "contiene" : Return Dato.IndexOf(Valor, StringComparison.OrdinalIgnoreCase) >= 0
            End Select
            Dim Comparacion As Integer
            If IsNumeric(Dato) AndAlso IsNumeric(Valor) Then Comparacion = Val(Dato).CompareTo(Val(Valor)) Else Comparacion = String.Compare(Dato, Valor, StringComparison.OrdinalIgnoreCase)
            Select Case Operador.Trim
                Case "<>" : Return Comparacion <> 0
                Case ">" : Return Comparacion > 0
                Case "<" : Return Comparacion < 0
                Case ">=" : Return Comparacion >= 0
                Case "<=" : Return Comparacion <= 0
                Case Else : Return Comparacion = 0
            End Select
        End Function
    End Class
End Namespace
