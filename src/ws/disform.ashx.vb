''' <summary>
''' The form designer's calls (WFDisForm.aspx, JSDisenoForm.js) over the form catalogue that the
''' forms engine reads (Formulario, FormularioCampo): POST ?m=&lt;method&gt; with a JSON object; the
''' answer is {"d": result}, "" for a change that was made, else the reason it was not. Only in
''' development mode (CONFIG_DESARROLLO).
''' </summary>
Public Class disform
    Implements IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' Table and column names from the designer are put into CREATE TABLE and ALTER TABLE text in
    ''' Guardar, because they cannot be bound as parameters. This pattern lets such a name through
    ''' only if it starts with a letter or underscore and goes on with letters, digits or
    ''' underscores. "Frm_visita" passes; "Frm visita" and "1tabla" do not.
    ''' </summary>
    Private Shared ReadOnly Identificador As New Text.RegularExpressions.Regex("^[A-Za-z_][A-Za-z0-9_]*$")

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' A new handler instance is made for each request. The handler keeps no instance state
            ' anyway: everything below is Shared or local.
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Contexto As HttpContext) Implements IHttpHandler.ProcessRequest
        ' This lifts the serializer's default length limit, so a form with many fields can be read
        ' and written whole.
        Dim Json As New System.Web.Script.Serialization.JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
        ' The session's area comes first so that the Finally can close its database on every exit,
        ' the 403 and 404 ones included.
        Dim Com As cComunArea = cUtilMisc.ContextoDeSesion(Contexto)
        Try
            ' This check runs before the body is read. A caller without a user, or outside
            ' development mode, gets 403 and nothing is parsed.
            If Not Com.ConUsuario OrElse Not Com.DesarrolloActivo Then Contexto.Response.StatusCode = 403 : Exit Sub
            ' Every case except "lista" indexes Datos directly, so the keys it names must be
            ' present in the body.
            Dim Datos As Dictionary(Of String, Object) = Json.Deserialize(Of Dictionary(Of String, Object))(New IO.StreamReader(Contexto.Request.InputStream).ReadToEnd)
            Dim Resultado As Object
            Select Case Contexto.Request.QueryString("m")
                Case "lista"
                    Dim Texto As String = CStr(If(Datos.ContainsKey("texto"), Datos("texto"), String.Empty))
                    ' The empty text gives the pattern '%%', which matches every name. The & ""
                    ' turns a null title into an empty string.
                    Resultado = (From Fila As DataRow In Com.BaseDatos.Tabla("SELECT Nombre, Titulo FROM Formulario WHERE Nombre LIKE '%' || @p0 || '%' OR Titulo LIKE '%' || @p0 || '%' ORDER BY Nombre", Texto).Rows
                                 Select New Dictionary(Of String, Object) From {{"nombre", Fila("Nombre")}, {"titulo", Fila("Titulo") & ""}}).ToList
                Case "cargar"
                    Resultado = Cargar(Com, CStr(Datos("nombre")))
                Case "guardar"
                    ' Guardar reads "campos" as an ArrayList. Copiar, Convertir and ActualizarXml
                    ' build one for that reason.
                    Resultado = Guardar(Com, CType(Datos("formulario"), Dictionary(Of String, Object)))
                Case "copiar"
                    Resultado = Copiar(Com, CStr(Datos("nombre")), CStr(Datos("nuevo")))
                Case "borrar"
                    Resultado = Borrar(Com, CStr(Datos("nombre")))
                Case "xml"
                    ' For a form that does not exist, Cargar answers Nothing and Xml turns it into
                    ' "".
                    Resultado = Xml(Cargar(Com, CStr(Datos("nombre"))))
                Case "actualizarxml"
                    Resultado = ActualizarXml(Com, CStr(Datos("xml")))
                Case "convertir"
                    Resultado = Convertir(Com, CStr(Datos("nombre")), CStr(Datos("modo")))
                Case Else
                    ' An unknown method writes no body. The Finally still closes the database.
                    Contexto.Response.StatusCode = 404 : Exit Sub
            End Select
            Contexto.Response.ContentType = "application/json"
            ' Each answer is wrapped as {"d": ...}. "cargar" for a missing form gives {"d":null}.
            Contexto.Response.Write(Json.Serialize(New Dictionary(Of String, Object) From {{"d", Resultado}}))
        Finally
            Com.BaseDatos.Cerrar()
        End Try
    End Sub

    ''' <summary>The form with its layout and fields, as the designer edits it; Nothing when there is none.</summary>
    Private Shared Function Cargar(ByVal Com As cComunArea, ByVal Nombre As String) As Dictionary(Of String, Object)
        Dim F As New cCatalogFormulario(Com)
        ' Nothing here doubles as the existence test that Copiar and Convertir rely on.
        If Not F.LoadXNombre(Nombre, Nothing, True) Then Return Nothing
        Dim Campos As New List(Of Dictionary(Of String, Object))
        For Each C As cCatalogProcesoCampo In F.CamposFormulario
            ' Tipo is cast to Integer so the JSON carries a number and not the enum's name.
            ' Guardar reads the same keys back.
            Campos.Add(New Dictionary(Of String, Object) From {{"nombre", C.Nombre}, {"titulo", C.Titulo}, {"tipo", CInt(C.Tipo)}, {"tabla", C.Tabla}, {"columna", C.Columna}, {"x", C.X}, {"y", C.Y}, {"ancho", C.Ancho}})
        Next
        Return New Dictionary(Of String, Object) From {{"nombre", F.Nombre}, {"titulo", F.Titulo}, {"disposicion", F.Disposicion}, {"campos", Campos}}
    End Function

    ''' <summary>
    ''' Stores a form (new or not) in place of what it was: its title, layout and fields. The tables
    ''' and columns its fields name are made when missing, so that its records can be stored.
    ''' </summary>
    Private Shared Function Guardar(ByVal Com As cComunArea, ByVal F As Dictionary(Of String, Object)) As String
        ' The name is trimmed and lower-cased before use, so " Prueba.Guardar" and
        ' "prueba.guardar" are stored as the same form.
        Dim Nombre As String = CStr(F("nombre")).Trim.ToLower
        If Nombre = String.Empty Then Return Com.GetWord("¬El formulario necesita un nombre", Nothing)
        Dim Campos As New List(Of Dictionary(Of String, Object))
        ' When "campos" is missing or null, the form is saved with no fields, and the delete below
        ' removes the ones it had.
        If F.ContainsKey("campos") AndAlso F("campos") IsNot Nothing Then Campos.AddRange(CType(F("campos"), ArrayList).Cast(Of Dictionary(Of String, Object)))
        ' Every field is checked before anything is written, so one bad table or column leaves the
        ' catalogue untouched. The message names the field that failed.
        For Each C In Campos
            If Not Identificador.IsMatch(CStr(C("tabla"))) OrElse Not Identificador.IsMatch(CStr(C("columna"))) Then Return Com.GetWord("¬Tabla o columna no válida", Nothing) & ": " & CStr(C("nombre"))
        Next
        Dim Bd As cbasedatos = Com.BaseDatos
        ' The form row, the field rows and any new tables or columns are committed together or all
        ' rolled back.
        Bd.BeginTransaction()
        Try
            ' Any disposicion other than "PA" is stored as "R".
            Bd.Ejecutar("INSERT OR REPLACE INTO Formulario (Nombre, Titulo, Disposicion) VALUES (@p0, @p1, @p2)", Nombre, CStr(F("titulo")), If(CStr(F("disposicion")) = "PA", "PA", "R"))
            ' All of the form's fields are deleted and then inserted again from the list. A field
            ' dropped in the designer disappears, and Orden is renumbered 1, 2, … in list order.
            Bd.Ejecutar("DELETE FROM FormularioCampo WHERE Formulario = @p0", Nombre)
            Dim Orden As Integer = 0
            For Each C In Campos
                Orden += 1
                Dim Tabla As String = CStr(C("tabla")), Columna As String = CStr(C("columna"))
                ' A missing table is created with only an Id column. An existing table is left as
                ' it is.
                Bd.Ejecutar("CREATE TABLE IF NOT EXISTS " & Tabla & " (Id INTEGER PRIMARY KEY AUTOINCREMENT)")
                ' The column is looked up case-insensitively in the table's column list and added
                ' as TEXT only when absent. Existing columns are never changed or dropped.
                If Bd.Tabla("SELECT name FROM pragma_table_info(@p0) WHERE lower(name) = lower(@p1)", Tabla, Columna).Rows.Count = 0 Then Bd.Ejecutar("ALTER TABLE " & Tabla & " ADD COLUMN " & Columna & " TEXT")
                ' Val(… & "") turns a null or non-numeric position into 0 and keeps a leading
                ' number. For example, null gives 0 and "12px" gives 12.
                Bd.Ejecutar("INSERT INTO FormularioCampo (Formulario, Orden, Nombre, Titulo, Tipo, Tabla, Columna, X, Y, Ancho) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                            Nombre, Orden, CStr(C("nombre")), CStr(C("titulo")), CInt(C("tipo")), Tabla, Columna, CInt(Val(C("x") & "")), CInt(Val(C("y") & "")), CInt(Val(C("ancho") & "")))
            Next
            Bd.CommitTransaction()
        Catch ex As Exception
            ' On any failure, everything written since BeginTransaction is undone. The message
            ' goes back as "d" with an ordinary 200 answer.
            Bd.rollbacktransaction()
            Return ex.Message
        End Try
        Return String.Empty
    End Function

    ''' <summary>A copy of a form under a new name (its records stay where the original's are); refused when the name is taken.</summary>
    Private Shared Function Copiar(ByVal Com As cComunArea, ByVal Nombre As String, ByVal Nuevo As String) As String
        Dim F As Dictionary(Of String, Object) = Cargar(Com, Nombre)
        If F Is Nothing Then Return Com.GetWord("¬El formulario no existe", Nothing)
        ' Only the new name is checked here; Guardar also trims and lower-cases it.
        If Cargar(Com, Nuevo) IsNot Nothing Then Return Com.GetWord("¬Ya existe un formulario con ese nombre", Nothing)
        F("nombre") = Nuevo
        ' Cargar gives a List, while Guardar casts to ArrayList. Tabla and Columna are kept, so
        ' the copy stores its records in the same tables.
        F("campos") = New ArrayList(CType(F("campos"), List(Of Dictionary(Of String, Object))))
        Return Guardar(Com, F)
    End Function

    ''' <summary>Deletes a form; refused while a repository, a phase, an item kind, an area type or a post names it.</summary>
    Private Shared Function Borrar(ByVal Com As cComunArea, ByVal Nombre As String) As String
        ' The six counts are added up, so any single reference is enough to refuse the delete.
        Dim EnUso As Long = CLng(Com.BaseDatos.Escalar("SELECT (SELECT count(*) FROM Repositorio WHERE NBFormulario = @p0) + (SELECT count(*) FROM RepositorioElemento WHERE Formulario = @p0) + (SELECT count(*) FROM CatalogFase WHERE Formulario = @p0) + (SELECT count(*) FROM CatalogAgenda WHERE Formulario = @p0) + (SELECT count(*) FROM AreaTipo WHERE Formulario = @p0) + (SELECT count(*) FROM Puesto WHERE PanelDeControl = @p0)", Nombre))
        If EnUso > 0 Then Return Com.GetWord("¬El formulario está en uso y no puede borrarse", Nothing)
        ' The fields go before the form row.
        Com.BaseDatos.Ejecutar("DELETE FROM FormularioCampo WHERE Formulario = @p0", Nombre)
        Com.BaseDatos.Ejecutar("DELETE FROM Formulario WHERE Nombre = @p0", Nombre)
        Return String.Empty
    End Function

    ''' <summary>The form as XML, in the development schema's shape (Formulario with its Campo elements).</summary>
    Private Shared Function Xml(ByVal F As Dictionary(Of String, Object)) As String
        If F Is Nothing Then Return String.Empty
        Dim Formulario As New XElement("Formulario", New XAttribute("Nombre", F("nombre")), New XAttribute("Titulo", F("titulo")), New XAttribute("Disposicion", F("disposicion")))
        For Each C As Dictionary(Of String, Object) In CType(F("campos"), List(Of Dictionary(Of String, Object)))
            ' Each field key becomes an attribute with its first letter raised, so "nombre"
            ' becomes "Nombre" and "ancho" becomes "Ancho". These are the names ActualizarXml
            ' reads.
            Formulario.Add(New XElement("Campo", From P In C Select New XAttribute(Char.ToUpper(P.Key(0)) & P.Key.Substring(1), P.Value)))
        Next
        ' The Formularios wrapper lets one document carry several forms.
        Return New XElement("Formularios", Formulario).ToString
    End Function

    ''' <summary>Stores the forms of an XML text such as Xml gives.</summary>
    Private Shared Function ActualizarXml(ByVal Com As cComunArea, ByVal Texto As String) As String
        Dim Documento As XElement
        Try
            Documento = XElement.Parse(Texto)
        Catch ex As Exception
            ' A text that does not parse answers the parser's message, and nothing is stored.
            Return ex.Message
        End Try
        ' DescendantsAndSelf accepts both a bare Formulario root and a Formularios wrapper.
        For Each Formulario As XElement In Documento.DescendantsAndSelf("Formulario")
            Dim Campos As New ArrayList
            For Each C As XElement In Formulario.Elements("Campo")
                ' A missing numeric attribute gives Val(Nothing) = 0.
                Campos.Add(New Dictionary(Of String, Object) From {{"nombre", CStr(C.@Nombre)}, {"titulo", CStr(C.@Titulo)}, {"tipo", Val(C.@Tipo)}, {"tabla", CStr(C.@Tabla)}, {"columna", CStr(C.@Columna)},
                                                                   {"x", Val(C.@X)}, {"y", Val(C.@Y)}, {"ancho", Val(C.@Ancho)}})
            Next
            Dim Error_ As String = Guardar(Com, New Dictionary(Of String, Object) From {{"nombre", CStr(Formulario.@Nombre)}, {"titulo", CStr(Formulario.@Titulo)}, {"disposicion", CStr(Formulario.@Disposicion)}, {"campos", Campos}})
            ' Each form is saved in its own transaction. On the first failure, the forms before it
            ' stay stored and the ones after it are not tried.
            If Error_ <> String.Empty Then Return Error_
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Changes a form's layout: R2PA to positioned (a field on another's place goes under the others),
    ''' PA2R back to responsive keeping the places, CPA2R to responsive forgetting them.
    ''' </summary>
    Private Shared Function Convertir(ByVal Com As cComunArea, ByVal Nombre As String, ByVal Modo As String) As String
        Dim F As Dictionary(Of String, Object) = Cargar(Com, Nombre)
        If F Is Nothing Then Return Com.GetWord("¬El formulario no existe", Nothing)
        Dim Campos As List(Of Dictionary(Of String, Object)) = CType(F("campos"), List(Of Dictionary(Of String, Object)))
        Select Case Modo
            Case "R2PA"
                F("disposicion") = "PA"
                Dim Ocupados As New HashSet(Of String)
                For i As Integer = 0 To Campos.Count - 1
                    ' A field whose "x,y" is already taken is moved to y = index × 60. For
                    ' example, with fields at (10,0), (10,0) and (10,70), the second moves to
                    ' (10,60) and the third keeps its place.
                    If Not Ocupados.Add(Campos(i)("x") & "," & Campos(i)("y")) Then Campos(i)("y") = i * 60 : Ocupados.Add(Campos(i)("x") & "," & Campos(i)("y"))
                Next
            Case "PA2R"
                ' x, y and ancho are kept, so converting back with R2PA finds the same places.
                F("disposicion") = "R"
            Case "CPA2R"
                F("disposicion") = "R"
                For Each C In Campos
                    C("x") = 0 : C("y") = 0 : C("ancho") = 0
                Next
            Case Else
                Return Com.GetWord("¬Conversión no válida", Nothing)
        End Select
        ' The list is made into an ArrayList again because Guardar reads the fields that way.
        F("campos") = New ArrayList(Campos)
        Return Guardar(Com, F)
    End Function
End Class
