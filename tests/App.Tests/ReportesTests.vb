''' <summary>The report pages write what their repository's calculation computed for the report server's script.</summary>
<Collection("site")>
Public Class ReportesTests
    ''' <summary>
    ''' One shared site fixture serves every test in the "site" collection, so each test opens its
    ''' own client by user name rather than sharing a session.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>
    ''' Every report page must embed this account object verbatim, so a change to the account
    ''' settings must be mirrored here.
    ''' </summary>
    Private Const Cuenta = "{name:'informes',password:'informes',organization:'intranet'}"

    <Fact>
    Public Sub TheViewerWritesTheAccountAndTheReportPathOfItsCalculation()
        Using ana = Site.Client("ana")
            Dim page = Site.GetPage(ana, "JR.aspx").Html
            Assert.Contains("<script id=""srcvisualize"" type=""text/javascript"" src=""/jasperserver/client/visualize.js", page)
            Assert.Contains("var cnfgauth=" & Cuenta & "; var prmresource='/informes/actividades/mensual';", page)
            Assert.Contains("height:700px", page)
            ' The search starts at the first closing script tag after the account declaration, so
            ' prmresource must appear again in a later script; if either marker is missing,
            ' IndexOf returns -1 and Substring throws.
            Assert.Contains("prmresource", page.Substring(page.IndexOf("</script>", page.IndexOf("var cnfgauth"), StringComparison.Ordinal)))
        End Using
    End Sub

    <Fact>
    Public Sub AReportPageWritesItsPathParametersAndUserAndFallsBackToItsIdWithoutAReportInfo()
        Using ana = Site.Client("ana")
            ' Both URLs must render identically; the identif value must not change the path,
            ' parameters or user.
            For Each Url In {"WFJRView2.aspx?id=8", "WFJRView2.aspx?id=8&identif=ninguno"}
                Dim page = Site.GetPage(ana, Url).Html
                Assert.Contains("var options={jrsAuth:" & Cuenta & ",", page)
                Assert.Contains("reportUri:'/informes/actividades/por_proyecto',", page)
                Assert.Contains("userName:'ana',", page)
                ' Replace turns the entity into a literal ñ, so the page must contain the raw
                ' character and not the HTML entity.
                Assert.Contains("{name:'Contrato',value:'2'},{name:'A&#241;o',value:'2024'}".Replace("&#241;", "ñ"), page)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TheFolderBrowserWritesItsFolderAndTheServerOfTheSettings()
        Using luis = Site.Client("luis")
            Dim page = Site.GetPage(luis, "WFJRWizard.aspx?id=9").Html
            Assert.Contains("var options = { jrsAuth:" & Cuenta, page)
            Assert.Contains(",folderUri:'/informes/actividades'", page)
            Assert.Contains("var restServer='/jasperserver/';", page)
            Assert.Contains(",params_plan:[{name:'Contrato',value:'3'}]", page)
        End Using
    End Sub

    <Fact>
    Public Sub AnIdThatIsNoReportRepositoryGoesBackWithItsMessage()
        Using ana = Site.Client("ana")
            For Each Url In {"WFJRView2.aspx?id=1", "WFJRWizard.aspx?id=99"}
                Dim r = Site.GetPage(ana, Url)
                ' An id that does not resolve to a report repository must answer with a redirect
                ' instead of a page.
                Assert.Equal(302, r.Status)
                ' The redirect is followed with the same client, and only the start of the message
                ' is matched.
                Assert.Contains("Repositorio no v", Site.GetPage(ana, r.Location).Html)
            Next
        End Using
    End Sub
End Class
