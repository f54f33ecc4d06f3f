''' <summary>The directory lookup over the running directory (stubs/ldap), and the person it adds.</summary>
<Collection("site")>
Public Class DirectorioTests
    Private ReadOnly Site As SiteFixture
    Private Const Url = "WFgesus.aspx?id=6"

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    Private Function Buscar(http As HttpClient, apellido As String) As String
        ' The page is fetched first, so the postback carries the page's current HTML. The surname
        ' goes in the search field and ButtonBuscar is pressed; the result page's HTML is
        ' returned.
        Return Site.PostBack(http, Url, Site.GetPage(http, Url).Html, New Dictionary(Of String, String) From {{"1$Campo_apellido", apellido}}, "ButtonBuscar").Html
    End Function

    <Fact>
    Public Sub ASurnameFindsItsPeopleInTheDirectoryAndPickingOneAddsThemAsAnEmployee()
        Using admin = Site.Client("admin")
            Dim page = Buscar(admin, "Ló")
            ' The login is matched between > and <, as the text of its own cell.
            Assert.Contains(">plopez<", page)
            Assert.Contains(">Comercial<", page)
            Dim r = Site.PostBack(admin, Url, page, New Dictionary(Of String, String) From {{"ElementoSeleccionado", "plopez"}}, "ButtonSeleccionar")
            Assert.Contains("Usuario incorporado", r.Html)
            ' Picking one is checked in the database: an Empleado row with the directory's name
            ' and surname, and a Contrato with Activo = 1.
            Assert.Equal("Pilar|López|1", CStr(Site.DbScalar("SELECT e.Nombre || '|' || e.Apellidos || '|' || c.Activo FROM Empleado e JOIN Contrato c ON c.IdEmpleado = e.Id WHERE e.Login = 'plopez'")))
        End Using
    End Sub

    <Fact>
    Public Sub TheFilterTakesTheSurnameTypedAndAnEmptySearchIsRefused()
        Using admin = Site.Client("admin")
            Dim page = Buscar(admin, "Gar")
            Assert.Contains(">mgarcia<", page)
            Assert.Contains(">jgarrido<", page)
            Assert.DoesNotContain(">plopez<", page)
            ' A surname of only a space is refused with the page's directory error.
            Assert.Contains("Error al buscar en el directorio", Buscar(admin, " "))
            ' A key with an apostrophe is written into the row's click script as a string of its own.
            Assert.Contains("getElementById('ElementoSeleccionado').value='r.o\u0027neill';", HttpUtility.HtmlDecode(Buscar(admin, "O")))
            ' The page with id=1 answers a 302 redirect and not a page.
            Assert.Equal(302, Site.GetPage(admin, "WFgesus.aspx?id=1").Status)
        End Using
    End Sub
End Class
