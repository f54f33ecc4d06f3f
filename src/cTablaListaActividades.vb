''' <summary>
''' The activity list's table. It runs its query on the database, keeps the sort column and the
''' page, and draws the rows: check boxes, type, follow-up mark and read icons (their scripts drive
''' the page's ButtonMarca / ButtonVisto), header links that sort, a subject link that selects the
''' row; or the plain table for printing and Excel. Kept in the session between requests: the page
''' and the delegates are those of the request that draws it.
''' </summary>
<Serializable()> Public Class cTablaListaActividades
    Private Const PREFIJO_CHECK As String = "CHKSELECTEDROW_"
    Private Const PREFIJO_SELECCION As String = "SELROW_"
    Private Const SELECT_POR_DEFECTO As String = " SELECT ID, FECHA, HORA, ASUNTO, TIPO, NBPROYECTO, NBCLIENTE, CREADOR, NBCREADOR, APELLCREADOR, FACT, MODO, MARCA, VISTO, NBACTIVIDAD FROM Vw_Tarea_Trabajo_Corta"

    Private Enum eTipoColumna
        Texto
        Fecha
        Traducido
        Creador
        Asunto
        IconoTipo
        IconoMarca
        IconoVisto
    End Enum

    ''' <summary>A column: the query's column (also the id of its header link), its title and how it is drawn.</summary>
    <Serializable()> Private Class cColumna
        Public Id As String
        Public Titulo As String
        Public Tipo As eTipoColumna
    End Class

    Public Id As String = String.Empty
    ''' <summary>Empty takes the view's usual columns.</summary>
    Public SqlSelect As String = String.Empty
    ''' <summary>The condition, with its WHERE.</summary>
    Public SqlWhere As String = String.Empty
    ''' <summary>Conditions added to SqlWhere, each as " AND (...)".</summary>
    Public SqlAdicionalcond As String = String.Empty
    Public SqlGroup As String = String.Empty
    Public SqlFromGroup As String = String.Empty
    Public SqlVariables As String = String.Empty
    Public SqlOrder As String = String.Empty
    ''' <summary>The form that gives the columns; empty takes the usual ones.</summary>
    Public NombreForm As String = String.Empty
    Public CSSHead As String = String.Empty
    Public CSSRow1 As String = String.Empty
    Public CSSRow2 As String = String.Empty
    Public CSSRowSelected As String = String.Empty
    Public m_Menucontextual As cMenuContextual
    <NonSerialized()> Public EventoOrdenar As EventHandler
    <NonSerialized()> Public EventoSeleccionarAbrirNuevaVentana As ImageClickEventHandler
    Public SelectedRowId As String = String.Empty
    ''' <summary>1-based.</summary>
    Public PaginaActual As Integer = 1
    ''' <summary>Shows the whole list at once.</summary>
    Public PaginacionDeshabilitadaLocalmente As Boolean = False
    ''' <summary>The ids of the check boxes drawn last ("CHKSELECTEDROW_12").</summary>
    Public ReadOnly ChecksBoxes As New List(Of String)

    Private ReadOnly pCom As _Apunte.cComunArea
    Private ReadOnly pColumnas As New List(Of cColumna)
    Private pOrdenColumna As String = String.Empty
    Private pOrdenDescendente As Boolean = False
    <NonSerialized()> Private pSel As cSelect_

    ''' <summary>The page is not kept: the table outlives the request.</summary>
    Public Sub New(ByVal Com As _Apunte.cComunArea, ByVal Pagina As Page)
        pCom = Com
    End Sub

    ''' <summary>The query as it runs: the chosen sort column replaces SqlOrder.</summary>
    Public ReadOnly Property SqlCompleta As String
        Get
            Dim Orden As String = If(pOrdenColumna = String.Empty, SqlOrder, " ORDER BY " & pOrdenColumna & If(pOrdenDescendente, " DESC", " ASC"))
            Return String.Join(" ", SqlVariables, If(cUtilCadena.IsNull(SqlSelect), SELECT_POR_DEFECTO, SqlSelect), SqlFromGroup, SqlWhere & SqlAdicionalcond, SqlGroup, Orden)
        End Get
    End Property

    ''' <summary>The rows of the last query.</summary>
    Public ReadOnly Property Sel As cSelect_
        Get
            Return pSel
        End Get
    End Property

    Public ReadOnly Property TotalRegistros As Integer
        Get
            Return If(pSel Is Nothing, 0, pSel.DataTable.Rows.Count)
        End Get
    End Property

    ''' <summary>The rows shown: those of the current page.</summary>
    Public ReadOnly Property NumeroResultados As Integer
        Get
            Return HastaFila() - DesdeFila()
        End Get
    End Property

    ''' <summary>Runs the query (or takes the rows given); always answers True.</summary>
    Public Function ActualizarDatos(ByVal Datos As cSelect_) As Boolean
        pSel = If(Datos, New cSelect_(pCom.BaseDatos, SqlCompleta))
        Return True
    End Function

    ''' <summary>The usual columns the query returns; Excel leaves out the icons.</summary>
    Public Sub CargarColumnas(ByVal ModoExcel As Boolean)
        pColumnas.Clear()
        If Not ModoExcel Then
            AniadirColumna("TIPO", "¬Tipo", eTipoColumna.IconoTipo)
            If pCom.EsVisible("LISTAACTIVIDADES_VER_COLUMNA_MARCA") Then AniadirColumna("MARCA", "¬Marca", eTipoColumna.IconoMarca)
            AniadirColumna("VISTO", "¬Leído", eTipoColumna.IconoVisto)
        End If
        AniadirColumna("FECHA", "¬Fecha", eTipoColumna.Fecha)
        AniadirColumna("HORA", "¬Hora", eTipoColumna.Texto)
        AniadirColumna("ASUNTO", "¬Asunto", eTipoColumna.Asunto)
        AniadirColumna("NBACTIVIDAD", "¬Actividad", eTipoColumna.Traducido)
        AniadirColumna("NBPROYECTO", "¬Proyecto", eTipoColumna.Texto)
        AniadirColumna("NBCLIENTE", "¬Cliente", eTipoColumna.Texto)
        AniadirColumna("NBCREADOR", "¬Creador", eTipoColumna.Creador)
        AniadirColumna("FACT", "¬F. Act.", eTipoColumna.Fecha)
    End Sub

    Private Sub AniadirColumna(ByVal IdColumna As String, ByVal Titulo As String, ByVal Tipo As eTipoColumna)
        If Not pSel.DataTable.Columns.Contains(IdColumna) Then Exit Sub
        pColumnas.Add(New cColumna With {.Id = IdColumna, .Titulo = Titulo, .Tipo = Tipo})
    End Sub

    ''' <summary>Sorts by the column (the other way when it already sorts by it); False for a column the list lacks.</summary>
    Public Function OrdenaPorColumna(ByVal IdColumna As String) As Boolean
        If Not pColumnas.Exists(Function(c) c.Id = IdColumna) Then Return False
        pOrdenDescendente = (pOrdenColumna = IdColumna AndAlso Not pOrdenDescendente)
        pOrdenColumna = IdColumna
        Return True
    End Function

#Region "Páginas"
    Private ReadOnly Property TamanioPagina As Integer
        Get
            If PaginacionDeshabilitadaLocalmente OrElse Not pCom.Habilitado("LISTAACTIVIDADES_PAGINAR_RESULTADOS") Then Return 0
            Return CMenuDePaginacionPrimervistazo.TamanioDePagina(pCom, "LISTAACTIVIDADES_")
        End Get
    End Property

    Private Function DesdeFila() As Integer
        If TamanioPagina <= 0 Then Return 0
        Return Math.Min((PaginaActual - 1) * TamanioPagina, TotalRegistros)
    End Function

    Private Function HastaFila() As Integer
        If TamanioPagina <= 0 Then Return TotalRegistros
        Return Math.Min(DesdeFila() + TamanioPagina, TotalRegistros)
    End Function
#End Region

    ''' <summary>
    ''' Draws the current page of the list, read again from the database, into Contenedor (emptied
    ''' first). Reordenando goes back to the first page.
    ''' </summary>
    Public Sub InsertarTabla(ByVal Contenedor As Control, ByVal ConChecks As Boolean, ByVal Reordenando As Boolean)
        Contenedor.Controls.Clear()
        If Reordenando Then PaginaActual = 1
        ActualizarDatos(Nothing)
        If DesdeFila() >= TotalRegistros Then PaginaActual = 1
        ChecksBoxes.Clear()

        Dim Tabla As Table = NuevaTabla()
        Dim Cabecera As New TableHeaderRow With {.CssClass = CSSHead}
        If ConChecks Then Cabecera.Cells.Add(New TableHeaderCell)
        For Each Columna As cColumna In pColumnas
            Dim Celda As New TableHeaderCell
            Dim Enlace As New LinkButton With {.ID = Columna.Id, .Text = HttpUtility.HtmlEncode(pCom.GetWord(Columna.Titulo, Nothing)) & If(Columna.Id = pOrdenColumna, If(pOrdenDescendente, " &#9660;", " &#9650;"), String.Empty)}
            Enlace.OnClientClick = "javascript:PantallaEnEspera('');"
            AddHandler Enlace.Click, EventoOrdenar
            Celda.Controls.Add(Enlace)
            Cabecera.Cells.Add(Celda)
        Next
        Tabla.Rows.Add(Cabecera)

        Dim Dibujados As New List(Of String)
        For i As Integer = DesdeFila() To HastaFila() - 1
            Dim Fila As DataRow = pSel.DataTable.Rows(i)
            Dim IdFila As String = CStr(Fila("ID"))
            ' An item listed once per participant gets its controls on its first row only.
            Dim Primera As Boolean = Not Dibujados.Contains(IdFila)
            Dibujados.Add(IdFila)
            Dim Tr As New TableRow With {.CssClass = If(i Mod 2 = 0, CSSRow1, CSSRow2) & If(IdFila = SelectedRowId, CSSRowSelected, String.Empty)}
            If ConChecks Then
                Dim CeldaCheck As New TableCell
                If Primera Then
                    Dim Check As New HtmlInputCheckBox With {.ID = PREFIJO_CHECK & IdFila}
                    Check.Attributes("onclick") = "javascript:ActualizarSeleccionados();"
                    ChecksBoxes.Add(Check.ID)
                    CeldaCheck.Controls.Add(Check)
                End If
                Tr.Cells.Add(CeldaCheck)
            End If
            For Each Columna As cColumna In pColumnas
                Tr.Cells.Add(CeldaDato(Columna, Fila, IdFila, Primera))
            Next
            Tabla.Rows.Add(Tr)
        Next
        Contenedor.Controls.Add(Tabla)
    End Sub

    ''' <summary>Draws every row of the list, without links or check boxes, for printing.</summary>
    Public Sub InsertarTablaParaImprimir(ByVal Contenedor As Control)
        Contenedor.Controls.Clear()
        ActualizarDatos(Nothing)
        Dim Tabla As Table = NuevaTabla()
        Dim Cabecera As New TableHeaderRow With {.CssClass = CSSHead}
        For Each Columna As cColumna In pColumnas
            Cabecera.Cells.Add(New TableHeaderCell With {.Text = HttpUtility.HtmlEncode(pCom.GetWord(Columna.Titulo, Nothing))})
        Next
        Tabla.Rows.Add(Cabecera)
        For i As Integer = 0 To TotalRegistros - 1
            Dim Fila As DataRow = pSel.DataTable.Rows(i)
            Dim Tr As New TableRow With {.CssClass = If(i Mod 2 = 0, CSSRow1, CSSRow2)}
            For Each Columna As cColumna In pColumnas
                Tr.Cells.Add(CeldaDato(Columna, Fila, CStr(Fila("ID")), False))
            Next
            Tabla.Rows.Add(Tr)
        Next
        Contenedor.Controls.Add(Tabla)
    End Sub

    Private Function NuevaTabla() As Table
        Return New Table With {.ID = Id, .CssClass = "table table-condensed PWTablaLista", .EnableViewState = False}
    End Function

    ''' <summary>A row's cell; Interactiva adds the row's scripts and select link.</summary>
    Private Function CeldaDato(ByVal Columna As cColumna, ByVal Fila As DataRow, ByVal IdFila As String, ByVal Interactiva As Boolean) As TableCell
        Dim Celda As New TableCell
        Dim Valor As Object = Fila(Columna.Id)
        Select Case Columna.Tipo
            Case eTipoColumna.IconoTipo
                Celda.Controls.Add(Icono(IconoDelTipo(CInt(Numero(Valor))), pCom.GetWord(pCom.CatalogAgenda.Nombre(CType(CInt(Numero(Valor)), _Apunte.eCatalogAgenda)), Nothing), String.Empty))
            Case eTipoColumna.IconoMarca
                Dim Marca As Long = Numero(Valor)
                Celda.Controls.Add(Icono(If(Marca = 1, "listaactiv_marca.gif", "listaactiv_sinmarca.gif"), pCom.GetWord(If(Marca = 1, "¬Con marca de seguimiento", "¬Sin marca de seguimiento"), Nothing),
                                         If(Interactiva, "javascript:CambiarMarca('" & IdFila & "','" & Marca.ToString & "');", String.Empty)))
            Case eTipoColumna.IconoVisto
                Dim Visto As Long = Numero(Valor)
                Celda.Controls.Add(Icono(If(Visto = 1, "visto.gif", "novisto.gif"), pCom.GetWord(If(Visto = 1, "¬Leído", "¬No leído"), Nothing),
                                         If(Interactiva, "javascript:CambiarVisto('" & IdFila & "','" & Visto.ToString & "');", String.Empty)))
            Case eTipoColumna.Fecha
                Celda.Text = FechaNumerica(Valor)
            Case eTipoColumna.Traducido
                Celda.Text = HttpUtility.HtmlEncode(pCom.GetWord(Texto(Valor), Nothing))
            Case eTipoColumna.Creador
                Dim Apellidos As String = If(Fila.Table.Columns.Contains("APELLCREADOR"), Texto(Fila("APELLCREADOR")), String.Empty)
                Celda.Text = HttpUtility.HtmlEncode((Texto(Valor) & " " & Apellidos).Trim)
            Case eTipoColumna.Asunto
                If Interactiva Then
                    Dim Enlace As New LinkButton With {.ID = PREFIJO_SELECCION & IdFila, .Text = HttpUtility.HtmlEncode(Texto(Valor))}
                    AddHandler Enlace.Click, AddressOf Seleccionar_Click
                    Celda.Controls.Add(Enlace)
                Else
                    Celda.Text = HttpUtility.HtmlEncode(Texto(Valor))
                End If
            Case Else
                Celda.Text = HttpUtility.HtmlEncode(Texto(Valor))
        End Select
        Return Celda
    End Function

    ''' <summary>Clicking a subject selects its row (or deselects it) on the page that drew it.</summary>
    Private Sub Seleccionar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Enlace As Control = DirectCast(sender, Control)
        DirectCast(Enlace.Page, WFListaActividades).Seleccionar(Enlace.ID.Substring(PREFIJO_SELECCION.Length))
    End Sub

    Private Function Icono(ByVal Nombre As String, ByVal Titulo As String, ByVal Script As String) As WebControls.Image
        Dim Img As New WebControls.Image With {.ImageUrl = _Apunte.cAppIco.UrlIcoXNombre(Nombre, pCom), .AlternateText = Titulo, .ToolTip = Titulo}
        If Script <> String.Empty Then
            Img.Attributes("onclick") = Script
            Img.Style("cursor") = "pointer"
        End If
        Return Img
    End Function

    Private Shared Function IconoDelTipo(ByVal Tipo As Integer) As String
        Select Case CType(Tipo, _Apunte.eCatalogAgenda)
            Case _Apunte.eCatalogAgenda.Agenda : Return "listaactiv_tipo_actividad.gif"
            Case _Apunte.eCatalogAgenda.Envio : Return "listaactiv_tipo_envio.gif"
            Case _Apunte.eCatalogAgenda.Reunion : Return "listaactiv_tipo_reunion.gif"
            Case _Apunte.eCatalogAgenda.Llamada : Return "listaactiv_tipo_llamada.gif"
            Case _Apunte.eCatalogAgenda.Visita : Return "listaactiv_tipo_visita.gif"
            Case _Apunte.eCatalogAgenda.Proceso : Return "listaactiv_tipo_proceso.gif"
        End Select
        Return "Vacio.gif"
    End Function

    Private Shared Function Texto(ByVal Valor As Object) As String
        Return If(Valor Is Nothing OrElse IsDBNull(Valor), String.Empty, CStr(Valor))
    End Function

    Private Shared Function Numero(ByVal Valor As Object) As Long
        Return If(Valor Is Nothing OrElse IsDBNull(Valor), 0, CLng(Valor))
    End Function

    ''' <summary>A yyyymmdd number in the user's date format; empty for 0 or no value.</summary>
    Private Function FechaNumerica(ByVal Valor As Object) As String
        Dim Dia As Date
        If Not Date.TryParseExact(Texto(Valor), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Dia) Then Return String.Empty
        Return Dia.ToString(pCom.FormatoFecha)
    End Function
End Class
