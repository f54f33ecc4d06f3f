''' <summary>J16, J17, J19: custom buttons, answers stored on save, the next-activity dialog, unread answers and jQuery UI's images.</summary>
<Collection("site")>
Public Class ProcesoExtrasTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    ''' <summary>POSTs JSON to one of ws/ajxproceso.ashx's methods; answers its JSON, unescaped.</summary>
    Private Shared Function Metodo(http As HttpClient, nombre As String, json As String) As String
        Return Regex.Unescape(http.PostAsync("ws/ajxproceso.ashx?m=" & nombre, New StringContent(json, Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result)
    End Function

    ''' <summary>ana's new item of the kind given (with a project), saved; returns its id.</summary>
    Private Function Nueva(ana As HttpClient, tipo As String) As String
        Dim url = "WFProceso.aspx?Id=0&" & tipo & "&navigate=1"
        Dim page = Site.GetPage(ana, url)
        Metodo(ana, "autocompleteProyecto_Select", "{""identif"":""WFProceso0"",""value"":""1""}")
        Dim r = Site.PostBack(ana, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Extras"}}, "guardar")
        Return Regex.Match(r.Location, "Id=(\d+)").Groups(1).Value
    End Function

    <Fact>
    Public Sub ACustomButtonsStateShowsInTheHeaderAndTheNextSaveKeepsIt()
        Using ana = Site.Client("ana")
            Dim id = Nueva(ana, "TA=1")
            Dim url = "WFProceso.aspx?Id=" & id & "&navigate=1"
            Dim r = Site.PostBack(ana, url, Site.GetPage(ana, url).Html, Nothing, "cabctrlcustom1000")
            Assert.Matches("id=""SelDatosActiv_Estado""[^>]*value=""En curso""", r.Html)
            Assert.Equal(302, Site.PostBack(ana, url, r.Html, Nothing, "guardar").Status)
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT EstadoActividad FROM Agenda WHERE Id = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub AnAsynchronousCustomButtonRunsThroughTheHandlerWithTheFormsValues()
        Site.DbScalar("UPDATE CatalogBoton SET Asincrono = 1 WHERE IdTipo = 1000")
        Site.DbScalar("INSERT INTO Opcion (Clave, Visible, Habilitado) VALUES ('CONFIG_FORM_BOTONES_ASINCRONOS', 1, 1)")
        Try
            Using ana = Site.Client("ana")
                Dim id = Nueva(ana, "TA=5&TP=1")
                Dim page = Site.GetPage(ana, "WFProceso.aspx?Id=" & id & "&navigate=1").Html
                Assert.Contains("cfdbuttonOnClickAsincrono(&#39;cabctrlcustom1000&#39;,GetFormCF_vacaciones_peticion); return false;", page)
                Assert.Contains("function GetFormCF_vacaciones_peticion(){return {'desde':$('#CF_vacaciones_peticion_Campo_desde').val(),", page)
                Assert.Equal("{""d"":""La actividad está en curso""}", Metodo(ana, "cfdbuttonOnClickAsincrono", "{""identif"":""WFProceso" & id & """,""boton"":""cabctrlcustom1000"",""formulario"":""{\""dias\"":\""3\""}""}"))
                Assert.Equal(1L, CLng(Site.DbScalar("SELECT EstadoActividad FROM Agenda WHERE Id = " & id)))
            End Using
        Finally
            Site.DbScalar("UPDATE CatalogBoton SET Asincrono = 0 WHERE IdTipo = 1000")
            Site.DbScalar("DELETE FROM Opcion WHERE Clave = 'CONFIG_FORM_BOTONES_ASINCRONOS'")
        End Try
    End Sub

    <Fact>
    Public Sub AnAnswerStoredByTheSaveOrFromThePrintViewReachesTheOthersAsUnread()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim id = Nueva(ana, "TA=1")
            Dim url = "WFProceso.aspx?Id=" & id & "&navigate=1"
            Site.DbScalar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Visto) VALUES (" & id & ", 3, 1), (" & id & ", 1, 1)")
            Dim vistos = "SELECT group_concat(ContratoId || ':' || Visto) FROM (SELECT * FROM AgendaTrabajo WHERE IdAgenda = " & id & " ORDER BY ContratoId)"
            Site.DbScalar("UPDATE Opcion SET Habilitado = 0 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
            Try
                ' luis replies to the creator: the dialog hands the text and its choice to the page, the save stores it.
                Dim page = Site.GetPage(luis, url).Html
                Assert.Contains("AsncRespuestas('WFProceso" & id & "',$('#WUCResponder_respuesta').val(),false,true); return;", page)
                Metodo(luis, "AsncRespuestas", "{""identif"":""WFProceso" & id & """,""r"":""Al creador"",""t"":false,""c"":true}")
                Site.PostBack(luis, url, page, New Dictionary(Of String, String) From {{"WUCResponderajx", "Al creador"}}, "guardar")
                Assert.Equal("1:1,2:0,3:1", CStr(Site.DbScalar(vistos)))
            Finally
                Site.DbScalar("UPDATE Opcion SET Habilitado = 1 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
            End Try
            Site.DbScalar("UPDATE AgendaTrabajo SET Visto = 1 WHERE IdAgenda = " & id)
            Dim print = "WFProcesoPrint.aspx?id=" & id
            Site.PostBack(luis, print, Site.GetPage(luis, print).Html, New Dictionary(Of String, String) From {{"WFProcesoPrintRespuesta", "Desde la impresión"}}, "ProcesoPrint_BtnResponder")
            Assert.Equal("1:0,2:0,3:1", CStr(Site.DbScalar(vistos)))
        End Using
    End Sub

    <Fact>
    Public Sub AnInvalidDateForTheNextActivityGetsThePagesDateMessageAndCreatesNothing()
        Using ana = Site.Client("ana")
            Dim id = Nueva(ana, "TA=1")
            Site.GetPage(ana, "WFProceso.aspx?Id=" & id & "&navigate=1")
            Dim antes = CLng(Site.DbScalar("SELECT count(*) FROM Agenda"))
            Assert.Equal("{""d"":""Error: La fecha no es válida""}", Metodo(ana, "NuevaActividadSiguiente", "{""identif"":""WFProceso" & id & """,""fecha"":""32/13/2026"",""hora"":""10:00"",""duracion"":""01:00"",""tipo"":""1"",""tipoProceso"":"""",""asunto"":""Mala fecha"",""copiarParticipantes"":true}"))
            Assert.Equal(antes, CLng(Site.DbScalar("SELECT count(*) FROM Agenda")))
        End Using
    End Sub

    <Fact>
    Public Sub UnreadAnswersHaveARuleInTheSitesStylesheet()
        Using ana = Site.Client("ana")
            Assert.Matches("\.sinleer\s*\{[^}]+\}", Site.GetPage(ana, "Estilos/Estilos.css").Html)
        End Using
    End Sub

    <Fact>
    Public Sub JQueryUIsIconsAreServedBesideItsStylesheet()
        Using ana = Site.Client("ana")
            Dim r = ana.GetAsync("JsLibs/jquery-ui/images/ui-icons_444444_256x240.png").Result
            Assert.Equal(200, CInt(r.StatusCode))
            Assert.Equal("image/png", r.Content.Headers.ContentType.MediaType)
        End Using
    End Sub
End Class
