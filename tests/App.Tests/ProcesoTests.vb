''' <summary>The activity / process page opens, creates and saves items, and the rules they rest on.</summary>
<Collection("site")>
Public Class ProcesoTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    Private Shared Function Campo(html As String, id As String) As String
        ' Like the start page tests' lookup but by id: header and phase fields are found by their
        ' rendered id, and Nothing means no input with that id, as when a field is shown as text.
        Dim m = Regex.Match(html, "<input\b[^>]*\bid=""" & id & """[^>]*>")
        If Not m.Success Then Return Nothing
        Dim a = SiteFixture.Attributes(m.Value)
        Return If(a.ContainsKey("value"), a("value"), "")
    End Function

    ''' <summary>Picks a project for the page's unsaved item as the autocomplete does.</summary>
    Private Shared Sub ElegirProyecto(http As HttpClient, sesion As String, proyecto As String)
        ' Sends the JSON the project autocomplete sends; identif is the page's session key,
        ' WFProceso followed by the item id (WFProceso0 for an unsaved item), and the answer
        ' {"d":""} means the pick was taken.
        Dim r = http.PostAsync("ws/ajxproceso.ashx?m=autocompleteProyecto_Select",
                               New StringContent("{""identif"":""" & sesion & """,""value"":""" & proyecto & """}", Encoding.UTF8, "application/json")).Result
        Assert.Equal("{""d"":""""}", r.Content.ReadAsStringAsync().Result)
    End Sub

    ''' <summary>
    ''' Posts the page back with a toolbar button; guardar saves, while other tests pass refrescar,
    ''' suprimir or guardarSalir.
    ''' </summary>
    Private Function Guardar(http As HttpClient, url As String, html As String, campos As Dictionary(Of String, String), Optional boton As String = "guardar") As (Status As Integer, Html As String, Location As String)
        Return Site.PostBack(http, url, html, campos, boton)
    End Function

    ''' <summary>Creates an item through the page (Id=0&amp;TA=..) with a project; returns its page's URL.</summary>
    Private Function Crear(http As HttpClient, url As String, campos As Dictionary(Of String, String)) As String
        ' The page has to be loaded first so the project picked next lands in that page's session
        ' under WFProceso0.
        Dim page = Site.GetPage(http, url)
        ElegirProyecto(http, "WFProceso0", "1")
        Dim r = Guardar(http, url, page.Html, campos)
        ' A stored item answers 302 to its own page.
        Assert.Equal(302, r.Status)
        ' Only the part from WFProceso.aspx on is kept, so the result works as a relative URL like
        ' the others used here.
        Return r.Location.Substring(r.Location.LastIndexOf("WFProceso.aspx", StringComparison.Ordinal))
    End Function

    ''' <summary>Puts the seed meeting back as the activity list's tests expect it (a save moves its last action to today).</summary>
    Private Sub Restaurar1002()
        Site.DbScalar("UPDATE Agenda SET Fecha = '2024-03-05 11:30:00', Asunto = 'Reunión de seguimiento de flota', FUltAcc = '202403051130' WHERE Id = 1002")
    End Sub

    <Fact>
    Public Sub AParticipantOpensTheProcessInItsPhaseWithTheFormEditableAndItIsMarkedSeen()
        ' Visto is reset first, so only the visit itself can set it back to 1.
        Site.DbScalar("UPDATE AgendaTrabajo SET Visto = 0 WHERE IdAgenda = 1005")
        Using http = Site.Client("ana")
            Dim page = Site.GetPage(http, "WFProceso.aspx?Id=1005&navigate=1")
            Assert.Equal(200, page.Status)
            ' The heading joins subject, process and phase.
            Assert.Contains("Vacaciones de verano: Solicitud de vacaciones/Petición", page.Html)
            Assert.Equal("06/03/2024", Campo(page.Html, "TFecha"))
            Assert.Equal("Vacaciones de verano", Campo(page.Html, "TAsunto"))
            ' A field of the phase form is an input, so the form is editable for this participant.
            Assert.Equal("01/08/2024", Campo(page.Html, "CF_vacaciones_peticion_Campo_desde"))
            Assert.Contains(">Enviar a aprobaci&#243;n<", page.Html)
            ' The participants counter shows 1.
            Assert.Matches("<span>Participantes</span><span class="" contador[^""]*"">1<", page.Html)
        End Using
        ' The visit marked ana's row as seen.
        Assert.Equal(1L, CLng(Site.DbScalar("SELECT Visto FROM AgendaTrabajo WHERE IdAgenda = 1005 AND ContratoId = 2")))
        Assert.True(CLng(Site.DbScalar("SELECT count(*) FROM Auditoria WHERE Objeto = 'Proceso' AND IdObjeto = '1005' AND Accion = 4")) > 0)
    End Sub

    <Fact>
    Public Sub DateAndTimeShowInEachUsersTimeZone()
        ' Try/Finally puts 1002 back even when an assertion fails, since the list tests expect it
        ' as seeded.
        Try
            Using ana = Site.Client("ana"), luis = Site.Client("luis")
                Dim enMadrid = Site.GetPage(ana, "WFProceso.aspx?Id=1002&navigate=1").Html
                Dim enMexico = Site.GetPage(luis, "WFProceso.aspx?Id=1002&navigate=1").Html
                ' The stored 11:30 shows as 11:30 for ana and 04:30 for luis, seven hours apart.
                Assert.Equal("11:30", Campo(enMadrid, "THoraHM"))
                Assert.Equal("04:30", Campo(enMexico, "THoraHM"))
                Assert.Equal("01:30", Campo(enMexico, "TDurEstimadaHM"))
                ' Saved from Mexico, the time is stored back in the system's zone.
                Dim r = Guardar(luis, "WFProceso.aspx?Id=1002&navigate=1", enMexico, New Dictionary(Of String, String) From {{"THoraHM", "05:00"}})
                Assert.Equal(302, r.Status)
            End Using
            ' luis's 05:00 plus the same seven hours gives 12:00 in storage.
            Assert.Equal("2024-03-05 12:00:00", CStr(Site.DbScalar("SELECT Fecha FROM Agenda WHERE Id = 1002")))
        Finally
            Restaurar1002()
        End Try
    End Sub

    <Fact>
    Public Sub WhoMayOpenAnItemFollowsParticipationAndTheIncorporateSetting()
        Using luis = Site.Client("luis"), admin = Site.Client("admin")
            ' never: a user who takes no part is sent away with the message.
            Dim r = Site.GetPage(luis, "WFProceso.aspx?Id=1005&navigate=1")
            Assert.Equal(302, r.Status)
            ' The refusal message is read from the start page the redirect leads to.
            Assert.Contains("no se encuentra o está deshabilitado", Site.GetPage(luis, "WFInicioform.aspx").Html)
            ' The super-administrator opens any item without being added.
            Assert.Equal(200, Site.GetPage(admin, "WFProceso.aspx?Id=1005&navigate=1").Status)
            ' Opening the item did not add admin as a participant.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE IdAgenda = 1005 AND ContratoId = 1")))
            ' ask: the user is added, and sees the form of a phase that someone else holds read-only.
            Site.DbScalar("UPDATE Configuracion SET Valor2 = 'ask' WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            ' The Finally sets the setting back to never, which the other tests take as the
            ' default.
            Try
                Dim page = Site.GetPage(luis, "WFProceso.aspx?Id=1005&navigate=1")
                Assert.Equal(200, page.Status)
                ' The phase is held by someone else, so the field is no input; its value shows in
                ' an element carrying the field's id.
                Assert.Null(Campo(page.Html, "CF_vacaciones_peticion_Campo_desde"))
                Assert.Contains("id=""CF_vacaciones_peticion_Campo_desde"">01/08/2024<", page.Html)
            Finally
                Site.DbScalar("UPDATE Configuracion SET Valor2 = 'never' WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            End Try
            ' Under ask the visit added luis to 1005; that row is deleted at the end of the test.
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE IdAgenda = 1005 AND ContratoId = 3")))
            ' Unset: nobody is added, and the item loads without an error before the refusal.
            Site.DbScalar("UPDATE Configuracion SET Valor2 = NULL WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            Try
                ' With the setting unset luis is still refused with a 302.
                Assert.Equal(302, Site.GetPage(luis, "WFProceso.aspx?Id=1006&navigate=1").Status)
                ' No ERROR log row from loading 1006 shows the unset setting was handled while
                ' loading, before the refusal.
                Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM Log WHERE Tipo = 'ERROR' AND Origen LIKE 'CargarAgenda(1006)%'")))
            Finally
                Site.DbScalar("UPDATE Configuracion SET Valor2 = 'never' WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            End Try
        End Using
        ' Removes the participant row added under ask, leaving 1005's participants as seeded.
        Site.DbScalar("DELETE FROM AgendaTrabajo WHERE IdAgenda = 1005 AND ContratoId = 3")
    End Sub

    <Fact>
    Public Sub ANewSendingIsStoredOnlyByItsFirstSaveWhichOpensItsId()
        ' Counted first, so the next check shows that opening the new form stores no row.
        Dim antes = CLng(Site.DbScalar("SELECT count(*) FROM Agenda"))
        Using http = Site.Client("ana")
            Dim url = "WFProceso.aspx?Id=0&TA=2&navigate=1"
            Dim page = Site.GetPage(http, url)
            Assert.Equal(200, page.Status)
            Assert.Equal(antes, CLng(Site.DbScalar("SELECT count(*) FROM Agenda")))
            ' A sending needs a project.
            Dim sinProyecto = Guardar(http, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Envío de muestras"}})
            ' The refused save answers with the page and its message, and stores nothing.
            Assert.Contains("Es necesario seleccionar un proyecto", sinProyecto.Html)
            ' The project is picked into the same session key, so posting the refused page again
            ' carries it.
            ElegirProyecto(http, "WFProceso0", "2")
            ' The refused answer's HTML is posted, keeping the state of that attempt.
            Dim r = Guardar(http, url, sinProyecto.Html, New Dictionary(Of String, String) From {{"TAsunto", "Envío de muestras"}, {"CF_agenda_datos$Campo_descripcion", "Tres cajas"}})
            Assert.Equal(302, r.Status)
            Dim id = Regex.Match(r.Location, "WFProceso\.aspx\?Id=(\d+)&navigate=1$").Groups(1).Value
            ' Subject, description, project 2 and creator contract 2 are joined in one scalar.
            Assert.Equal("Envío de muestras|Tres cajas|2|2", CStr(Site.DbScalar("SELECT Asunto || '|' || Descripcion || '|' || IdProyecto || '|' || IdCreador FROM Agenda WHERE Tipo = 2 AND Id = " & id)))
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE ContratoId = 2 AND IdAgenda = " & id)))
            Dim abierto = Site.GetPage(http, r.Location)
            Assert.Equal("Envío de muestras", Campo(abierto.Html, "TAsunto"))
            ' The confirmation appears on the page the redirect opens.
            Assert.Contains("Se han guardado los datos", abierto.Html)
        End Using
        ' A first save that fails says why, and the next one stores the item.
        Site.DbScalar("CREATE TRIGGER FallaAlGuardar BEFORE INSERT ON AgendaTrabajo WHEN (SELECT Asunto FROM Agenda WHERE Id = NEW.IdAgenda) = 'Envío fallido' BEGIN SELECT RAISE(ABORT, 'Participantes no disponibles'); END")
        Using http = Site.Client("ana")
            Dim url = "WFProceso.aspx?Id=0&TA=2&navigate=1"
            Dim page = Site.GetPage(http, url)
            ElegirProyecto(http, "WFProceso0", "2")
            ' The project is set, so this save fails only through the trigger, and its message is
            ' shown on the page.
            Dim fallido = Guardar(http, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Envío fallido"}})
            ' The trigger is dropped before the first assertion, so a failing assertion cannot
            ' leave it behind for other tests.
            Site.DbScalar("DROP TRIGGER FallaAlGuardar")
            Assert.Contains("Participantes no disponibles", fallido.Html)
            ' The retry posts the failed attempt's page unchanged and is stored.
            Assert.Equal(302, Guardar(http, url, fallido.Html, Nothing).Status)
            ' Exactly one participant row exists for that subject: the retry wrote it once.
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo t JOIN Agenda a ON a.Id = t.IdAgenda WHERE a.Asunto = 'Envío fallido'")))
        End Using
    End Sub

    <Fact>
    Public Sub ANewProcessStartsInItsFirstPhaseWithItsFormDataAndAMacroPresetsANewItem()
        Using http = Site.Client("ana")
            ' macro=1 presets the subject and client text of a new item without storing it.
            Dim macro = Site.GetPage(http, "WFProceso.aspx?Id=0&TA=2&macro=1&navigate=1")
            Assert.Equal("Envío de documentación a Talleres Norte", Campo(macro.Html, "TAsunto"))
            Assert.Equal("Talleres Norte - Renovación de flota", Campo(macro.Html, "TxtListCliente"))
            Dim url = "WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1"
            Dim page = Site.GetPage(http, url)
            ' The first phase of the process opens on the unsaved item.
            Assert.Contains("Solicitud de vacaciones/Petición", page.Html)
            ElegirProyecto(http, "WFProceso0", "1")
            ' Phase fields are posted with '$' in their names, while their rendered ids use '_'.
            Dim r = Guardar(http, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Puente de mayo"}, {"CF_vacaciones_peticion$Campo_desde", "01/05/2025"}})
            Assert.Equal(302, r.Status)
            Dim id = Regex.Match(r.Location, "Id=(\d+)").Groups(1).Value
            ' The new process starts in process 1, phase 1.
            Assert.Equal("1|1", CStr(Site.DbScalar("SELECT CatalogProcesoId || '|' || CatalogFaseId FROM Proceso WHERE IdAgenda = " & id)))
            ' The phase form's value is stored in ProcesoDatos under the item's id.
            Assert.Equal("01/05/2025", CStr(Site.DbScalar("SELECT Desde FROM ProcesoDatos WHERE Id = " & id)))
            ' The creator, contract 2, holds the first phase.
            Assert.Equal(2L, CLng(Site.DbScalar("SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub SavingWritesTheHeaderAndThePhaseFormAndRefreshDiscardsChanges()
        Using http = Site.Client("ana")
            Dim url = Crear(http, "WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Semana santa"}})
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            Dim page = Site.GetPage(http, url)
            ' The refresh posts a changed subject but only redirects; the stored subject stays.
            Dim refresco = Guardar(http, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "No se guarda"}}, "refrescar")
            Assert.Equal(302, refresco.Status)
            Assert.Equal("Semana santa", CStr(Site.DbScalar("SELECT Asunto FROM Agenda WHERE Id = " & id)))
            ' The page is read again after the redirect so the next post carries its current
            ' state.
            page = Site.GetPage(http, url)
            Dim r = Guardar(http, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Semana santa en familia"}, {"CF_vacaciones_peticion$Campo_motivo", "Familia"}})
            Assert.Equal(302, r.Status)
            Dim abierto = Site.GetPage(http, url)
            Assert.Equal("Semana santa en familia", Campo(abierto.Html, "TAsunto"))
            ' motivo is rendered as a textarea, so its value is matched as the element's text.
            Assert.Matches(">\s*Familia</textarea>", abierto.Html)
        End Using
    End Sub

    <Fact>
    Public Sub ASaveOverAnotherUsersNewerSaveIsRefusedWithTheConcurrentChangeMessage()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim url = "WFProceso.aspx?Id=1002&navigate=1"
            Dim deLuis = Site.GetPage(luis, url)
            ' Waits just over a second so the two loads fall in different seconds, luis's being
            ' the older one.
            Threading.Thread.Sleep(1100)
            Dim deAna = Site.GetPage(ana, url)
            Assert.Equal(302, Guardar(ana, url, deAna.Html, New Dictionary(Of String, String) From {{"TAsunto", "Cambio de Ana"}}).Status)
            ' luis posts the page loaded before ana's save; the answer is still a redirect, but to
            ' a page with the concurrent-change message.
            Dim r = Guardar(luis, url, deLuis.Html, New Dictionary(Of String, String) From {{"TAsunto", "Cambio de Luis"}})
            Assert.Equal(302, r.Status)
            Assert.Contains("modificados simultáneamente", Site.GetPage(luis, r.Location).Html)
        End Using
        ' ana's subject is the one kept.
        Assert.Equal("Cambio de Ana", CStr(Site.DbScalar("SELECT Asunto FROM Agenda WHERE Id = 1002")))
        Restaurar1002()
    End Sub

    <Fact>
    Public Sub OnlyTheCreatorOrTheSuperAdministratorMayDeleteAndDeletingLeavesWithAMessage()
        Using ana = Site.Client("ana")
            ' ana is not 1002's creator, so no delete button is rendered for her.
            Assert.DoesNotContain("name=""suprimir""", Site.GetPage(ana, "WFProceso.aspx?Id=1002&navigate=1").Html)
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Para borrar"}})
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            Dim page = Site.GetPage(ana, url)
            ' ana created this item, so her delete goes through.
            Dim r = Guardar(ana, url, page.Html, Nothing, "suprimir")
            Assert.Equal(302, r.Status)
            ' The deletion message shows on the start page.
            Assert.Contains("La actividad ha sido eliminada", Site.GetPage(ana, "WFInicioform.aspx").Html)
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM Agenda WHERE Id = " & id)))
            ' The item's participant rows are gone with it.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE IdAgenda = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAndLeaveAndCancelGoBackToThePageVisitedBefore()
        Using ana = Site.Client("ana")
            ' Visiting the record form first makes it the page to go back to.
            Site.GetPage(ana, "WFInicioform.aspx?id=1&value=1")
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Para salir"}})
            Dim page = Site.GetPage(ana, url)
            Dim r = Guardar(ana, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "Guardado al salir"}}, "guardarSalir")
            Assert.Equal(302, r.Status)
            ' Save-and-leave stores the subject and returns to that page.
            Assert.EndsWith("WFInicioform.aspx?id=1&value=1", r.Location)
            page = Site.GetPage(ana, url)
            ' Cancel is an image button, posted by its coordinates with Nothing as target; the
            ' changed subject is dropped.
            Dim cancelar = Site.PostBack(ana, url, page.Html, New Dictionary(Of String, String) From {{"TAsunto", "No se guarda"}, {"WFProceso_ImageButtonCabecera_Cancelar.x", "1"}, {"WFProceso_ImageButtonCabecera_Cancelar.y", "1"}}, Nothing)
            Assert.EndsWith("WFInicioform.aspx?id=1&value=1", cancelar.Location)
        End Using
        ' Only the subject saved on leaving exists; the cancelled one never got stored.
        Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM Agenda WHERE Asunto = 'Guardado al salir'")))
    End Sub
#Region "Advancing through a branch"
    ''' <summary>ana's new vacation request of the days given; returns its page's URL.</summary>
    Private Function NuevaPeticion(ana As HttpClient, dias As String) As String
        ' The day count goes into the phase form's dias field, which the branch rules in these
        ' tests check.
        Return Crear(ana, "WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Petición de " & dias & " días"}, {"CF_vacaciones_peticion$Campo_dias", dias}})
    End Function

    ''' <summary>Clicks a branch as the branch bar does: its id in INFO_BIFURCACION_ID, then the save button.</summary>
    Private Function Avanzar(http As HttpClient, url As String, bifurcacion As String, Optional campos As Dictionary(Of String, String) = Nothing) As (Status As Integer, Html As String, Location As String)
        ' Caller fields are copied over this dictionary afterwards, so a caller's
        ' INFO_BIFURCACION_ID would replace the one given.
        Dim todos As New Dictionary(Of String, String) From {{"INFO_BIFURCACION_ID", bifurcacion}}
        If campos IsNot Nothing Then
            For Each c In campos
                todos(c.Key) = c.Value
            Next
        End If
        ' The page is fetched fresh each time, so the post carries the item's current phase and
        ' form.
        Return Site.PostBack(http, url, Site.GetPage(http, url).Html, todos, "TabButtonGuardar_pButton")
    End Function

    Private Function Fase(url As String) As Long
        ' Takes the item id from any text holding Id=n, a full URL or just "Id=1020", and reads
        ' the item's current phase.
        Return CLng(Site.DbScalar("SELECT CatalogFaseId FROM Proceso WHERE IdAgenda = " & Regex.Match(url, "Id=(\d+)").Groups(1).Value))
    End Function

    <Fact>
    Public Sub AdvancingMovesTheProcessToTheBranchsPhaseWithItsHolderAndHistory()
        Using ana = Site.Client("ana"), admin = Site.Client("admin")
            Dim url = NuevaPeticion(ana, "5")
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            ' Branch 1 moves the request from phase 1 to phase 2.
            Dim r = Avanzar(ana, url, "1")
            Assert.Equal(302, r.Status)
            Assert.Equal(2L, Fase(url))
            ' The history row: from phase 1 to 2 by branch 1, done by contract 2.
            Assert.Equal("1|2|1|2", CStr(Site.DbScalar("SELECT CatalogFaseId || '|' || CatalogFaseDestinoId || '|' || IdBifurcacion || '|' || ContratoId FROM ProcesoHistorico WHERE IdAgenda = " & id)))
            ' Phase 2 is held by contract 1, admin.
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = " & id)))
            Dim deAna = Site.GetPage(ana, r.Location)
            Assert.Contains("La petición se ha enviado a aprobación", deAna.Html)
            Assert.Contains("Solicitud de vacaciones/Aprobaci", deAna.Html)
            ' ana no longer holds the phase: her page has no input for the approval observations,
            ' while admin's has it along with a link to consult the request form.
            Assert.DoesNotContain("name=""CF_vacaciones_aprobacion$Campo_observaciones""", deAna.Html)
            Dim deAdmin = Site.GetPage(admin, url)
            Assert.Contains("name=""CF_vacaciones_aprobacion$Campo_observaciones""", deAdmin.Html)
            Assert.Contains("WFFormulario.aspx?form=vacaciones.peticion&amp;id=" & id, deAdmin.Html)
            ' A branch that closes its transaction with the action's results keeps an advance whose action gives none.
            Site.DbScalar("UPDATE CatalogBifurcacion SET ModoTransaccion = 1 WHERE Id = 1")
            Try
                Dim otra = NuevaPeticion(ana, "3")
                Assert.Equal(302, Avanzar(ana, otra, "1").Status)
                Assert.Equal(2L, Fase(otra))
            Finally
                Site.DbScalar("UPDATE CatalogBifurcacion SET ModoTransaccion = 0 WHERE Id = 1")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ARuleOnTheFormRefusesTheBranchWithItsValidationMessage()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "20")
            Dim r = Avanzar(ana, url, "1")
            ' The refusal answers 200 with the page, not a redirect.
            Assert.Equal(200, r.Status)
            Assert.Contains("No se pueden pedir más de 15 días seguidos", r.Html)
            ' The phase stays 1.
            Assert.Equal(1L, Fase(url))
        End Using
    End Sub

    <Fact>
    Public Sub AMissingFieldFailsTheBranchValidationAndASelectableRoleIsPickedInTheSelector()
        Using ana = Site.Client("ana")
            ' TP=2 is another process, whose branch 3 needs the client's CIF.
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=5&TP=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Alta de Ferretería Sur"}})
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            ' Branch 3 without the CIF is refused with the validation message.
            Assert.Contains("Falta el CIF del cliente", Avanzar(ana, url, "3").Html)
            Dim r = Avanzar(ana, url, "3", New Dictionary(Of String, String) From {{"CF_cliente_datos$Campo_cif", "B87654321"}})
            Assert.Equal(200, r.Status)
            ' With the CIF the branch needs a person of role 2: the page embeds the employee
            ' selector, whose address is HTML-decoded so &amp; becomes &.
            Dim selector = HttpUtility.HtmlDecode(Regex.Match(r.Html, "src=""\./(WFSelectorEmpleados\.aspx[^""]*)""").Groups(1).Value)
            ' The selector's address names the item id in identif and DatoEmpleado, and the hidden
            ' button that forces the postback once a person is picked.
            Assert.Equal("WFSelectorEmpleados.aspx?modo=5&identif=" & id & "_DELEGAR&campoforzarpostback=ButtonResultadoRollEmpleadoSeleccionable&DatoEmpleado=PROCESO_" & id & "_INTERCAMBIO&rol=2", selector)
            ' Phase 4 is already stored while the role waits for its person.
            Assert.Equal(4L, Fase(url))
            ' The selector offers the role's people; the one picked gets the new phase.
            Dim lista = Site.GetPage(ana, selector).Html
            ' The role offers two people, TR1 and TR3.
            Assert.Equal({"TR1", "TR3"}, Regex.Matches(lista, "id=""(TR\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray)
            ' The role's list has no way out to the user's area, on a postback either.
            Assert.DoesNotContain("name=""TabButtonMiArea""", lista)
            lista = Site.PostBack(ana, selector, lista, Nothing, "TabButtonBuscar").Html
            ' Searching, itself a postback, still renders no way out to the user's area.
            Assert.DoesNotContain("name=""TabButtonMiArea""", lista)
            ' The pick of 3 is posted to the selector page itself.
            Site.PostBack(ana, selector, lista, New Dictionary(Of String, String) From {{"HiddenIdSeleccionado", "3"}}, "BotonSeleccionar")
            ' The forced postback applies it: the process moves on to phase 5, held by contract 3.
            Assert.Equal(302, Site.PostBack(ana, url, r.Html, Nothing, "ButtonResultadoRollEmpleadoSeleccionable").Status)
            Assert.Equal(5L, Fase(url))
            Assert.Equal(3L, CLng(Site.DbScalar("SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub AMandatoryCommentOpensTheAnswerDialogAndTheAdvanceGoesOnWithIt()
        Using ana = Site.Client("ana"), admin = Site.Client("admin")
            Dim url = NuevaPeticion(ana, "3")
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            ' ana sends the request on to phase 2, held by admin.
            Avanzar(ana, url, "1")
            ' Branch 4 needs a comment, so the answer is 200 with the answer dialog opened through
            ' Hidden_IndicativoModal, and the phase is unchanged.
            Dim r = Avanzar(admin, url, "4")
            Assert.Equal(200, r.Status)
            Assert.Contains("id=""Hidden_IndicativoModal"" type=""hidden"" value=""DivResponder""", r.Html)
            Assert.Equal(2L, Fase(url))
            ' Answering in the dialog completes the advance, back to phase 1, with the text stored
            ' as admin's answer.
            Dim respondida = Site.PostBack(admin, url, r.Html, New Dictionary(Of String, String) From {{"WUCResponderActividad$TxtRespuesta", "Esas fechas no"}}, "WUCResponderActividad$ButtonAceptarRespuesta")
            Assert.Equal(302, respondida.Status)
            Assert.Equal(1L, Fase(url))
            Assert.Equal("Esas fechas no|1", CStr(Site.DbScalar("SELECT Texto || '|' || ContratoId FROM AgendaRespuesta WHERE IdAgenda = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub ABranchFormOpensOverThePhaseFormAndAdvancingFromItRunsTheAssigningRule()
        Using ana = Site.Client("ana"), admin = Site.Client("admin")
            Dim url = NuevaPeticion(ana, "2")
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            Avanzar(ana, url, "1")
            Dim page = Site.GetPage(admin, url)
            ' The branch's form button opens the branch form in a dialog; its field name has a
            ' generated prefix, so it is read from the page.
            Dim modal = Site.PostBack(admin, url, page.Html, New Dictionary(Of String, String) From {{"INFO_BIFURCACION_ID", "2"}}, "BTN_BIFURCACION_CAMBIARFORMULARIO_2")
            Dim campo = Regex.Match(modal.Html, "name=""([^""]*\$CF_vacaciones_resolucion\$Campo_resolucion)""").Groups(1).Value
            Assert.NotEqual("", campo)
            ' The dialog's post button advances from the branch form and runs the rule that
            ' assigns the result.
            Dim r = Site.PostBack(admin, url, modal.Html, New Dictionary(Of String, String) From {{campo, "Concedidas"}}, "BTN_BIFURCACION_CAMBIARFORMULARIO_POST_2")
            Assert.Equal(302, r.Status)
            Assert.Equal(3L, Fase(url))
            ' The assigning rule wrote Aprobado and the Dictamen text beside the resolution typed.
            Assert.Equal("Concedidas|1|¬Aprobada por dirección", CStr(Site.DbScalar("SELECT Resolucion || '|' || Aprobado || '|' || Dictamen FROM ProcesoDatos WHERE Id = " & id)))
            ' Phase 3 closes the process, so FechaFin is set.
            Assert.NotNull(Site.DbScalar("SELECT FechaFin FROM Proceso WHERE IdAgenda = " & id))
        End Using
    End Sub

    <Fact>
    Public Sub TheBranchActionsResultsTellTheUserAndRedirect()
        Using ana = Site.Client("ana")
            ' 1020 is a seeded item; branch 5's action answers with a redirect to the start page
            ' of record form 1.
            Dim r = Avanzar(ana, "WFProceso.aspx?Id=1020&navigate=1", "5")
            Assert.Equal(302, r.Status)
            Assert.EndsWith("WFInicioform.aspx?id=1", r.Location)
            ' The action's message shows on that page, and the process is in phase 6.
            Assert.Contains("Cliente dado de alta", Site.GetPage(ana, "WFInicioform.aspx?id=1").Html)
            Assert.Equal(6L, Fase("Id=1020"))
        End Using
    End Sub

    <Fact>
    Public Sub AConsultFormShowsTheItemsDataReadOnlyToItsParticipants()
        ' readonly=1 shows the fields as text; titulo is URL-encoded in the address and comes out
        ' HTML-encoded.
        Const Url = "WFFormulario.aspx?form=vacaciones.peticion&id=1005&identif=x&modo=page&readonly=1&cab=1&titulo=Consulta%20de%20la%20petici%C3%B3n&concambios=1"
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim page = Site.GetPage(ana, Url)
            Assert.Equal(200, page.Status)
            Assert.Contains(">Consulta de la petici&#243;n<", page.Html)
            Assert.Contains("id=""CF_vacaciones_peticion_Campo_desde"">01/08/2024<", page.Html)
            ' No input of the request form is rendered.
            Assert.DoesNotContain("<input name=""CF_vacaciones_peticion", page.Html)
            ' luis does not take part in 1005 and gets a 302.
            Assert.Equal(302, Site.GetPage(luis, Url).Status)
        End Using
    End Sub
#End Region
#Region "People"
    Private Shared Function Selector(html As String) As String
        ' Reads the embedded selector's address, HTML-decoded; it is "" when the page embeds none.
        Return HttpUtility.HtmlDecode(Regex.Match(html, "src=""\./(WFSelectorEmpleados\.aspx[^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Opens the selector's search tab and searches the text, as the user does.</summary>
    Private Function Buscar(http As HttpClient, url As String, texto As String) As (Status As Integer, Html As String, Location As String)
        ' Opens the search tab first, then posts the text with the hidden accept button; both
        ' posts go to the selector page itself.
        Dim pestania = Site.PostBack(http, url, Site.GetPage(http, url).Html, Nothing, "TabButtonBuscar")
        Return Site.PostBack(http, url, pestania.Html, New Dictionary(Of String, String) From {{"TextBoxBuscarDialog", texto}}, "HdnButtonAceptarBusqueda")
    End Function

    Private Function Participante(url As String, contrato As Integer) As Object
        ' Returns the raw Modo value as Object, so a missing participant row can be asserted as
        ' Nothing.
        Return Site.DbScalar("SELECT Modo FROM AgendaTrabajo WHERE IdAgenda = " & Regex.Match(url, "Id=(\d+)").Groups(1).Value & " AND ContratoId = " & contrato)
    End Function

    <Fact>
    Public Sub TheSelectorFindsBySurnameAndItsPickComesBackAsANotifiedParticipant()
        Using ana = Site.Client("ana")
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Con notificado"}})
            ' LinkButtonNuevoNotificado opens the selector in mode 8 inside the page's modal.
            Dim abierta = Site.PostBack(ana, url, Site.GetPage(ana, url).Html, Nothing, "LinkButtonNuevoNotificado")
            Dim sel = Selector(abierta.Html)
            Assert.StartsWith("WFSelectorEmpleados.aspx?modo=8&", sel)
            ' The modal is sized to 80% of height and width.
            Assert.Matches("id=""DivCapaModal""[^>]*style=""[^""]*height:80%;width:80%", abierta.Html)
            Dim encontrados = Buscar(ana, sel, "Pérez")
            ' The search by surname finds only TR3.
            Assert.Equal({"TR3"}, Regex.Matches(encontrados.Html, "id=""(TR\d+)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray)
            Dim elegido = Site.PostBack(ana, sel, encontrados.Html, New Dictionary(Of String, String) From {{"HiddenIdSeleccionado", "3"}}, "BotonSeleccionar")
            ' Picking sets SwichOff to 1 in the selector's answer.
            Assert.Contains("id=""SwichOff"" type=""hidden"" value=""1""", elegido.Html)
            ' The page's hidden result button, posted with the page as first opened, adds the pick
            ' to the list as a notified person.
            Dim lista = Site.PostBack(ana, url, abierta.Html, Nothing, "ButtonResultadoAniadirParticipante")
            Assert.Matches("Luis P&#233;rez</td><td>Notificado", lista.Html)
            Assert.Equal(302, Site.PostBack(ana, url, lista.Html, Nothing, "guardar").Status)
            ' A notified participant is stored with Modo 1; the next test gets 0 for a plain
            ' participant.
            Assert.Equal(1L, CLng(Participante(url, 3)))
        End Using
    End Sub

    <Fact>
    Public Sub AParticipantAddedByAutocompleteIsStoredByTheSave()
        Using ana = Site.Client("ana")
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Con participante"}})
            Dim page = Site.GetPage(ana, url)
            Dim sesion = "WFProceso" & Regex.Match(url, "Id=(\d+)").Groups(1).Value
            ' The search goes to the page's autocomplete web method under its session key.
            Dim busqueda = http_Post(ana, "WFProceso_autocompletePartUiSearch", "{""identif"":""" & sesion & """,""query"":""Pér""}")
            Assert.Contains("Luis Pérez (Técnico)", busqueda)
            ' modo 0 picks the person as a plain participant.
            Assert.Equal("{""d"":""""}", http_Post(ana, "WFProceso_autocompletePartUiSelected", "{""identif"":""" & sesion & """,""value"":""3"",""modo"":""0""}"))
            Dim lista = Site.PostBack(ana, url, page.Html, Nothing, "ButtonResultadoAniadirParticipante")
            Assert.Matches("Luis P&#233;rez</td><td>Participante", lista.Html)
            ' Before the save the participant exists only in the page: no row yet.
            Assert.Null(Participante(url, 3))
            Site.PostBack(ana, url, lista.Html, Nothing, "guardar")
            ' The save stores the row with Modo 0.
            Assert.Equal(0L, CLng(Participante(url, 3)))
        End Using
    End Sub

    Private Shared Function http_Post(http As HttpClient, metodo As String, json As String) As String
        ' Builds the handler's address with the method name in m.
        Return Herramienta(http, "ws/ajxproceso.ashx?m=" & metodo, json)
    End Function

    <Fact>
    Public Sub OnlyWhoDoesNotHoldThePhaseMayAssumeItAndAssumingStoresTheNotice()
        Using ana = Site.Client("ana"), admin = Site.Client("admin")
            Dim url = NuevaPeticion(ana, "4")
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            Dim deAna = Site.GetPage(ana, url).Html
            ' ana holds the phase, so she may delegate but not assume.
            Assert.DoesNotContain("AsumirActividad(", deAna)
            Assert.Contains("name=""BotonBifurcacionDelegar""", deAna)
            Dim deAdmin = Site.GetPage(admin, url).Html
            Assert.Contains("AsumirActividad(", deAdmin)
            ' admin does not hold it, so admin may assume but not delegate.
            Assert.DoesNotContain("name=""BotonBifurcacionDelegar""", deAdmin)
            ' Assuming moves the phase to contract 1 and stores a notice among the answers.
            Assert.Equal(302, Site.PostBack(admin, url, deAdmin, Nothing, "ButtonAsumirActividad").Status)
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = " & id)))
            Assert.Contains("ha asumido el control", CStr(Site.DbScalar("SELECT Texto FROM AgendaRespuesta WHERE ContratoId = 1 AND IdAgenda = " & id)))
            ' The notice shows on the item's page.
            Assert.Contains("Admin Sistema ha asumido el control de la fase", Site.GetPage(admin, url).Html)
        End Using
    End Sub

    <Fact>
    Public Sub DelegatingHandsThePhaseToThePersonPicked()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "6")
            Dim id = Regex.Match(url, "Id=(\d+)").Groups(1).Value
            Dim page = Site.GetPage(ana, url).Html
            ' The pick is sent with modo D for the delegation.
            Assert.Equal("{""d"":""""}", http_Post(ana, "WFProceso_autocompletePartUiSelected", "{""identif"":""WFProceso" & id & """,""value"":""3"",""modo"":""D""}"))
            ' The hidden delegate button applies the pick: contract 3 holds the phase and is added
            ' as a participant.
            Assert.Equal(302, Site.PostBack(ana, url, page, Nothing, "ButtonResultadoSelectorEmpleadosDelegar").Status)
            Assert.Equal(3L, CLng(Site.DbScalar("SELECT ContratoId FROM ProcesoContrato WHERE IdAgenda = " & id)))
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE ContratoId = 3 AND IdAgenda = " & id)))
            ' The stored notice names the person picked.
            Assert.Contains("ha delegado el control exclusivo de la fase a%]Luis Pérez", CStr(Site.DbScalar("SELECT Texto FROM AgendaRespuesta WHERE IdAgenda = " & id)))
        End Using
    End Sub

    <Fact>
    Public Sub GroupsAreCreatedFilledEmptiedAndDeletedButFavouritesStay()
        ' The selector opened on its own page, in mode 1, with a test identif.
        Const Sel = "WFSelectorEmpleados.aspx?modo=1&identif=grupos&DatoEmpleado=PRUEBA_GRUPOS&campoforzarpostback=x"
        Using ana = Site.Client("ana")
            Dim encontrados = Buscar(ana, Sel, "Pérez")
            ' Picking 3 keeps it as the person chosen for later openings of the selector.
            Site.PostBack(ana, Sel, encontrados.Html, New Dictionary(Of String, String) From {{"HiddenIdSeleccionado", "3"}}, "BotonSeleccionar")
            ' Opened again, luis is the person chosen.
            Dim page = Site.PostBack(ana, Sel, Site.GetPage(ana, Sel).Html, Nothing, "TabButtonMisGrupos").Html
            ' Creates the group on the groups tab.
            page = Site.PostBack(ana, Sel, page, New Dictionary(Of String, String) From {{"TextBoxNombreNuevoGrupo", "Guardias"}}, "HdnButtonNuevoGrupo").Html
            ' The new group's id is read from GrupoContrato by name and owner contract 2.
            Dim grupo = CStr(Site.DbScalar("SELECT Id FROM GrupoContrato WHERE Nombre = 'Guardias' AND IdContrato = 2"))
            ' Adds the chosen person to the group.
            page = Site.PostBack(ana, Sel, page, New Dictionary(Of String, String) From {{"HiddenDropDownListGruposSelected", grupo}}, "ButtonAniadirAlGrupo").Html
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM GrupoContratoMiembro WHERE ContratoId = 3 AND IdGrupo = " & grupo)))
            ' Takes the person out again, leaving the group empty.
            page = Site.PostBack(ana, Sel, page, New Dictionary(Of String, String) From {{"HiddenDropDownListGruposSelected", grupo}}, "ButtonSacarDelGrupo").Html
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM GrupoContratoMiembro WHERE IdGrupo = " & grupo)))
            ' Posting id 0 is refused with the favourites message.
            page = Site.PostBack(ana, Sel, page, New Dictionary(Of String, String) From {{"HiddenGrupoSeleccionado", "0"}}, "HdnButtonEliminarGrupo").Html
            Assert.Contains("Favoritos no puede borrarse", page)
            page = Site.PostBack(ana, Sel, page, New Dictionary(Of String, String) From {{"HiddenGrupoSeleccionado", grupo}}, "HdnButtonEliminarGrupo").Html
            ' The empty group is deleted.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM GrupoContrato WHERE Id = " & grupo)))
        End Using
    End Sub
#End Region
#Region "Documents, answers, toolbar extras and the signature step"
    Private Function Subir(http As HttpClient, url As String, html As String, nombre As String, contenido As String) As (Status As Integer, Html As String, Location As String)
        ' The last argument is a file posted under FileUploadArchivoOld with its name and UTF-8
        ' bytes; ButtonAgregarFichero is the target.
        Return Site.PostBack(http, url, html, Nothing, "ButtonAgregarFichero", ("FileUploadArchivoOld", nombre, Encoding.UTF8.GetBytes(contenido)))
    End Function

    Private Shared Function Id(url As String) As String
        ' Case-insensitive because print addresses use id= and process ones Id=.
        Return Regex.Match(url, "Id=(\d+)", RegexOptions.IgnoreCase).Groups(1).Value
    End Function

    ''' <summary>POSTs JSON to one of the site's web methods (its address); answers its JSON.</summary>
    Private Shared Function Herramienta(http As HttpClient, direccion As String, json As String) As String
        ' Blocks on .Result and returns the answer's body as text, whatever its status.
        Return http.PostAsync(direccion, New StringContent(json, Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub TwoFilesUploadedAreOpenedOneIsDeletedAndTheSaveStoresTheOther()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "2")
            ' Two uploads are kept in the page.
            Dim page = Subir(ana, url, Site.GetPage(ana, url).Html, "uno.txt", "primero").Html
            page = Subir(ana, url, page, "dos.txt", "segundo").Html
            Assert.Contains("dos.txt", page)
            ' Nothing is stored before the save.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaArchivo WHERE IdAgenda = " & Id(url))))
            ' Each file's open link sets ButtonDFicheroH to its key; claves(1) is the second
            ' file's.
            Dim claves = Regex.Matches(HttpUtility.HtmlDecode(page), "\$\('#ButtonDFicheroH'\)\.val\('([^']*)'\)")
            Dim abierto = Site.PostBack(ana, url, page, New Dictionary(Of String, String) From {{"ButtonDFicheroH", claves(1).Groups(1).Value}}, "ButtonDFichero")
            ' Opening a file answers its raw content.
            Assert.Equal("segundo", abierto.Html)
            ' The delete button's name is read from the page; the first match belongs to the first
            ' file.
            page = Site.PostBack(ana, url, page, Nothing, Regex.Match(page, "name=""([^""]*BTNEliminarArchivo_[^""]*)""").Groups(1).Value).Html
            Assert.DoesNotContain("uno.txt", page)
            Site.PostBack(ana, url, page, Nothing, "guardar")
            ' The save stores only the file that was left.
            Assert.Equal("dos.txt", CStr(Site.DbScalar("SELECT group_concat(Nombre) FROM AgendaArchivo WHERE IdAgenda = " & Id(url))))
        End Using
    End Sub

    <Fact>
    Public Sub AForbiddenFileTypeIsRefusedAndTheStoreAtOnceSettingStoresAFileWithoutASave()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "2")
            ' An exe is refused by its extension with a message and is not listed.
            Dim r = Subir(ana, url, Site.GetPage(ana, url).Html, "programa.exe", "MZ")
            Assert.Contains("Tipo de archivo no permitido: exe", r.Html)
            Assert.DoesNotContain("programa.exe", r.Html)
            ' With the store-at-once option enabled the upload alone writes the row; the Finally
            ' disables it again.
            Site.DbScalar("UPDATE Opcion SET Habilitado = 1 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_ARCHIVOS_AL_INCORPORAR'")
            Try
                Subir(ana, url, Site.GetPage(ana, url).Html, "ya.txt", "ahora")
                Assert.Equal("ya.txt", CStr(Site.DbScalar("SELECT group_concat(Nombre) FROM AgendaArchivo WHERE IdAgenda = " & Id(url))))
            Finally
                Site.DbScalar("UPDATE Opcion SET Habilitado = 0 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_ARCHIVOS_AL_INCORPORAR'")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ANotifyAllAndAReplyToTheCreatorReachTheOtherParticipantAsUnread()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim url = NuevaPeticion(ana, "2")
            ' luis is added directly as a participant who has seen the item.
            Site.DbScalar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Visto, FUltAcc) VALUES (" & Id(url) & ", 3, 1, '2024-01-01 00:00:00')")
            ' ana opens the page, which starts the session key the web method uses.
            Site.GetPage(ana, url)
            ' Sent with t true, the answer marks luis's row as unread.
            Assert.Equal("{""d"":[""""]}", Herramienta(ana, "ws/ajxtool.asmx/agendaRespuestaResponder", "{""identif"":""WFProceso" & Id(url) & """,""t"":true,""c"":true,""r"":""Aviso para todos""}"))
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT Visto FROM AgendaTrabajo WHERE ContratoId = 3 AND IdAgenda = " & Id(url))))
            Site.GetPage(luis, url)
            ' luis's answers list shows ana's answer with the sinleer class; Regex.Unescape turns
            ' the JSON escapes back into characters.
            Assert.Matches("sinleer'><b>Ana Garc[^<]*</b> <small>[^<]*</small><div>Aviso para todos<", Regex.Unescape(http_Post(luis, "AsncRespuestas", "{""identif"":""WFProceso" & Id(url) & """}")))
            ' luis's reply, sent with t false and c true, makes ana's row unread.
            Assert.Equal("{""d"":[""""]}", Herramienta(luis, "ws/ajxtool.asmx/agendaRespuestaResponder", "{""identif"":""WFProceso" & Id(url) & """,""t"":false,""c"":true,""r"":""Respuesta""}"))
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT Visto FROM AgendaTrabajo WHERE ContratoId = 2 AND IdAgenda = " & Id(url))))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheStoreAtOnceSettingAnAnswerIsStoredByTheSave()
        ' The store-at-once option for answers is turned off here and back on in the Finally.
        Site.DbScalar("UPDATE Opcion SET Habilitado = 0 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
        Try
            Using ana = Site.Client("ana")
                Dim url = NuevaPeticion(ana, "2")
                Dim page = Site.GetPage(ana, url).Html
                ' The answer box is a page field that the save posts.
                Assert.Contains("id=""WUCResponderajx""", page)
                Site.PostBack(ana, url, page, New Dictionary(Of String, String) From {{"WUCResponderajx", "Guardada al grabar"}}, "guardar")
                ' The answer typed is stored by the save.
                Assert.Equal("Guardada al grabar", CStr(Site.DbScalar("SELECT Texto FROM AgendaRespuesta WHERE IdAgenda = " & Id(url))))
            End Using
        Finally
            Site.DbScalar("UPDATE Opcion SET Habilitado = 1 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
        End Try
    End Sub

    <Fact>
    Public Sub TheMarkTogglesANextActivityOpensWithPreviousBackAndACustomButtonRuns()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "2")
            Dim page = Site.GetPage(ana, url).Html
            Dim sesion = "{""identif"":""WFProceso" & Id(url) & """"
            ' agendaMarca answers the new mark, "1".
            Assert.Contains("""1""", Herramienta(ana, "ws/ajxtool.asmx/agendaMarca", sesion & "}"))
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT Marca FROM AgendaTrabajo WHERE ContratoId = 2 AND IdAgenda = " & Id(url))))
            ' Creates the next activity through the web method; copiarParticipantes brings the
            ' participants along.
            Dim siguiente = http_Post(ana, "NuevaActividadSiguiente", sesion & ",""fecha"":""20/12/2026"",""hora"":""10:00"",""duracion"":""01:00"",""tipo"":""1"",""tipoProceso"":"""",""asunto"":""Paso siguiente"",""copiarParticipantes"":true}")
            Dim nueva = Regex.Match(siguiente, "WFProceso\.aspx\?Id=(\d+)").Groups(1).Value
            ' The new item's IdAnterior points at the original.
            Assert.Equal(Id(url), CStr(Site.DbScalar("SELECT IdAnterior FROM Agenda WHERE Asunto = 'Paso siguiente' AND Id = " & nueva)))
            Dim abierta = Site.GetPage(ana, "WFProceso.aspx?Id=" & nueva & "&navigate=1").Html
            ' The new item's page has a button back to the previous one.
            Assert.Contains("location.href=&#39;WFProceso.aspx?Id=" & Id(url) & "&amp;navigate=1&#39;", abierta)
            ' The original links to the new item.
            Assert.Contains("WFProceso.aspx?Id=" & nueva, Site.GetPage(ana, url).Html)
            ' Custom button 1000 sets the activity's state and answers with its message.
            Dim r = Site.PostBack(ana, url, Site.GetPage(ana, url).Html, Nothing, "cabctrlcustom1000")
            Assert.Contains("La actividad está en curso", r.Html)
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT EstadoActividad FROM Agenda WHERE Id = " & Id(url))))
        End Using
    End Sub

    <Fact>
    Public Sub ABranchWithADocumentToSignAdvancesOnceTheSignatureApplicationSignsIt()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "3")
            ' Branch 6 has a document to sign: the answer embeds the signature page with a token,
            ' and the phase stays 1.
            Dim r = Avanzar(ana, url, "6")
            Dim token = Regex.Match(r.Html, "src=""\.\./webfirma/firmad\.aspx\?tk=(\w+)""").Groups(1).Value
            Assert.Equal(1L, Fase(url))
            ' Posting the token to the signature handler signs the document.
            Assert.Contains("""documento"":""Petición de vacaciones"",""firmado"":true", ana.PostAsync("ws/firmas.ashx?tk=" & token, Nothing).Result.Content.ReadAsStringAsync().Result)
            ' The dialog's signed button completes the advance into phase 2.
            Assert.Equal(302, Site.PostBack(ana, url, r.Html, Nothing, "WUCFirmaDocumentos$ButtonFirmado").Status)
            Assert.Equal(2L, Fase(url))
        End Using
    End Sub

    <Fact>
    Public Sub AClosedSignatureDialogLeavesThePhaseAsItWas()
        Using ana = Site.Client("ana")
            Dim url = NuevaPeticion(ana, "3")
            Dim r = Avanzar(ana, url, "6")
            ' The signature panel is open after the advance.
            Assert.Contains("PWFirma panel panel-default"" style=""display:block", r.Html)
            ' Cancelling hides the panel and the modal layer.
            r = Site.PostBack(ana, url, r.Html, Nothing, "WUCFirmaDocumentos$ButtonCancelar")
            Assert.Contains("PWFirma panel panel-default"" style=""display:none", r.Html)
            Assert.Contains("id=""DivCapaModal"" class=""WFProcesoCapaModal"" style=""display:none", r.Html)
            Assert.Equal(1L, Fase(url))
            ' No signed row was written.
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaFirma WHERE Firmado = 1 AND IdAgenda = " & Id(url))))
        End Using
    End Sub
#End Region
#Region "The print view and the token page"
    ''' <summary>ana's new activity of the subject given, with a contact person; returns its id.</summary>
    Private Function NuevaActividad(ana As HttpClient, asunto As String) As String
        ' TA=1 creates a plain activity; the contact is inserted directly since only its display
        ' is checked.
        Dim item = Id(Crear(ana, "WFProceso.aspx?Id=0&TA=1&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", asunto}}))
        Site.DbScalar("INSERT INTO AgendaContacto (IdAgenda, Nombre, Puesto, Telefono) VALUES (" & item & ", 'Pablo Gil', 'Encargado', '600 000 111')")
        Return item
    End Function

    <Fact>
    Public Sub ThePrintViewShowsTheItemsSectionsMarksItReadAndItsButtonsToggleTheMarkAndOpenAFile()
        Using ana = Site.Client("ana")
            Dim item = NuevaActividad(ana, "Vista de impresión")
            ' Visto is reset so the print view has to mark it read.
            Site.DbScalar("UPDATE AgendaTrabajo SET Visto = 0 WHERE IdAgenda = " & item)
            ' A stored file gives the print view something to open.
            Site.DbScalar("INSERT INTO AgendaArchivo (IdAgenda, Nombre, Tamano, Contenido) VALUES (" & item & ", 'acta.txt', 4, CAST('acta' AS BLOB))")
            Dim url = "WFProcesoPrint.aspx?id=" & item
            Dim page = Site.GetPage(ana, url).Html
            ' Tags become spaces and entities are decoded, so the patterns match the visible text
            ' with \s+ between label and value.
            Dim texto = HttpUtility.HtmlDecode(Regex.Replace(page, "<[^>]+>", " "))
            Assert.Matches("Cliente:\s+Talleres Norte\s+Proyecto:\s+Renovación de flota\s+Asunto:\s+Vista de impresión\s+Id:\s+" & item, texto)
            Assert.Matches("Creador:\s+Ana García", texto)
            ' Duration prints as 1:0, minutes not zero-padded.
            Assert.Matches("Duración:\s+1:0\s", texto)
            Assert.Matches("Pablo Gil \[Encargado\]\s+Teléfono:600 000 111", texto)
            Assert.Matches("Participantes \(1\)", texto)
            ' Viewing marked the item read.
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT Visto FROM AgendaTrabajo WHERE IdAgenda = " & item)))
            ' The print view's mark button takes Marca from 0 to 1.
            Site.PostBack(ana, url, page, Nothing, "ProcesoPrint_BtnMarcar")
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT Marca FROM AgendaTrabajo WHERE IdAgenda = " & item)))
            ' The file is opened by its key, as on the process page.
            Dim clave = Regex.Match(HttpUtility.HtmlDecode(page), "\$\('#ButtonDFicheroH'\)\.val\('([^']*)'\)").Groups(1).Value
            Assert.Equal("acta", Site.PostBack(ana, url, page, New Dictionary(Of String, String) From {{"ButtonDFicheroH", clave}}, "ButtonDFichero").Html)
            ' A form field's value is shown as the text typed.
            Dim peticion = Id(NuevaPeticion(ana, "2"))
            ' Markup typed into a form field is stored as it is.
            Site.DbScalar("UPDATE ProcesoDatos SET Motivo = 'Boda <b>Ana</b>' WHERE Id = " & peticion)
            Dim vista = Site.GetPage(ana, "WFProcesoPrint.aspx?id=" & peticion).Html
            ' The print view shows it encoded, as text.
            Assert.Contains("Boda &lt;b&gt;Ana&lt;/b&gt;", vista)
            Assert.DoesNotContain("<b>Ana</b>", vista)
        End Using
    End Sub

    <Fact>
    Public Sub SeveralIdsPrintEachItemWithAPageBreakBetweenThem()
        Using ana = Site.Client("ana")
            Dim primero = NuevaActividad(ana, "Primera impresa")
            Dim segundo = NuevaActividad(ana, "Segunda impresa")
            Dim page = Site.GetPage(ana, "WFProcesoPrint.aspx?id=" & primero & "," & segundo & "&print=1").Html
            ' Newlines become spaces because '.' does not match a newline without Singleline.
            Assert.Matches("page-break-after:always;[^>]*>(?:(?!page-break).)*Primera impresa(?:(?!page-break).)*Segunda impresa", page.Replace(vbLf, " "))
            ' print=1 adds the print call.
            Assert.Contains("window.print();", page)
        End Using
    End Sub

    <Fact>
    Public Sub AReplyFromThePrintViewIsStoredAndShownInItsAnswers()
        Using ana = Site.Client("ana")
            Dim url = "WFProcesoPrint.aspx?id=" & NuevaActividad(ana, "Con respuesta")
            ' The reply is posted from the print view's own box.
            Dim r = Site.PostBack(ana, url, Site.GetPage(ana, url).Html, New Dictionary(Of String, String) From {{"WFProcesoPrintRespuesta", "Visto en la impresión"}}, "ProcesoPrint_BtnResponder")
            ' It is shown right away among the answers, HTML-encoded.
            Assert.Contains("<div>Visto en la impresi&#243;n</div>", r.Html)
            Assert.Equal("Visto en la impresión", CStr(Site.DbScalar("SELECT Texto FROM AgendaRespuesta WHERE IdAgenda = " & Id(url))))
        End Using
    End Sub

    <Fact>
    Public Sub PrintingFromTheClientPlanViewGoesThroughASingleUseToken()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim item = NuevaActividad(ana, "Por token")
            Dim url = "WFProcesoPrint.aspx?id=" & item & "&print=2"
            ' The print button answers with a deftk.aspx token address, kept relative.
            Dim token = Regex.Match(Site.PostBack(ana, url, Site.GetPage(ana, url).Html, Nothing, "ProcesoPrint_BtnImprimir").Html, "deftk\.aspx\?tk=\w+").Value
            ' Another user is refused with 403, and that refusal does not use the token up.
            Assert.Equal(403, Site.GetPage(luis, token).Status)
            Dim r = Site.GetPage(ana, token)
            ' The owner is sent on to the print view with print=1.
            Assert.EndsWith("WFProcesoPrint.aspx?id=" & item & "&print=1", r.Location)
            ' A second use is refused.
            Assert.Equal(403, Site.GetPage(ana, token).Status)
        End Using
    End Sub

    <Fact>
    Public Sub ANonParticipantIsSentAwayOrAddedAsTheIncorporateSettingSays()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim url = "WFProcesoPrint.aspx?id=" & NuevaActividad(ana, "Ajena")
            ' Under never luis is sent to the start page.
            Assert.EndsWith("WFInicioform.aspx", Site.GetPage(luis, url).Location)
            ' Under always the visit adds luis as a participant; the Finally restores never.
            Site.DbScalar("UPDATE Configuracion SET Valor2 = 'always' WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            Try
                Assert.Contains("Ajena", Site.GetPage(luis, url).Html)
                Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE ContratoId = 3 AND IdAgenda = " & Id(url))))
                ' Unset: the user sees the whole item without being added.
                Site.DbScalar("UPDATE Configuracion SET Valor2 = NULL WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
                Dim otra = "WFProcesoPrint.aspx?id=" & NuevaActividad(ana, "Sin incorporar")
                Dim page = Site.GetPage(luis, otra).Html
                Assert.Contains("Sin incorporar", page)
                Assert.DoesNotContain("alert('Error", page)
                Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM AgendaTrabajo WHERE ContratoId = 3 AND IdAgenda = " & Id(otra))))
            Finally
                Site.DbScalar("UPDATE Configuracion SET Valor2 = 'never' WHERE Clave = 'CONFIG_AGENDA_INCORPORAR_A_AGENDA'")
            End Try
        End Using
    End Sub
#End Region
#Region "The rules list and the rule editor"
    Private Const Editor = "WFReglaEdicionForm.aspx"

    ''' <summary>Makes a rule in the editor as admin does: its process and data source, its result field, moment and order, a branch and one condition; returns its id.</summary>
    Private Function NuevaRegla(admin As HttpClient, nombre As String, orden As String, bifurcacion As String, campo As String, operador As String, valor As String, resultado As String, Optional hija As String() = Nothing) As String
        ' Name and process are posted with the process list as target, then the data source the
        ' same way, before the header is saved.
        Dim page = Site.PostBack(admin, Editor, Site.GetPage(admin, Editor).Html, New Dictionary(Of String, String) From {{"ReglaNombre", nombre}, {"ReglaProceso", "1"}}, "ReglaProceso").Html
        page = Site.PostBack(admin, Editor, page, New Dictionary(Of String, String) From {{"ReglaOrigenDeDatos", "vacaciones"}}, "ReglaOrigenDeDatos").Html
        ' Aplic followed by the branch id links the rule to that branch; ReglaTipoEjec 1 comes
        ' back as MomentoEjecucion 1.
        page = Site.PostBack(admin, Editor, page, New Dictionary(Of String, String) From {{"ReglaResultado", "conforme"}, {"ReglaTipoEjec", "1"}, {"ReglaOrden", orden}, {"Aplic" & bifurcacion, "on"}}, "Button_Guardar").Html
        ' The new condition row's fields are named with N1.
        page = Site.PostBack(admin, Editor, page, Nothing, "Button_AniadirCondicion").Html
        Dim condicion As New Dictionary(Of String, String) From {{"CndCampoN1", campo}, {"CndOperN1", operador}, {"CndValorN1", valor}, {"CndResN1", resultado}}
        ' With a child condition (field, operator, value), the first leads to it and the child gives the result.
        If hija IsNot Nothing Then
            condicion.Remove("CndResN1")
            ' AddSigCndN1 posts the first condition and opens a child under it, named N2.
            page = Site.PostBack(admin, Editor, page, condicion, "AddSigCndN1").Html
            condicion = New Dictionary(Of String, String) From {{"CndCampoN2", hija(0)}, {"CndOperN2", hija(1)}, {"CndValorN2", hija(2)}, {"CndResN2", resultado}}
        End If
        ' The final save posts the last condition row's fields.
        Site.PostBack(admin, Editor, page, condicion, "Button_Guardar")
        ' The latest rule of that name, so a repeated name still gives the one just made.
        Return CStr(Site.DbScalar("SELECT max(ID) FROM REGLA WHERE Nombre = '" & nombre & "'"))
    End Function

    Private Function Regla(sql As String) As String
        Site.DbScalar(sql)
        ' The highest rule id is taken as the new one, which holds while nothing else inserts a
        ' rule in between.
        Return CStr(Site.DbScalar("SELECT max(ID) FROM REGLA"))
    End Function

    <Fact>
    Public Sub TheRulesListGroupsRulesByBranchAndItsButtonsDeleteAndUnlinkThem()
        Dim borrar = Regla("INSERT INTO REGLA (Nombre, IdCatalogProceso, OrigenDeDatosNB) VALUES ('Para borrar', 1, 'vacaciones')")
        Dim desligar = Regla("INSERT INTO REGLA (Nombre, IdCatalogProceso, OrigenDeDatosNB) VALUES ('Para desligar', 1, 'vacaciones')")
        ' Links the second rule to branch 4.
        Site.DbScalar("INSERT INTO REGLA_APLICACION (IdRegla, IdRespuesta) VALUES (" & desligar & ", 4)")
        Using admin = Site.Client("admin"), ana = Site.Client("ana")
            Dim lista = Site.GetPage(admin, "WFReglasForm.aspx").Html
            ' Newlines become spaces so the pattern checks the order: process, then branch groups,
            ' each rule under its branch.
            Assert.Matches("Proceso: Solicitud de vacaciones<.*Petici&#243;n: Enviar a aprobaci&#243;n<.*M&#225;ximo de d&#237;as<.*Aprobaci&#243;n: Rechazar<.*Para desligar<", lista.Replace(vbLf, " "))
            ' RGLDl_ followed by a rule id deletes the rule.
            lista = Site.PostBack(admin, "WFReglasForm.aspx", lista, Nothing, "RGLDl_" & borrar).Html
            Assert.DoesNotContain("Para borrar", lista)
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM REGLA WHERE ID = " & borrar)))
            ' RGLDl_ with a branch and a rule id unlinks them; the rule stays listed.
            lista = Site.PostBack(admin, "WFReglasForm.aspx", lista, Nothing, "RGLDl_4_" & desligar).Html
            Assert.DoesNotContain("Aprobaci&#243;n: Rechazar<", lista)
            Assert.Contains("Para desligar", lista)
            Assert.Equal(0L, CLng(Site.DbScalar("SELECT count(*) FROM REGLA_APLICACION WHERE IdRegla = " & desligar)))
            ' ana is no administrator and is sent away.
            Assert.Equal(302, Site.GetPage(ana, "WFReglasForm.aspx").Status)
        End Using
    End Sub

    <Fact>
    Public Sub ARuleInUseOffersNoDeleteAndARenumberTakesOnlyANumber()
        Dim enUso = Regla("INSERT INTO REGLA (Nombre, Orden, IdCatalogProceso, OrigenDeDatosNB) VALUES ('En uso', 3, 1, 'vacaciones')")
        ' A version in use makes the rule in use.
        Site.DbScalar("INSERT INTO REGLA_VERSION (IdRegla, Nombre, EnUso) VALUES (" & enUso & ", 'Version.1', 1)")
        Using admin = Site.Client("admin")
            Dim lista = Site.GetPage(admin, "WFReglasForm.aspx").Html
            Assert.DoesNotContain("name=""RGLDl_" & enUso & """", lista)
            ' The order input's id has a generated part, so it is read from the page.
            Dim orden = Regex.Match(lista, "id=""(IOrden\d+_" & enUso & ")""").Groups(1).Value
            ' HDRenumerar names the input to read, and its value is the new order.
            lista = Site.PostBack(admin, "WFReglasForm.aspx", lista, New Dictionary(Of String, String) From {{"HDRenumerar", orden}, {orden, "7"}}, "BTRenumerar").Html
            Assert.Equal(7L, CLng(Site.DbScalar("SELECT Orden FROM REGLA WHERE ID = " & enUso)))
            orden = Regex.Match(lista, "id=""(IOrden\d+_" & enUso & ")""").Groups(1).Value
            ' A non-number leaves the order at 7, and the input shows 7 again.
            lista = Site.PostBack(admin, "WFReglasForm.aspx", lista, New Dictionary(Of String, String) From {{"HDRenumerar", orden}, {orden, "siete"}}, "BTRenumerar").Html
            ' The pattern accepts the id and value attributes in either order.
            Assert.Matches("id=""" & orden & """[^>]*value=""7""|value=""7""[^>]*id=""" & orden & """", lista)
            Assert.Equal(7L, CLng(Site.DbScalar("SELECT Orden FROM REGLA WHERE ID = " & enUso)))
        End Using
    End Sub

    <Fact>
    Public Sub TheEditorSavesARuleWithItsBranchAndConditionTree()
        Using admin = Site.Client("admin")
            ' Rule on branch 4: Dias > 30, result left empty.
            Dim id = NuevaRegla(admin, "Árbol", "9", "4", "Dias", ">", "30", "")
            Try
                ' Name, process, data source, result field, moment and order come back as posted.
                Assert.Equal("Árbol|1|vacaciones|conforme|1|9", CStr(Site.DbScalar("SELECT Nombre || '|' || IdCatalogProceso || '|' || OrigenDeDatosNB || '|' || ObjetoResultadoNB || '|' || MomentoEjecucion || '|' || Orden FROM REGLA WHERE ID = " & id)))
                Dim url = Editor & "?id=" & id
                Dim page = Site.GetPage(admin, url).Html
                ' After reloading, the first condition carries a stored number instead of N1.
                Dim primera = Regex.Match(page, "id=""CndCampo(\d+)""").Groups(1).Value
                ' Adds a child under it, named N1.
                page = Site.PostBack(admin, url, page, Nothing, "AddSigCnd" & primera).Html
                ' Fills that child with Motivo and result 0 and adds a second child, N2.
                page = Site.PostBack(admin, url, page, New Dictionary(Of String, String) From {{"CndCampoN1", "Motivo"}, {"CndOperN1", "contiene"}, {"CndValorN1", "puente"}, {"CndResN1", "0"}}, "AddSigCnd" & primera).Html
                ' Moves the empty second child above the first.
                page = Site.PostBack(admin, url, page, Nothing, "UpCndN2").Html
                page = Site.PostBack(admin, url, page, Nothing, "Button_AniadirCondicion").Html
                ' A top-level condition is added and deleted again, leaving none behind.
                page = Site.PostBack(admin, url, page, Nothing, "DelCndN3").Html
                ' The empty child gets result 2 before the save.
                Site.PostBack(admin, url, page, New Dictionary(Of String, String) From {{"CndResN2", "2"}}, "Button_Guardar")
                Dim version = "(SELECT Id FROM REGLA_VERSION WHERE IdRegla = " & id & ")"
                ' The root condition: no parent, Dias > 30, TipoResultado 1.
                Assert.Equal("0|Dias|>|30|1", CStr(Site.DbScalar("SELECT COALESCE(IdPadre, 0) || '|' || Campo || '|' || Operador || '|' || Valor || '|' || TipoResultado FROM REGLA_CONDICION WHERE IdPadre IS NULL AND IdVersion = " & version)))
                ' Children in stored order: the one moved up is first, empty with result 2, and
                ' Motivo second with 0, giving "1:|2,2:Motivo|0".
                Assert.Equal("1:|2,2:Motivo|0", CStr(Site.DbScalar("SELECT group_concat(Orden || ':' || COALESCE(Campo, '') || '|' || Resultado) FROM (SELECT * FROM REGLA_CONDICION WHERE IdPadre IS NOT NULL AND IdVersion = " & version & " ORDER BY Orden)")))
                Assert.Contains("Aplic4"" type=""checkbox"" name=""Aplic4"" checked=""checked""", Site.GetPage(admin, url).Html)
            Finally
                ' Unlinking in the Finally keeps the rule from deciding other tests' advances.
                Site.DbScalar("DELETE FROM REGLA_APLICACION WHERE IdRegla = " & id)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ARuleMadeInTheEditorDecidesWhetherABranchAdvances()
        Using admin = Site.Client("admin"), ana = Site.Client("ana")
            ' Rule on branch 1: more than 10 days, result left empty.
            Dim id = NuevaRegla(admin, "Máximo de diez días", "5", "1", "Dias", ">", "10", "")
            Try
                Dim doce = NuevaPeticion(ana, "12")
                Dim r = Avanzar(ana, doce, "1")
                ' 12 is above 10, so the advance is refused with the message and the phase stays
                ' 1.
                Assert.Contains("No se pueden pedir más de 15 días seguidos", r.Html)
                Assert.Equal(1L, Fase(doce))
                Dim ocho = NuevaPeticion(ana, "8")
                ' 8 is not, and the request moves on to phase 2.
                Assert.Equal(302, Avanzar(ana, ocho, "1").Status)
                Assert.Equal(2L, Fase(ocho))
            Finally
                Site.DbScalar("DELETE FROM REGLA_APLICACION WHERE IdRegla = " & id)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AChildConditionIsStoredReloadedUnderItsParentAndDecidesTheAdvance()
        Using admin = Site.Client("admin"), ana = Site.Client("ana")
            ' Root Dias > 0 leading to a child: Motivo contains "puente".
            Dim regla = NuevaRegla(admin, "Puentes", "5", "1", "Dias", ">", "0", "", {"Motivo", "contiene", "puente"})
            Dim hija = "SELECT count(*) FROM REGLA_CONDICION WHERE IdPadre IS NOT NULL AND Campo = 'Motivo' AND IdVersion IN (SELECT Id FROM REGLA_VERSION WHERE IdRegla = " & regla & ")"
            Try
                Dim url = Editor & "?id=" & regla
                Dim page = Site.GetPage(admin, url).Html
                ' After reloading, both conditions are rendered.
                Assert.Matches("id=""CndCampo\d+""[^>]*>.*id=""CndCampo\d+""", page.Replace(vbLf, " "))
                Site.PostBack(admin, url, page, Nothing, "Button_Guardar")
                ' A second save keeps exactly one child.
                Assert.Equal(1L, CLng(Site.DbScalar(hija)))

                Dim puente = Crear(ana, "WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Puente"}, {"CF_vacaciones_peticion$Campo_dias", "3"}, {"CF_vacaciones_peticion$Campo_motivo", "puente de mayo"}})
                ' 3 days pass the root and the reason matches the child, so the advance is
                ' refused.
                Assert.Contains("No se pueden pedir más de 15 días seguidos", Avanzar(ana, puente, "1").Html)
                Assert.Equal(1L, Fase(puente))
            Finally
                Site.DbScalar("DELETE FROM REGLA_APLICACION WHERE IdRegla = " & regla)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AVersionInUseOrAloneStaysAndAScheduleIsStoredInTheSystemsTimeZone()
        Dim id = Regla("INSERT INTO REGLA (Nombre, IdCatalogProceso, OrigenDeDatosNB) VALUES ('Versiones', 1, 'vacaciones')")
        ' One version, not in use.
        Site.DbScalar("INSERT INTO REGLA_VERSION (IdRegla, Nombre) VALUES (" & id & ", 'Version.1')")
        Dim versiones = "SELECT count(*) FROM REGLA_VERSION WHERE IdRegla = " & id
        ' admin is put in the Mexico zone for the schedule check; the Finally clears it.
        Site.DbScalar("UPDATE Empleado SET TimeZone = 'America/Mexico_City' WHERE Id = 1")
        Try
            Using admin = Site.Client("admin")
                ' A rule kept without versions opens, and its first version is made there.
                Dim sinVersiones = Regla("INSERT INTO REGLA (Nombre, IdCatalogProceso, OrigenDeDatosNB) VALUES ('Sin versiones', 1, 'vacaciones')")
                Dim abierta = Site.GetPage(admin, Editor & "?id=" & sinVersiones).Html
                Assert.DoesNotContain("alert('Error", abierta)
                Site.PostBack(admin, Editor & "?id=" & sinVersiones, abierta, Nothing, "DivControlVersiones_CrearNuevaVersion")
                Assert.Equal(1L, CLng(Site.DbScalar("SELECT count(*) FROM REGLA_VERSION WHERE IdRegla = " & sinVersiones)))
                Dim url = Editor & "?id=" & id
                ' The only version cannot be deleted: one remains.
                Dim page = Site.PostBack(admin, url, Site.GetPage(admin, url).Html, Nothing, "ButtonBorrarVersion").Html
                Assert.Equal(1L, CLng(Site.DbScalar(versiones)))
                ' Creating a version gives two.
                page = Site.PostBack(admin, url, page, Nothing, "DivControlVersiones_CrearNuevaVersion").Html
                Assert.Equal(2L, CLng(Site.DbScalar(versiones)))
                page = Site.PostBack(admin, url, page, New Dictionary(Of String, String) From {{"DivControlVersiones_Fdesde", "01/01/2027"}, {"DivControlVersiones_Hdesde", "10:00"}}, "DivControlVersiones_ActivarVersion").Html
                ' 10:00 in admin's zone is stored as 17:00, the same seven hours as the activity
                ' times.
                Assert.Equal("2027-01-01 17:00:00", CStr(Site.DbScalar("SELECT FIni FROM REGLA_VERSION WHERE Nombre = 'Version.2' AND IdRegla = " & id)))
                ' With every version in use, deleting is refused.
                Site.DbScalar("UPDATE REGLA_VERSION SET EnUso = 1 WHERE IdRegla = " & id)
                page = Site.GetPage(admin, url).Html
                Site.PostBack(admin, url, page, Nothing, "ButtonBorrarVersion")
                Assert.Equal(2L, CLng(Site.DbScalar(versiones)))
            End Using
        Finally
            Site.DbScalar("UPDATE Empleado SET TimeZone = NULL WHERE Id = 1")
        End Try
    End Sub
#End Region
#Region "A missing item, a new item's selectable role, participants and follow-up"
    <Fact>
    Public Sub AMissingItemSendsToTheStartPageWithItsOwnMessage()
        Using ana = Site.Client("ana")
            ' A missing id answers 302.
            Assert.Equal(302, Site.GetPage(ana, "WFProceso.aspx?Id=99999&navigate=1").Status)
            Dim inicio = Site.GetPage(ana, "WFInicioform.aspx").Html
            ' The start page shows the message with the id in brackets and no exception text.
            Assert.Contains("no se encuentra o está deshabilitado [99999]", inicio)
            Assert.DoesNotContain("Object reference", inicio)
        End Using
    End Sub

    <Fact>
    Public Sub ASelectableRolePickedOnANeverSavedItemStoresItInThePhaseHeldByThePersonPicked()
        Const Url = "WFProceso.aspx?Id=0&TA=5&TP=2&navigate=1"
        Using ana = Site.Client("ana")
            Dim page = Site.GetPage(ana, Url)
            ElegirProyecto(ana, "WFProceso0", "1")
            ' The branch is advanced straight from the never-saved page, with the CIF it needs.
            Dim r = Site.PostBack(ana, Url, page.Html, New Dictionary(Of String, String) From {{"INFO_BIFURCACION_ID", "3"}, {"TAsunto", "Alta sin guardar"}, {"CF_cliente_datos$Campo_cif", "B11223344"}}, "TabButtonGuardar_pButton")
            Dim sel = Selector(r.Html)
            ' Picks 3 in the selector the answer embeds.
            Site.PostBack(ana, sel, Site.GetPage(ana, sel).Html, New Dictionary(Of String, String) From {{"HiddenIdSeleccionado", "3"}}, "BotonSeleccionar")
            ' The forced postback stores the item, in phase 5, held by the person picked.
            Dim guardado = Site.PostBack(ana, Url, r.Html, Nothing, "ButtonResultadoRollEmpleadoSeleccionable")
            Assert.Equal(302, guardado.Status)
            Assert.Equal(5L, Fase(guardado.Location))
            Assert.Equal("Alta sin guardar|3", CStr(Site.DbScalar("SELECT a.Asunto || '|' || c.ContratoId FROM Agenda a JOIN ProcesoContrato c ON c.IdAgenda = a.Id WHERE a.Id = " & Id(guardado.Location))))
        End Using
    End Sub

    <Fact>
    Public Sub TheParticipantSuggestionsOpenInsideTheDialogAndTheOneAddedIsHighlighted()
        Using ana = Site.Client("ana")
            Dim url = Crear(ana, "WFProceso.aspx?Id=0&TA=2&navigate=1", New Dictionary(Of String, String) From {{"TAsunto", "Con resaltado"}})
            Dim page = Site.GetPage(ana, url).Html
            ' jQuery UI appends the suggestions to the input's closest .ui-front: inside the modal, over it.
            Assert.Matches("<div id=""MdlActMdPart"" class=""modal fade""(?:(?!</form>).)*<div class=""modal-body ui-front"">\s*<div id=""Group_NuevoComoParticipante""[^>]*>\s*<label[^>]*>[^<]*</label>\s*<input name=""TxtNuevoComoParticipante""", page.Replace(vbLf, " "))
            Assert.Contains("$('#TxtNuevoComoParticipante').autocomplete({", page)
            ' Picks 3 through the web method; the hidden result button then adds the row.
            http_Post(ana, "WFProceso_autocompletePartUiSelected", "{""identif"":""WFProceso" & Id(url) & """,""value"":""3"",""modo"":""0""}")
            Dim lista = Site.PostBack(ana, url, page, Nothing, "ButtonResultadoAniadirParticipante").Html
            Assert.Contains("<tr id=""TRParticipante_3""><td>Luis P&#233;rez</td>", lista)
            ' The added row gets a class through script, to highlight it.
            Assert.Contains("$('#TRParticipante_3').addClass(", lista)
        End Using
    End Sub

    <Fact>
    Public Sub AnActivitysParticipantsTabShowsEachParticipantsItemsAroundItsDay()
        Using ana = Site.Client("ana")
            Dim page = Site.GetPage(ana, "WFProceso.aspx?Id=1002&navigate=1").Html
            ' The lazy .*? stops at the first table end after the schedule header.
            Dim horario = Regex.Match(page, "<tr><th>Participante</th><th>Fecha</th><th>Hora</th><th>Asunto</th></tr>.*?</table>").Value
            Assert.Contains("<td>Luis P&#233;rez</td><td>05/03/2024</td><td>10:00</td><td>Llamada a proveedor</td>", horario)
            Assert.Contains("<td>Ana Garc&#237;a</td><td>06/03/2024</td><td>12:00</td><td>Vacaciones de verano</td>", horario)
            ' An item outside the window around the day is left out.
            Assert.DoesNotContain("Actualizar fichas de clientes", horario)
        End Using
    End Sub

    <Fact>
    Public Sub TheFollowUpListShowsEachItemOnceWithTheUsersOwnMarks()
        ' luis joins 1001 directly; on 1002 Marca becomes 1 only on contract 3's row, since SQLite
        ' stores the comparison as 1 or 0.
        Site.DbScalar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Visto) VALUES (1001, 3, 1)")
        Site.DbScalar("UPDATE AgendaTrabajo SET Marca = (ContratoId = 3) WHERE IdAgenda = 1002")
        Try
            Using luis = Site.Client("luis")
                Dim page = Site.GetPage(luis, "WFProceso.aspx?Id=1001&navigate=1").Html
                ' The follow-up list's address is taken from the hidden INFO_URL_TDVistaProcSeg
                ' field and decoded.
                Dim lista = Site.GetPage(luis, HttpUtility.HtmlDecode(Regex.Match(page, "id=""INFO_URL_TDVistaProcSeg""[^>]*value=""([^""]*)""").Groups(1).Value)).Html
                ' The shared item is listed once.
                Assert.Equal(1, Regex.Matches(lista, ">Reuni&#243;n de seguimiento de flota<").Count)
                ' It shows luis's own mark.
                Assert.Matches("name=""CHKSELECTEDROW_1002""[^\n]*Con marca de seguimiento", lista)
            End Using
        Finally
            ' The Finally undoes both changes.
            Site.DbScalar("UPDATE AgendaTrabajo SET Marca = 0 WHERE IdAgenda = 1002")
            Site.DbScalar("DELETE FROM AgendaTrabajo WHERE IdAgenda = 1001 AND ContratoId = 3")
        End Try
    End Sub
#End Region
#Region "Custom buttons, answers stored on save, the next-activity dialog, unread answers and jQuery UI's images"
    <Fact>
    Public Sub ACustomButtonsStateShowsInTheHeaderAndTheNextSaveKeepsIt()
        Using ana = Site.Client("ana")
            Dim item = NuevaActividad(ana, "Extras")
            Dim url = "WFProceso.aspx?Id=" & item & "&navigate=1"
            ' Custom button 1000 shows its state in the header before any save.
            Dim r = Site.PostBack(ana, url, Site.GetPage(ana, url).Html, Nothing, "cabctrlcustom1000")
            Assert.Matches("id=""SelDatosActiv_Estado""[^>]*value=""En curso""", r.Html)
            ' The save keeps it: EstadoActividad 1.
            Assert.Equal(302, Site.PostBack(ana, url, r.Html, Nothing, "guardar").Status)
            Assert.Equal(1L, CLng(Site.DbScalar("SELECT EstadoActividad FROM Agenda WHERE Id = " & item)))
        End Using
    End Sub

    <Fact>
    Public Sub AnAsynchronousCustomButtonRunsThroughTheHandlerWithTheFormsValues()
        ' Button 1000 is made asynchronous and the option is inserted; both are undone in the
        ' Finally.
        Site.DbScalar("UPDATE CatalogBoton SET Asincrono = 1 WHERE IdTipo = 1000")
        Site.DbScalar("INSERT INTO Opcion (Clave, Visible, Habilitado) VALUES ('CONFIG_FORM_BOTONES_ASINCRONOS', 1, 1)")
        Try
            Using ana = Site.Client("ana")
                Dim item = Id(NuevaPeticion(ana, "3"))
                Dim page = Site.GetPage(ana, "WFProceso.aspx?Id=" & item & "&navigate=1").Html
                ' The button calls the asynchronous handler with a function that reads the phase
                ' form.
                Assert.Contains("cfdbuttonOnClickAsincrono(&#39;cabctrlcustom1000&#39;,GetFormCF_vacaciones_peticion); return false;", page)
                Assert.Contains("function GetFormCF_vacaciones_peticion(){return {'desde':$('#CF_vacaciones_peticion_Campo_desde').val(),", page)
                ' The form travels as a JSON string inside the JSON; the handler answers the
                ' button's message.
                Assert.Equal("{""d"":""La actividad está en curso""}", Regex.Unescape(http_Post(ana, "cfdbuttonOnClickAsincrono", "{""identif"":""WFProceso" & item & """,""boton"":""cabctrlcustom1000"",""formulario"":""{\""dias\"":\""3\""}""}")))
                Assert.Equal(1L, CLng(Site.DbScalar("SELECT EstadoActividad FROM Agenda WHERE Id = " & item)))
            End Using
        Finally
            Site.DbScalar("UPDATE CatalogBoton SET Asincrono = 0 WHERE IdTipo = 1000")
            Site.DbScalar("DELETE FROM Opcion WHERE Clave = 'CONFIG_FORM_BOTONES_ASINCRONOS'")
        End Try
    End Sub

    <Fact>
    Public Sub AnAnswerStoredByTheSaveOrFromThePrintViewReachesTheOthersAsUnread()
        Using ana = Site.Client("ana"), luis = Site.Client("luis")
            Dim item = NuevaActividad(ana, "Extras")
            Dim url = "WFProceso.aspx?Id=" & item & "&navigate=1"
            ' luis (3) and admin (1) are added as participants who have seen the item.
            Site.DbScalar("INSERT INTO AgendaTrabajo (IdAgenda, ContratoId, Visto) VALUES (" & item & ", 3, 1), (" & item & ", 1, 1)")
            ' ContratoId:Visto pairs in id order.
            Dim vistos = "SELECT group_concat(ContratoId || ':' || Visto) FROM (SELECT * FROM AgendaTrabajo WHERE IdAgenda = " & item & " ORDER BY ContratoId)"
            ' The store-at-once option is off, so the answer is stored by the save; the Finally
            ' turns it back on.
            Site.DbScalar("UPDATE Opcion SET Habilitado = 0 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
            Try
                ' luis replies to the creator: the dialog hands the text and its choice to the page, the save stores it.
                Dim page = Site.GetPage(luis, url).Html
                ' The dialog passes the text and its choice to the page's script.
                Assert.Contains("AsncRespuestas('WFProceso" & item & "',$('#WUCResponder_respuesta').val(),false,true); return;", page)
                http_Post(luis, "AsncRespuestas", "{""identif"":""WFProceso" & item & """,""r"":""Al creador"",""t"":false,""c"":true}")
                Site.PostBack(luis, url, page, New Dictionary(Of String, String) From {{"WUCResponderajx", "Al creador"}}, "guardar")
                ' The reply to the creator makes only contract 2 unread; admin's row stays 1.
                Assert.Equal("1:1,2:0,3:1", CStr(Site.DbScalar(vistos)))
            Finally
                Site.DbScalar("UPDATE Opcion SET Habilitado = 1 WHERE Clave = 'CONFIG_AGENDA_GUARDAR_RESPUESTAS_AL_INCORPORAR'")
            End Try
            ' All rows are marked read again.
            Site.DbScalar("UPDATE AgendaTrabajo SET Visto = 1 WHERE IdAgenda = " & item)
            Dim print = "WFProcesoPrint.aspx?id=" & item
            Site.PostBack(luis, print, Site.GetPage(luis, print).Html, New Dictionary(Of String, String) From {{"WFProcesoPrintRespuesta", "Desde la impresión"}}, "ProcesoPrint_BtnResponder")
            ' A reply from the print view reaches 1 and 2 as unread; luis, its writer, stays 1.
            Assert.Equal("1:0,2:0,3:1", CStr(Site.DbScalar(vistos)))
        End Using
    End Sub

    <Fact>
    Public Sub AnInvalidDateForTheNextActivityGetsThePagesDateMessageAndCreatesNothing()
        Using ana = Site.Client("ana")
            Dim item = NuevaActividad(ana, "Extras")
            ' The page is opened so its session exists for the web method.
            Site.GetPage(ana, "WFProceso.aspx?Id=" & item & "&navigate=1")
            Dim antes = CLng(Site.DbScalar("SELECT count(*) FROM Agenda"))
            ' Day 32 of month 13 is refused with the page's date message.
            Assert.Equal("{""d"":""Error: La fecha no es válida""}", Regex.Unescape(http_Post(ana, "NuevaActividadSiguiente", "{""identif"":""WFProceso" & item & """,""fecha"":""32/13/2026"",""hora"":""10:00"",""duracion"":""01:00"",""tipo"":""1"",""tipoProceso"":"""",""asunto"":""Mala fecha"",""copiarParticipantes"":true}")))
            ' No item is created.
            Assert.Equal(antes, CLng(Site.DbScalar("SELECT count(*) FROM Agenda")))
        End Using
    End Sub

    <Fact>
    Public Sub UnreadAnswersHaveARuleInTheSitesStylesheet()
        Using ana = Site.Client("ana")
            ' The sinleer class marks unread answers, as in the answers list checked earlier.
            Assert.Matches("\.sinleer\s*\{[^}]+\}", Site.GetPage(ana, "Estilos/Estilos.css").Html)
        End Using
    End Sub

    <Fact>
    Public Sub JQueryUIsIconsAreServedBesideItsStylesheet()
        Using ana = Site.Client("ana")
            ' The image is fetched directly since it is binary, not a page.
            Dim r = ana.GetAsync("JsLibs/jquery-ui/images/ui-icons_444444_256x240.png").Result
            Assert.Equal(200, CInt(r.StatusCode))
            Assert.Equal("image/png", r.Content.Headers.ContentType.MediaType)
        End Using
    End Sub
#End Region
End Class
