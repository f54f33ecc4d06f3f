Namespace _Apunte

    ''' <summary>
    ''' The elements of a tree repository (table RepositorioElemento): each level lists its nodes with
    ''' its query (the parents' record ids as @p0, @p1…; columns Id and Texto) and edits them in its
    ''' form.
    ''' </summary>
    <Serializable()> Public Class cRepositorioElemento
        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
        ''' <summary>0 for the top level.</summary>
        Public NivelDelRepositorio As Integer
        Public Consulta As String = String.Empty
        Public Formulario As String = String.Empty
        Public Edicion As eEdicion = eEdicion.SoloLectura
        ''' <summary>The repository offers a refresh button.</summary>
        Public Refresh As Boolean
        ''' <summary>The elements one level below, keyed by id.</summary>
        Public Hijos As New Collection
        <NonSerialized()> Friend MiCom As cComunArea

        ''' <summary>The element's nodes under the parents' records (Parametros, top first; Nothing at the top level).</summary>
        Public Function CargarNodosDelRepositorio(ByVal Parametros() As String, ByVal ValorPadre As String, ByVal Reservado As Object) As Collection
            Dim Lista As New Collection
            Dim Valores() As Object = If(Parametros Is Nothing, New Object() {}, CType(Parametros, Object()))
            For Each Fila As DataRow In MiCom.BaseDatos.Tabla(Consulta, Valores).Rows
                Dim N As New cRespositorioNodo With {.Id = CStr(Fila("Id")), .Texto = Fila("Texto") & "", .Elemento = Me,
                                                     .IDSNodos_Padres = If(Parametros Is Nothing, String.Empty, String.Join("|", Parametros))}
                N.clave = Id & "_" & If(Parametros Is Nothing, String.Empty, String.Join("_", Parametros) & "_") & N.Id
                Lista.Add(N, N.clave)
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>The top elements of a repository.</summary>
    <Serializable()> Public Class cRepositorioElementos
        Public InnerCollection As New Collection
    End Class

    ''' <summary>A node of a tree repository: a record of its element under its parents' records.</summary>
    <Serializable()> Public Class cRespositorioNodo
        Public clave As String = String.Empty
        ''' <summary>The record's id.</summary>
        Public Id As String = String.Empty
        Public Texto As String = String.Empty
        ''' <summary>The parents' record ids, top first, joined by "|".</summary>
        Public IDSNodos_Padres As String = String.Empty
        Public NodoPadre As cRespositorioNodo
        Public Elemento As cRepositorioElemento

        Public Function Get_NbFormularioEdiccion(ByVal IdsPadres() As String) As String
            Return Elemento.Formulario
        End Function

        Public Function Get_InfoEdicion(ByVal IdsPadres() As String) As cRepositorioInfoEdicion
            Return New cRepositorioInfoEdicion With {.Edicion = Elemento.Edicion, .ConBotonDeGrabar = Elemento.Edicion > eEdicion.SoloLectura, .Refresh = Elemento.Refresh, .Visible = True}
        End Function
    End Class

    ''' <summary>
    ''' The tree of a repository page as the user has it (kept in the session): its nodes, which one
    ''' is selected. The root holds the top nodes.
    ''' </summary>
    <Serializable()> Public Class cMemoriaNodoRepositorio
        Public Clave As String = String.Empty
        Public MiRepositorioNodo As cRespositorioNodo
        Public Padre As cMemoriaNodoRepositorio
        Public Hijos As New Collection
        Private pSeleccionado As Boolean

        Public Sub New(ByVal aPadre As cMemoriaNodoRepositorio, ByVal EsRaiz As Boolean)
            Padre = aPadre
        End Sub

        Private ReadOnly Property Raiz As cMemoriaNodoRepositorio
            Get
                Return If(Padre Is Nothing, Me, Padre.Raiz)
            End Get
        End Property

        ''' <summary>Every node below, depth first.</summary>
        Private Iterator Function Todos() As IEnumerable(Of cMemoriaNodoRepositorio)
            For Each N As cMemoriaNodoRepositorio In Hijos
                Yield N
                For Each M As cMemoriaNodoRepositorio In N.Todos()
                    Yield M
                Next
            Next
        End Function

        ''' <summary>Whether the node is the selected one; selecting it unselects the rest of the tree.</summary>
        Public Property Selected_ As Boolean
            Get
                Return pSeleccionado
            End Get
            Set(ByVal Valor As Boolean)
                If Valor Then
                    For Each N As cMemoriaNodoRepositorio In Raiz.Todos()
                        N.pSeleccionado = False
                    Next
                End If
                pSeleccionado = Valor
            End Set
        End Property

        Public ReadOnly Property SelectedNode As cMemoriaNodoRepositorio
            Get
                Return Todos().FirstOrDefault(Function(N) N.pSeleccionado)
            End Get
        End Property

        ''' <summary>The node a page opens on when none is chosen: the first one.</summary>
        Public Function GetDefaultnode() As cMemoriaNodoRepositorio
            Return Todos().FirstOrDefault()
        End Function

        Public Function BuscarNodo(ByVal aClave As String) As cMemoriaNodoRepositorio
            Return Todos().FirstOrDefault(Function(N) N.Clave = aClave)
        End Function

        ''' <summary>The node of an element with that record id.</summary>
        Public Function BuscarNodo2(ByVal IdElemento As String, ByVal Valor As String) As cMemoriaNodoRepositorio
            Return Todos().FirstOrDefault(Function(N) N.MiRepositorioNodo.Elemento.Id = IdElemento AndAlso N.MiRepositorioNodo.Id = Valor)
        End Function

        ''' <summary>The parents' record ids, top first, joined by "|" (with ConElPropio, the node's own last).</summary>
        Public Function Get_ListaIDsDeLosNodosPadre(ByVal ConElPropio As Boolean) As String
            Dim Ids As New List(Of String)
            Dim N As cMemoriaNodoRepositorio = If(ConElPropio, Me, Padre)
            Do While N IsNot Nothing AndAlso N.MiRepositorioNodo IsNot Nothing
                Ids.Insert(0, N.MiRepositorioNodo.Id)
                N = N.Padre
            Loop
            Return String.Join("|", Ids)
        End Function

        ''' <summary>The way from the top to the node, as breadcrumbs.</summary>
        Public Function NodosParaMigasDePan() As String
            Dim Textos As New List(Of String)
            Dim N As cMemoriaNodoRepositorio = Me
            Do While N IsNot Nothing AndAlso N.MiRepositorioNodo IsNot Nothing
                Textos.Insert(0, HttpUtility.HtmlEncode(N.MiRepositorioNodo.Texto))
                N = N.Padre
            Loop
            Return String.Join(" / ", Textos)
        End Function

        ''' <summary>The node below with that key, made when it is not there yet.</summary>
        Friend Function Hijo(ByVal Nodo As cRespositorioNodo) As cMemoriaNodoRepositorio
            If Not Hijos.Contains(Nodo.clave) Then Hijos.Add(New cMemoriaNodoRepositorio(Me, False) With {.Clave = Nodo.clave}, Nodo.clave)
            Dim M As cMemoriaNodoRepositorio = Hijos(Nodo.clave)
            M.MiRepositorioNodo = Nodo
            Return M
        End Function
    End Class

    ''' <summary>
    ''' Builds a repository's tree as HTML (nested lists) and keeps it in the page's tree memory: a
    ''' click on a node calls RepositorioForm_SeleccionarNodo with its key.
    ''' </summary>
    Public Class cContructorDeArbolParaRepositorio
        Private ReadOnly pHtml As New Text.StringBuilder
        Private ReadOnly pCom As cComunArea

        Public Sub New(ByVal IdRepositorio As String, ByVal NombreSesion As String, ByVal Com As cComunArea)
            pCom = Com
        End Sub

        ''' <summary>Adds an element's nodes (Datos) under Padre (Nothing: the tree's top), and below each node its child elements' nodes.</summary>
        Public Sub ConstruirArbol_(ByVal Elemento As cRepositorioElemento, ByVal Memoria As cMemoriaNodoRepositorio, ByVal Datos As Collection, ByVal Padre As cMemoriaNodoRepositorio,
                                   ByVal Reservado As Integer, ByVal Nivel As Integer, ByVal Reservado2 As Integer, ByVal NivelExpandir As Integer,
                                   ByVal Forzar As Boolean, ByVal ElementoForzado As String, ByVal ValorForzado As String, ByVal Reservado3 As Boolean)
            If Padre Is Nothing Then Padre = Memoria
            ' A level below NivelExpandir starts closed, but the way to the selected node stays open.
            pHtml.Append("<ul class='PWArbolRepositorio'" & If(Nivel > NivelExpandir AndAlso Padre.SelectedNode Is Nothing, " style='display:none'", String.Empty) & ">")
            For Each Nodo As cRespositorioNodo In Datos
                Nodo.NodoPadre = Padre.MiRepositorioNodo
                Dim M As cMemoriaNodoRepositorio = Padre.Hijo(Nodo)
                Dim Abrir As String = If(Elemento.Hijos.Count > 0, "<span class='PWArbolAbrir' onclick=""$(this).siblings('ul').toggle();"">&#9656;</span> ", String.Empty)
                pHtml.Append("<li>" & Abrir & "<a href='#' class='" & If(M.Selected_, "PWArbolSeleccionado", String.Empty) & "' onclick=""RepositorioForm_SeleccionarNodo('" & HttpUtility.JavaScriptStringEncode(M.Clave) & "'); return false;"">" &
                             HttpUtility.HtmlEncode(pCom.GetWord(Nodo.Texto, Nothing)) & "</a>")
                Dim Ids As String = M.Get_ListaIDsDeLosNodosPadre(True)
                For Each Hijo As cRepositorioElemento In Elemento.Hijos
                    ConstruirArbol_(Hijo, Memoria, Hijo.CargarNodosDelRepositorio(Ids.Split("|"c), Nodo.Id, Nothing), M, 0, Nivel + 1, 0, NivelExpandir, Forzar, ElementoForzado, ValorForzado, False)
                Next
                pHtml.Append("</li>")
            Next
            pHtml.Append("</ul>")
        End Sub

        Public Overrides Function ToString() As String
            Return pHtml.ToString
        End Function
    End Class

    Partial Public Class cRepositorio
        Public Nivel2Expand As Integer = 1
        <NonSerialized()> Private pElementos As cRepositorioElementos

        ''' <summary>The repository's top elements, each with the ones below it.</summary>
        Public Function Elementos(ByVal Recargar As Boolean) As cRepositorioElementos
            If pElementos Is Nothing OrElse Recargar Then
                pElementos = New cRepositorioElementos
                Dim Todos As New Dictionary(Of String, cRepositorioElemento)
                For Each Fila As DataRow In MiCom.BaseDatos.Tabla("SELECT * FROM RepositorioElemento WHERE IdRepositorio = @p0 ORDER BY Nivel, Id", Id).Rows
                    Dim E As New cRepositorioElemento With {.Id = CStr(Fila("Id")), .Nombre = Fila("Nombre") & "", .NivelDelRepositorio = CInt(Fila("Nivel")), .Consulta = CStr(Fila("Consulta")),
                                                            .Formulario = Fila("Formulario") & "", .Edicion = CInt(Fila("Edicion")), .Refresh = pInfoEdicion.Refresh, .MiCom = MiCom}
                    Todos(E.Id) = E
                    If IsDBNull(Fila("IdPadre")) Then pElementos.InnerCollection.Add(E, E.Id) Else Todos(CStr(Fila("IdPadre"))).Hijos.Add(E, E.Id)
                Next
            End If
            Return pElementos
        End Function

        ''' <summary>The element with that id at any level; Nothing when none.</summary>
        Public Function EncontrarElemento(ByVal IdElemento As String) As cRepositorioElemento
            Dim Pendientes As New Queue(Of cRepositorioElemento)(Elementos(False).InnerCollection.Cast(Of cRepositorioElemento))
            Do While Pendientes.Count > 0
                Dim E As cRepositorioElemento = Pendientes.Dequeue
                If E.Id = IdElemento Then Return E
                For Each H As cRepositorioElemento In E.Hijos
                    Pendientes.Enqueue(H)
                Next
            Loop
            Return Nothing
        End Function

        Public Function Get_Tooltip() As String
            Return If(cUtilCadena.IsNull(TituloExtendido), Nombre, TituloExtendido)
        End Function
    End Class
End Namespace
