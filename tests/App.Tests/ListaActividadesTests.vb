''' <summary>
''' The activity list (WFListaActividades.aspx) through the site, over the seed activities of March
''' 2024 (ana = contract 2, luis = 3, admin = 1). Each test keeps to its own days and items.
''' </summary>
<Collection("site")>
Public Class ListaActividadesTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

#Region "Ayudas"
    ''' <summary>
    ''' Fails with the URL, status and page body in the message, so a broken request shows what the
    ''' server sent; on 200 it returns the HTML.
    ''' </summary>
    Private Function Lista(http As HttpClient, url As String) As String
        Dim r = Site.GetPage(http, url)
        Assert.True(r.Status = 200, url & " answered " & r.Status & vbLf & r.Html)
        Return r.Html
    End Function

    ''' <summary>The items of the list's rows, in order.</summary>
    Private Shared Function Ids(html As String) As List(Of Integer)
        ' Each row has a checkbox whose id is CHKSELECTEDROW_ followed by its item id; the result
        ' keeps page order, which is the order the rows are shown in, so tests compare it as a
        ' sequence.
        Return Regex.Matches(html, "id=""CHKSELECTEDROW_(\d+)""").Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).ToList()
    End Function

    ''' <summary>Posts the page back with the rows checked and an image button pressed.</summary>
    Private Function Pulsar(http As HttpClient, url As String, html As String, boton As String, ParamArray marcados() As Integer) As (Status As Integer, Html As String, Location As String)
        ' An image button is posted as its click coordinates, name.x and name.y; the page reads
        ' the press from these two fields.
        Dim campos As New Dictionary(Of String, String) From {{boton & ".x", "5"}, {boton & ".y", "5"}}
        For Each id In marcados
            ' A checked box posts "on" under its row's name; rows left out are simply not posted.
            campos("CHKSELECTEDROW_" & id) = "on"
        Next
        ' The event target is Nothing because the pressed image button already travels in the
        ' fields.
        Return Site.PostBack(http, url, html, campos, Nothing)
    End Function

    ''' <summary>A postback answered by the page's redirect to itself, followed.</summary>
    Private Function Seguir(http As HttpClient, r As (Status As Integer, Html As String, Location As String)) As String
        ' Actions that change data answer 302 back to the list; following it with a GET returns
        ' the list as it stands after the change.
        Assert.True(r.Status = 302, "expected a redirect, got " & r.Status & vbLf & r.Html)
        Return Lista(http, r.Location)
    End Function

    Private Function Fila(idAgenda As Integer, contrato As Integer, columna As String) As Long
        ' Reads one column of the participant row for an item and a contract; CLng needs the
        ' column to be numeric and the row to exist.
        Return CLng(Site.DbScalar("SELECT " & columna & " FROM AgendaTrabajo WHERE IdAgenda = " & idAgenda & " AND ContratoId = " & contrato))
    End Function
#End Region

#Region "Uso de la lista"
    <Fact>
    Public Sub ListsTheUsersActivitiesOfADayAndOfAMonth()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            ' Same day for two users: 1002 appears for both, the other items only for the user who
            ' takes part in them.
            Assert.Equal({1001, 1002, 1003}, Ids(Lista(ana, "WFListaActividades.aspx?DT=20240305&MD=FECH")))
            Assert.Equal({1002, 1015}, Ids(Lista(luis, "WFListaActividades.aspx?DT=20240305&MD=FECH")))
            Dim mes = Lista(ana, "WFListaActividades.aspx?DT=202403")
            ' The month holds 16 items and the first page shows 10, as the "10 Filas de 16"
            ' counter says.
            Assert.Contains("10 Filas de 16", mes)
            Assert.Equal(10, Ids(mes).Count)
        End Using
    End Sub

    <Fact>
    Public Sub SortsByAColumnPagesAndFiltersByType()
        Const Url = "WFListaActividades.aspx?DT=202403"
        Using ana = Site.Client("ana")
            ' Posting back with the ASUNTO header as target sorts by subject.
            Dim html = Site.PostBack(ana, Url, Lista(ana, Url), Nothing, "ASUNTO").Html
            ' Subjects are the text of each SELROW_ cell, HTML-decoded so the ordinal comparison
            ' sees real characters instead of entities.
            Dim asuntos = Regex.Matches(html, "id=""SELROW_\d+""[^>]*>([^<]*)<").Cast(Of Match).Select(Function(m) HttpUtility.HtmlDecode(m.Groups(1).Value)).ToList()
            Assert.Equal(10, asuntos.Count)
            Assert.Equal(asuntos.OrderBy(Function(s) s, StringComparer.Ordinal), asuntos)
            ' Coming back to the same address shows the list as it was left.
            Assert.Equal(Ids(html), Ids(Lista(ana, Url)))

            ' The second page holds the remaining 6 of 16, none of them among the first page's 10.
            Dim pagina2 = Site.PostBack(ana, Url, html, Nothing, "LINKBUTTON_PAGINACION_2").Html
            Assert.Equal(6, Ids(pagina2).Count)
            Assert.Empty(Ids(pagina2).Intersect(Ids(html)))
        End Using
        ' A new client starts from the plain day list, without the sort and page kept for the
        ' first client.
        Using ana = Site.Client("ana")
            Const Dia = "WFListaActividades.aspx?DT=20240305&MD=FECH"
            ' The type button is a postback answered by a redirect; hiding meetings removes 1002
            ' and leaves 1001 and 1003.
            Dim filtrada = Seguir(ana, Site.PostBack(ana, Dia, Lista(ana, Dia), Nothing, "ImageButtonReuniones"))
            Assert.Equal({1001, 1003}, Ids(filtrada))
        End Using
    End Sub

    <Fact>
    Public Sub RowIconsAndBulkActionsChangeTheUsersParticipantRows()
        Const Url = "WFListaActividades.aspx?DT=20240312&MD=FECH"
        Using ana = Site.Client("ana")
            Dim html = Lista(ana, Url)
            Dim marca = Fila(1008, 2, "Marca")
            ' HiddenFieldOpcion carries the flag's current value and the row ends at 1 minus it,
            ' so 0 becomes 1 and 1 becomes 0 whatever the flag held before.
            html = Site.PostBack(ana, Url, html, New Dictionary(Of String, String) From {{"HiddenFieldId", "1008"}, {"HiddenFieldOpcion", marca.ToString}}, "ButtonMarca").Html
            Assert.Equal(1 - marca, Fila(1008, 2, "Marca"))
            Dim visto = Fila(1009, 2, "Visto")
            html = Site.PostBack(ana, Url, html, New Dictionary(Of String, String) From {{"HiddenFieldId", "1009"}, {"HiddenFieldOpcion", visto.ToString}}, "ButtonVisto").Html
            Assert.Equal(1 - visto, Fila(1009, 2, "Visto"))
            ' The row's icon script is rendered again with the new value; the page is decoded
            ' first so the quotes match.
            Assert.Contains("CambiarVisto('1009','" & (1 - visto) & "')", HttpUtility.HtmlDecode(html))

            ' Each bulk action works on the checked rows and redirects; the four actions run in
            ' pairs of opposites, so both rows end with Visto and Marca at 0.
            html = Seguir(ana, Pulsar(ana, Url, html, "TabButtonMarcarComoLeidos", 1008, 1009))
            Assert.Equal({1L, 1L}, {Fila(1008, 2, "Visto"), Fila(1009, 2, "Visto")})
            html = Seguir(ana, Pulsar(ana, Url, html, "TabButtonMarcarComoNoLeidos", 1008, 1009))
            Assert.Equal({0L, 0L}, {Fila(1008, 2, "Visto"), Fila(1009, 2, "Visto")})
            html = Seguir(ana, Pulsar(ana, Url, html, "TabButtonMarcarSeguimiento", 1008, 1009))
            Assert.Equal({1L, 1L}, {Fila(1008, 2, "Marca"), Fila(1009, 2, "Marca")})
            html = Seguir(ana, Pulsar(ana, Url, html, "TabButtonDesMarcarSeguimiento", 1008, 1009))
            Assert.Equal({0L, 0L}, {Fila(1008, 2, "Marca"), Fila(1009, 2, "Marca")})
        End Using
    End Sub

    <Fact>
    Public Sub PrintListExcelAndDetailedPrintOfTheCheckedRows()
        Const Url = "WFListaActividades.aspx?DT=20240306&MD=FECH"
        Using ana = Site.Client("ana")
            Dim html = Lista(ana, Url)
            ' Printing the checked rows answers with the print view's address inside the page
            ' rather than with a redirect.
            Dim r = Pulsar(ana, Url, html, "TabButtonPrintSel", 1005)
            Assert.Contains("./WFListaActividades.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print", r.Html)
            ' The print view holds only the checked item 1005: its subject is there, the text of
            ' 1004 is not, and no row checkboxes are rendered.
            Dim impresion = Lista(ana, "WFListaActividades.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print")
            Assert.Contains("Vacaciones de verano", impresion)
            Assert.DoesNotContain("presupuesto", impresion)
            Assert.Empty(Ids(impresion))

            ' The Excel export goes through two redirects, first to the xls page and then to the
            ' download itself.
            r = Pulsar(ana, Url, r.Html, "TabButtonPrintExcel", 1004, 1005)
            Assert.Equal(302, r.Status)
            Assert.Contains("xls/WFListaActividadesXLS.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print", r.Location)
            Dim xls = Site.GetPage(ana, r.Location)
            Assert.Equal(302, xls.Status)
            ' The download is fetched directly since it is not a page; its media type is Excel's.
            Dim descarga = ana.GetAsync(xls.Location).Result
            Assert.Equal("application/vnd.ms-excel", descarga.Content.Headers.ContentType.MediaType)
            Dim hoja = descarga.Content.ReadAsStringAsync().Result
            Assert.Contains("presupuesto", hoja)
            Assert.Contains("Vacaciones de verano", hoja)

            ' The list is read again because the export's answer was a redirect with no usable
            ' page; the detailed print opens the print page with the ids joined by commas.
            r = Pulsar(ana, Url, Lista(ana, Url), "TabButtonPrintSelDocs", 1004, 1005)
            Assert.Contains("./WFProcesoPrint.aspx?id=1004,1005&print=1", r.Html)
        End Using
    End Sub
#End Region

#Region "Reglas de la lista"
    <Fact>
    Public Sub DateConditions_DayIsTheItemsDate_RangeIsItsLastAction_OnlyDigitsCount()
        Using ana = Site.Client("ana")
            ' 1017 is dated 20 March and was last acted on in April.
            Assert.Equal({1017}, Ids(Lista(ana, "WFListaActividades.aspx?DT=20240320&MD=FECH")))
            ' A month without MD=FECH matches the last action, so 1017 shows in the month of its
            ' last action and not in its own.
            Assert.Equal({1017}, Ids(Lista(ana, "WFListaActividades.aspx?DT=202404")))
            ' Without MD=FECH the same eight digits are matched against the last action, which for
            ' 1017 lies in another month, so nothing is listed.
            Assert.Empty(Ids(Lista(ana, "WFListaActividades.aspx?DT=20240320")))
            Assert.Equal({1016}, Ids(Lista(ana, "WFListaActividades.aspx?DT=202402")))
            ' Non-digits are dropped: the dashed form lists the same three items as the plain one.
            Assert.Equal({1001, 1002, 1003}, Ids(Lista(ana, "WFListaActividades.aspx?DT=2024-03-05&MD=FECH")))
        End Using
        Using ana = Site.Client("ana")
            ' An empty DT renders an error alert and no rows.
            Dim sinFecha = Lista(ana, "WFListaActividades.aspx?DT=&MD=FECH")
            Assert.Contains("alert('Error: ", sinFecha)
            Assert.Empty(Ids(sinFecha))
        End Using
    End Sub

    <Fact>
    Public Sub TypeFilters_Combine_AndPressingAgainShowsTheTypeAgain()
        Const Url = "WFListaActividades.aspx?DT=20240305&MD=FECH"
        Using ana = Site.Client("ana")
            Dim html = Seguir(ana, Site.PostBack(ana, Url, Lista(ana, Url), Nothing, "ImageButtonReuniones"))
            html = Seguir(ana, Site.PostBack(ana, Url, html, Nothing, "ImageButtonLlamadas"))
            ' Hidden types add up: hiding meetings and then calls leaves only 1001.
            Assert.Equal({1001}, Ids(html))
            html = Seguir(ana, Site.PostBack(ana, Url, html, Nothing, "ImageButtonReuniones"))
            ' Pressing meetings again shows 1002 once more, while calls stay hidden.
            Assert.Equal({1001, 1002}, Ids(html))
        End Using
    End Sub

    <Fact>
    Public Sub BulkActions_ChangeOnlyTheUsersOwnRowsOfTheCheckedItems()
        ' 1010 is shared by admin, ana and luis; 1009 is ana's and stays unchecked.
        Const Url = "WFListaActividades.aspx?DT=20240312&MD=FECH"
        Using ana = Site.Client("ana")
            ' Snapshot of the rows that must not change: the other users' rows of 1010 and ana's
            ' unchecked 1009.
            Dim antes = {Fila(1010, 1, "Marca"), Fila(1010, 3, "Marca"), Fila(1009, 2, "Marca"), Fila(1010, 1, "Visto"), Fila(1010, 3, "Visto")}
            Dim html = Seguir(ana, Pulsar(ana, Url, Lista(ana, Url), "TabButtonMarcarSeguimiento", 1010))
            Seguir(ana, Pulsar(ana, Url, html, "TabButtonMarcarComoLeidos", 1010))
            ' Only ana's own row of the checked item gets both flags.
            Assert.Equal(1L, Fila(1010, 2, "Marca"))
            Assert.Equal(1L, Fila(1010, 2, "Visto"))
            Assert.Equal(antes, {Fila(1010, 1, "Marca"), Fila(1010, 3, "Marca"), Fila(1009, 2, "Marca"), Fila(1010, 1, "Visto"), Fila(1010, 3, "Visto")})
        End Using
    End Sub

    <Fact>
    Public Sub PrintList_HoldsASharedItemOnce_AndNothingCheckedOnlyWarns()
        Const Url = "WFListaActividades.aspx?DT=20240305&MD=FECH"
        Using luis = Site.Client("luis")
            Dim html = Lista(luis, Url)
            ' No ids are passed, so nothing is checked: the page warns and gives no print address.
            Dim r = Pulsar(luis, Url, html, "TabButtonPrintSel")
            Assert.Contains("No Hay elementos seleccionados para imprimir", r.Html)
            Assert.DoesNotContain("Identif=PrintPre", r.Html)

            ' With 1002 checked the selection is kept for the print view, which is then read
            ' directly.
            Pulsar(luis, Url, r.Html, "TabButtonPrintSel", 1002)
            Dim impresion = Lista(luis, "WFListaActividades.aspx?Identif=PrintPre&NodeTag=WFListaActividades_Print")
            ' 1002 is shared by several participants, yet its subject appears once.
            Assert.Single(Regex.Matches(HttpUtility.HtmlDecode(impresion), "Reunión de seguimiento de flota").Cast(Of Match))
        End Using
    End Sub
#End Region
End Class
