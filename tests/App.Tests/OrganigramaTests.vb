''' <summary>The organisation chart, its tree's expand and filter rules, and an area's form.</summary>
<Collection("site")>
Public Class OrganigramaTests
    Private ReadOnly Site As SiteFixture
    Private Const Url = "WFOrganigramaForm.aspx"

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>Clicks the tree as the browser does: a node's path of indexes, to select (sel) or expand (ec) it.</summary>
    Private Function Arbol(http As HttpClient, html As String, argumento As String) As String
        ' Posts the argument with Arbol as event target, as the tree's own link does, and returns
        ' the page rendered after it.
        Return Site.PostBack(http, Url, html, New Dictionary(Of String, String) From {{"__EVENTARGUMENT", argumento}}, "Arbol").Html
    End Function

    <Fact>
    Public Sub SelectingAnAreaShowsItsFormAndItsGuardarStoresTheRecord()
        Using ana = Site.Client("ana")
            Dim page = Site.GetPage(ana, Url).Html
            ' The first load shows no error alert.
            Assert.DoesNotContain("alert(", page)
            ' Before any click the form already shows an area, the one located on Planta 1.
            Assert.Contains("value=""Planta 1"" name=""DIVControlFormulario$Campo_ubicacion""", page)
            ' Node path 0_1_0 is the area with Id 7 in AreaDatos, whose location is Planta 3.
            page = Arbol(ana, page, "sel|0_1_0")
            Assert.Contains("value=""Planta 3"" name=""DIVControlFormulario$Campo_ubicacion""", page)
            ' Only the responsable field changes; the location goes back unchanged from the page.
            Site.PostBack(ana, Url, page, New Dictionary(Of String, String) From {{"DIVControlFormulario$Campo_responsable", "Marta"}}, "DIVControlFormulario$BotonGuardar")
            ' Both columns are joined with '|' so one scalar checks them together.
            Assert.Equal("Marta|Planta 3", CStr(Site.DbScalar("SELECT Responsable || '|' || Ubicacion FROM AreaDatos WHERE Id = 7")))
        End Using
        Assert.True(CLng(Site.DbScalar("SELECT count(*) FROM Auditoria WHERE Objeto = 'Organigrama' AND IdObjeto = '7'")) > 0)
    End Sub

    <Fact>
    Public Sub TheTreeOpensToItsLevelsLoadsDeeperOnesOnExpandAndTheFilterKeepsTheWayToItsAreas()
        Using luis = Site.Client("luis")
            Dim page = Site.GetPage(luis, Url).Html
            ' Soporte is loaded with the first page, its child Guardia nocturna only after
            ' expanding 0_1_1.
            Assert.Contains(">Soporte<", page)
            Assert.DoesNotContain("Guardia nocturna", page)
            page = Arbol(luis, page, "ec|0_1_1")
            Assert.Contains(">Guardia nocturna<", page)
            ' The drop-down is its own event target; filter 1 keeps Ventas Norte and Soporte, the
            ' way to the matching areas, and drops an area whose name starts with "Oficina t".
            page = Site.PostBack(luis, Url, page, New Dictionary(Of String, String) From {{"DropDownListFiltro", "1"}}, "DropDownListFiltro").Html
            Assert.Contains(">Ventas Norte<", page)
            Assert.Contains(">Soporte<", page)
            Assert.DoesNotContain("Oficina t", page)
        End Using
    End Sub
End Class

''' <summary>A tree repository: its tree, a node's form and its Guardar, and who may open it.</summary>
<Collection("site")>
Public Class EstructuraTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    <Fact>
    Public Sub ANodeOfTheTreeOpensItsFormWithBreadcrumbsAndGuardarStoresItsRecord()
        Const Url = "WFEstructuraForm.aspx?Id=5"
        Using ana = Site.Client("ana")
            Dim page = Site.GetPage(ana, Url).Html
            ' Each node calls RepositorioForm_SeleccionarNodo with its path; the test posts that
            ' same path in HiddenSelected with HiddenSelector as target.
            Assert.Contains("RepositorioForm_SeleccionarNodo('3_1_1')", page)
            Assert.Contains("name=""BarraPrincipal$salirHd""", page)
            page = Site.PostBack(ana, Url, page, New Dictionary(Of String, String) From {{"HiddenSelected", "3_1_1"}}, "HiddenSelector").Html
            ' The breadcrumbs name the node's ancestors, with the accent HTML-encoded.
            Assert.Contains("Talleres Norte / Renovaci&#243;n de flota</small>", page)
            Site.PostBack(ana, Url, page, New Dictionary(Of String, String) From {{"DIVControlFormulario$Campo_nombre", "Flota nueva"}}, "BarraPrincipal$guardar")
            Assert.Equal("Flota nueva", CStr(Site.DbScalar("SELECT Nombre FROM Proyecto WHERE Id = 1")))
            ' The name is put back at once, because the print view test expects the project under
            ' its seeded name.
            Site.DbScalar("UPDATE Proyecto SET Nombre = 'Renovación de flota' WHERE Id = 1")
        End Using
        ' The audit description starts with the node path and a colon; '_' is a LIKE wildcard, so
        ' any character matches in those places.
        Assert.True(CLng(Site.DbScalar("SELECT count(*) FROM Auditoria WHERE Objeto = 'Repositorio' AND IdObjeto = '5' AND Descripcion LIKE '3_1_1:%'")) > 0)
    End Sub

    <Fact>
    Public Sub OnlyATreeRepositoryOpensOthersAndUnknownOnesGoBackWithTheMessage()
        Using ana = Site.Client("ana")
            ' Id 1 is a repository without a tree and 99 does not exist; both redirect to a page
            ' with the same message.
            For Each Id In {"1", "99"}
                Dim r = Site.GetPage(ana, "WFEstructuraForm.aspx?Id=" & Id)
                Assert.Equal(302, r.Status)
                Assert.Contains("El recurso al que intenta acceder no se encuentra", Site.GetPage(ana, r.Location).Html)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ATreeOpenedAtAStartElementShowsWithItsStartNodeSelected()
        Using ana = Site.Client("ana")
            ' eli and p1 give a start element; the tree then opens with its first node carrying
            ' the selected class.
            Dim page = Site.GetPage(ana, "WFEstructuraForm.aspx?Id=5&eli=3&p1=3").Html
            Assert.Contains("<ul class='PWArbolRepositorio'><li><a href='#' class='PWArbolSeleccionado'", page)
        End Using
    End Sub

    <Fact>
    Public Sub TheHiddenRepositoryHasOneTab()
        Using ana = Site.Client("ana")
            ' Exactly one tab for repository 5 is rendered.
            Assert.Single(Regex.Matches(Site.GetPage(ana, "WFEstructuraForm.aspx?Id=5").Html, "data-tab=""5\|"""))
        End Using
    End Sub
End Class
