''' <summary>
''' Checks the shared site from the "site" collection fixture, which xUnit creates once and passes
''' to the constructor. One test expects 401 when no credentials are sent. The other hides one
''' option in the database, requests four pages and expects each to redirect to WFInicioform.aspx
''' with an alert. The option is restored in Finally even if an assert fails.
''' </summary>
<Collection("site")>
Public Class SiteTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    <Fact>
    Public Sub RequestWithoutCredentialsAnswers401()
        Using http As New HttpClient()
            Dim r = http.GetAsync(Site.BaseUrl & "WFInicioform.aspx").Result
            Assert.Equal(401, CInt(r.StatusCode))
        End Using
    End Sub

    <Fact>
    Public Sub ARefusedUserLandsOnTheStartPageWithTheMessageOnEveryPage()
        Site.DbScalar("UPDATE Opcion SET Visible = 0 WHERE Clave = 'PAGINA_ORGANIGRAMA'")
        Try
            Using ana = Site.Client("ana")
                For Each pagina In {"WFReglasForm.aspx", "WFReglaEdicionForm.aspx", "WFOrganigramaForm.aspx", "WFInicioform.aspx?id=ninguno"}
                    Assert.EndsWith("/WFInicioform.aspx", Site.GetPage(ana, pagina).Location)
                    Dim inicio = Site.GetPage(ana, "WFInicioform.aspx")
                    Assert.Equal(200, inicio.Status)
                    Assert.Matches("alert\('(El recurso al que intenta acceder|Error. Repositorio no v)", inicio.Html)
                Next
            End Using
        Finally
            Site.DbScalar("UPDATE Opcion SET Visible = 1 WHERE Clave = 'PAGINA_ORGANIGRAMA'")
        End Try
    End Sub
End Class
