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
End Class
