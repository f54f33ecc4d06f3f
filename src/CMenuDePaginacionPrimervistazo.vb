''' <summary>
''' The paging menu of a list: first, previous, each page, next, last and a switch that shows the
''' whole list (page 0). A click calls MetodoParaIrAUnaPagina with the page chosen.
''' </summary>
Public Class CMenuDePaginacionPrimervistazo
    Private Const LINKBUTTON_PAGINACION As String = "LINKBUTTON_PAGINACION_"

    Public Delegate Sub DelIrAUnaPagina(ByVal Pagina As Integer)

    ''' <summary>Read when a link is clicked, so it may be set after the menu is built.</summary>
    Public MetodoParaIrAUnaPagina As DelIrAUnaPagina
    Public ReadOnly ListaPaginador As New HtmlGenericControl("ul")

    Private ReadOnly pCom As _Apunte.cComunArea
    Private ReadOnly pPrefijo As String

    ''' <summary>Prefijo names the list's settings (e.g. "LISTAACTIVIDADES_").</summary>
    Public Sub New(ByVal Com As _Apunte.cComunArea, ByVal Prefijo As String)
        pCom = Com
        pPrefijo = Prefijo
    End Sub

    ''' <summary>Rows per page: setting &lt;prefix&gt;TAMANIO_PAGINA (20 when not set).</summary>
    Public Shared Function TamanioDePagina(ByVal Com As _Apunte.cComunArea, ByVal Prefijo As String) As Integer
        Return CInt(Com.Get_ConfigValue2LongValue(Prefijo & "TAMANIO_PAGINA", 20))
    End Function

    ''' <summary>
    ''' Builds the links for the rows of Sel with PaginaActual (1-based; 0 = whole list) chosen.
    ''' Nothing is built when the rows fit in one page.
    ''' </summary>
    Public Sub ConstruirMenuDePaginacion(ByVal Sel As cSelect_, ByVal PaginaActual As Integer, ByVal ConPrimeroYUltimo As Boolean, ByVal Pagina As Page)
        ListaPaginador.Controls.Clear()
        ListaPaginador.EnableViewState = False
        ListaPaginador.Attributes("class") = "pagination pagination-sm"
        Dim Tamanio As Integer = TamanioDePagina(pCom, pPrefijo)
        Dim Total As Integer = Sel.DataTable.Rows.Count
        If Tamanio <= 0 OrElse Total <= Tamanio Then Exit Sub

        Dim NumPaginas As Integer = CInt(Math.Ceiling(Total / Tamanio))
        Dim Actual As Integer = Math.Min(PaginaActual, NumPaginas)
        If PaginaActual > 0 Then
            If ConPrimeroYUltimo Then AniadirEnlace(LINKBUTTON_PAGINACION & "PRIMERO", "«", 1, False)
            AniadirEnlace(LINKBUTTON_PAGINACION & "ANTERIOR", "‹", Math.Max(1, Actual - 1), False)
        End If
        For p As Integer = 1 To NumPaginas
            AniadirEnlace(LINKBUTTON_PAGINACION & p.ToString, p.ToString, p, p = Actual)
        Next
        If PaginaActual > 0 Then
            AniadirEnlace(LINKBUTTON_PAGINACION & "POSTERIOR", "›", Math.Min(NumPaginas, Actual + 1), False)
            If ConPrimeroYUltimo Then AniadirEnlace(LINKBUTTON_PAGINACION & "ULTIMO", "»", NumPaginas, False)
        End If
        AniadirEnlace(LINKBUTTON_PAGINACION & "SWITCH", pCom.GetWord(If(PaginaActual = 0, "¬Paginar", "¬Ver todos"), Nothing), 0, PaginaActual = 0)
    End Sub

    Private Sub AniadirEnlace(ByVal Id As String, ByVal Texto As String, ByVal NumPagina As Integer, ByVal Activo As Boolean)
        Dim Li As New HtmlGenericControl("li")
        If Activo Then Li.Attributes("class") = "active"
        Dim Enlace As New LinkButton With {.ID = Id, .Text = HttpUtility.HtmlEncode(Texto), .CommandArgument = NumPagina.ToString}
        Enlace.OnClientClick = "javascript:PantallaEnEspera('');"
        AddHandler Enlace.Click, AddressOf Enlace_Click
        Li.Controls.Add(Enlace)
        ListaPaginador.Controls.Add(Li)
    End Sub

    Private Sub Enlace_Click(ByVal sender As Object, ByVal e As EventArgs)
        MetodoParaIrAUnaPagina(CInt(DirectCast(sender, LinkButton).CommandArgument))
    End Sub
End Class
