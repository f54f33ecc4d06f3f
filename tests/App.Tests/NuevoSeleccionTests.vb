''' <summary>The "New" chooser creates an agenda item or opens the empty form.</summary>
<Collection("site")>
Public Class NuevoSeleccionTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    Private Function Elegir(login As String, opcion As String) As String
        Using http = Site.Client(login)
            Dim page = Site.GetPage(http, "WFNuevoSeleccion.aspx")
            ' The chooser posts the chosen row's id in ctrid with ev as event target; a valid
            ' choice answers 302 and the helper returns where it points.
            Dim r = Site.PostBack(http, "WFNuevoSeleccion.aspx", page.Html, New Dictionary(Of String, String) From {{"ctrid", opcion}}, "ev")
            Assert.Equal(302, r.Status)
            Return r.Location
        End Using
    End Function

    <Fact>
    Public Sub ChoosingAnActivitySavesItWithTheUserAsCreatorAndParticipant()
        Using http = Site.Client("luis")
            Dim page = Site.GetPage(http, "WFNuevoSeleccion.aspx")
            ' The TR ids are the options offered to luis; TR3 is a process that is not offered to
            ' him.
            For Each opcion In {"TRAgenda", "TREnvio", "TRReunion", "TRLlamada", "TRVisita", "TR1", "TR2"}
                Assert.Contains("id=""" & opcion & """", page.Html)
            Next
            Assert.DoesNotContain("id=""TR3""", page.Html)
        End Using
        ' TRAgenda stores the item at once, so the redirect carries a real id instead of Id=0.
        Dim m = Regex.Match(Elegir("luis", "TRAgenda"), "WFProceso\.aspx\?Id=(\d+)&navigate=1$")
        Assert.True(m.Success)
        Dim id = m.Groups(1).Value
        ' Creator and participant row both point at contract 3, the user who chose.
        Assert.Equal(3L, CLng(Site.DbScalar("SELECT IdCreador FROM Agenda WHERE Tipo = 1 AND Id = " & id)))
        Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE ContratoId = 3 AND IdAgenda = " & id)))
    End Sub

    <Fact>
    Public Sub EnabledTypesAndProcessesOpenTheEmptyFormWithoutSaving()
        Dim antes = CLng(Site.DbScalar("SELECT count(*) FROM Agenda"))
        ' Types and processes open an unsaved form with Id=0, the choice carried in TA and TP.
        Assert.EndsWith("WFProceso.aspx?Id=0&TA=2&navigate=1", Elegir("ana", "TREnvio"))
        Assert.EndsWith("WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1", Elegir("ana", "TR1"))
        ' A process that is not offered to the user opens nothing.
        Using http = Site.Client("luis")
            Dim page = Site.GetPage(http, "WFNuevoSeleccion.aspx")
            ' The refused option answers 200 without a redirect.
            Assert.Equal(200, Site.PostBack(http, "WFNuevoSeleccion.aspx", page.Html, New Dictionary(Of String, String) From {{"ctrid", "TR3"}}, "ev").Status)
        End Using
        ' None of the three choices added an Agenda row.
        Assert.Equal(antes, CLng(Site.DbScalar("SELECT count(*) FROM Agenda")))
    End Sub
End Class
