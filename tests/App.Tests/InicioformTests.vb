''' <summary>The start page's panel and a repository's record form (the forms engine).</summary>
<Collection("site")>
Public Class InicioformTests
    ''' <summary>
    ''' The collection fixture shared by the "site" tests; through it every test here makes
    ''' logged-in clients, requests pages and reads or changes the database directly.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>The value of the input with that name ("" without one), Nothing when there is no such input.</summary>
    Private Shared Function Valor(html As String, nombre As String) As String
        ' Finds the first input tag whose name attribute is exactly nombre; Regex.Escape is needed
        ' because names built by Campo contain '$', which unescaped would act as an end-of-text
        ' anchor and never match.
        Dim m = Regex.Match(html, "<input[^>]*name=""" & Regex.Escape(nombre) & """[^>]*>")
        ' Nothing and "" mean different things: Nothing is a field not rendered as an input (shown
        ' as text, as in the read-only repository), "" is an input with no value attribute, as on
        ' an empty new-record form.
        If Not m.Success Then Return Nothing
        Dim a = SiteFixture.Attributes(m.Value)
        Return If(a.ContainsKey("value"), a("value"), "")
    End Function

    Private Shared Function Campo(nombre As String) As String
        ' Builds the posted name of a form field: the control prefix, then '$', then Campo_;
        ' Campo("telefono") gives DIVControlFormulario$Campo_telefono, while the rendered element
        ' id uses '_' in place of '$'.
        Return "DIVControlFormulario$Campo_" & nombre
    End Function

#Region "Start page and record form"
    <Fact>
    Public Sub StartPageShowsThePostsPanelWithRecordOneAndAudits()
        ' Counts the start page's audit rows for contract 2 before the visit, so the check after
        ' the Using block proves that this one GET adds exactly one row.
        Dim antes = CLng(Site.DbScalar("SELECT count(*) FROM Auditoria WHERE Objeto = 'Inicio' AND IdContrato = 2"))
        Using http = Site.Client("ana")
            Dim page = Site.GetPage(http, "WFInicioform.aspx")
            Assert.Equal(200, page.Status)
            Assert.Equal("Bienvenido a la agenda de trabajo", Valor(page.Html, Campo("titular")))
            ' The start page's tab is marked by data-tab="Inicio".
            Assert.Contains("data-tab=""Inicio""", page.Html)
        End Using
        Assert.Equal(antes + 1, CLng(Site.DbScalar("SELECT count(*) FROM Auditoria WHERE Objeto = 'Inicio' AND IdContrato = 2")))
        ' luis's post names a panel of its own.
        Using http = Site.Client("luis")
            Assert.Equal("Equipo de sistemas", Valor(Site.GetPage(http, "WFInicioform.aspx").Html, Campo("guardia")))
        End Using
    End Sub

    <Fact>
    Public Sub GuardarStoresTheChangedFieldOfTheRecord()
        ' id selects the repository and value the record in it; record 2 here is the Cliente row
        ' with Id 2 that is read back at the end.
        Const url = "WFInicioform.aspx?id=1&value=2"
        Using http = Site.Client("ana")
            Dim page = Site.GetPage(http, url)
            Assert.Equal("Ferretería Sur", Valor(page.Html, Campo("nombre")))
            ' The changed phone is posted together with INFO_Tocado set to 1, with the toolbar's
            ' guardar button as the event target.
            Dim r = Site.PostBack(http, url, page.Html, New Dictionary(Of String, String) From {{Campo("telefono"), "699000111"}, {"INFO_Tocado", "1"}}, "BarraPrincipal$guardar")
            Assert.Equal(200, r.Status)
            ' The page is requested again, so the value has to come back from storage rather than
            ' from the posted form.
            Assert.Equal("699000111", Valor(Site.GetPage(http, url).Html, Campo("telefono")))
        End Using
        ' Checking the Cliente row as well shows that the save reached the table and not only the
        ' page.
        Assert.Equal("699000111", Site.DbScalar("SELECT Telefono FROM Cliente WHERE Id = 2"))
    End Sub
#End Region

#Region "Engine rules"
    <Fact>
    Public Sub RefrescarDiscardsAnUnsavedChangeAndRereadsTheRecord()
        Const url = "WFInicioform.aspx?id=1&value=1"
        Using http = Site.Client("ana")
            Dim page = Site.GetPage(http, url)
            ' The stored phone is changed after the page was loaded, so the refresh can only show
            ' it by rereading the record.
            Site.DbScalar("UPDATE Cliente SET Telefono = '600999999' WHERE Id = 1")
            ' The posted name is an unsaved edit that the refresh must drop.
            Dim r = Site.PostBack(http, url, page.Html, New Dictionary(Of String, String) From {{Campo("nombre"), "Sin guardar"}, {"INFO_Tocado", "1"}}, "BarraPrincipal$refrescarHd")
            Assert.Equal("Talleres Norte", Valor(r.Html, Campo("nombre")))
            Assert.Equal("600999999", Valor(r.Html, Campo("telefono")))
            ' After the reread the INFO_Tocado input is rendered empty again.
            Assert.Equal("", Valor(r.Html, "INFO_Tocado"))
        End Using
        ' The discarded name never reached the table.
        Assert.Equal("Talleres Norte", Site.DbScalar("SELECT Nombre FROM Cliente WHERE Id = 1"))
    End Sub

    <Fact>
    Public Sub AReadOnlyRepositoryShowsTextWithoutInputsNorSaveButton()
        Using http = Site.Client("ana")
            Dim html = Site.GetPage(http, "WFInicioform.aspx?id=3&value=3").Html
            ' In a read-only repository a text field is a span whose id uses '_' where the posted
            ' name uses '$', so Valor finds no input and returns Nothing.
            Assert.Contains("<span id=""DIVControlFormulario_Campo_nombre"">Viveros Este</span>", html)
            Assert.Null(Valor(html, Campo("nombre")))
            ' guardar is not rendered, and checkbox fields stay inputs but carry disabled.
            Assert.DoesNotContain("BarraPrincipal$guardar", html)
            Assert.Matches("<input[^>]*name=""DIVControlFormulario\$Campo_activo""[^>]*disabled", html)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutARecordGuardarSavesANewOne()
        ' Without value no record is chosen: the form opens with empty fields and Guardar inserts
        ' a new row.
        Const url = "WFInicioform.aspx?id=1"
        Using http = Site.Client("luis")
            Dim page = Site.GetPage(http, url)
            Assert.Equal("", Valor(page.Html, Campo("nombre")))
            ' A checked checkbox posts "on"; the count below expects it stored as '1' in Activo.
            Site.PostBack(http, url, page.Html, New Dictionary(Of String, String) From {{Campo("nombre"), "Cliente nuevo"}, {Campo("activo"), "on"}}, "BarraPrincipal$guardar")
        End Using
        Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM Cliente WHERE Nombre = 'Cliente nuevo' AND Activo = '1'")))
    End Sub

    <Fact>
    Public Sub AnUnknownRepositoryRedirectsToTheStartPageWithItsMessage()
        Using http = Site.Client("ana")
            ' An unknown repository id gets a 302 to the bare start page; the message shows on the
            ' next rendering of that page, so it is read with a second GET and not from the
            ' redirect.
            Dim r = Site.GetPage(http, "WFInicioform.aspx?id=99")
            Assert.Equal(302, r.Status)
            Assert.EndsWith("/WFInicioform.aspx", r.Location)
            Assert.Contains("Repositorio no válido", Site.GetPage(http, "WFInicioform.aspx").Html)
        End Using
    End Sub

    <Fact>
    Public Sub AHiddenRepositoryHasItsOwnTabAndSalirLeavesToTheStartPage()
        Const url = "WFInicioform.aspx?id=2"
        Using http = Site.Client("ana")
            Dim page = Site.GetPage(http, url)
            ' The active tab's data-tab is the repository id followed by '|', escaped in the
            ' pattern as '\|'.
            Assert.Matches("<li class=""active""><a[^>]*data-tab=""2\|""", page.Html)
            Assert.Equal("Empresa de ejemplo S.L.", Valor(page.Html, Campo("razonsocial")))
            ' Nothing as fields posts the page's own values with the salir button as target; the
            ' answer is a redirect, not a page.
            Dim r = Site.PostBack(http, url, page.Html, Nothing, "BarraPrincipal$salirHd")
            Assert.Equal(302, r.Status)
            Assert.EndsWith("WFInicioform.aspx", r.Location)
            ' After leaving, the start page no longer carries the repository's tab.
            Assert.DoesNotContain("data-tab=""2|""", Site.GetPage(http, "WFInicioform.aspx").Html)
        End Using
    End Sub
#End Region
End Class
