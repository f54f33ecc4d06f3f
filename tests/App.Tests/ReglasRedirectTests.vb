''' <summary>J20-J21: a rule's nested conditions; a page that refuses a user sends it to the start page.</summary>
<Collection("site")>
Public Class ReglasRedirectTests
    Private ReadOnly Site As SiteFixture

    Public Sub New(fixture As SiteFixture)
        Site = fixture
    End Sub

    Private Function Campos(ParamArray pares As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pares.Length - 1 Step 2
            d(pares(i)) = pares(i + 1)
        Next
        Return d
    End Function

    <Fact>
    Public Sub AChildConditionIsStoredReloadedUnderItsParentAndDecidesTheAdvance()
        Const Editor = "WFReglaEdicionForm.aspx"
        Using admin = Site.Client("admin"), ana = Site.Client("ana")
            Dim page = Site.PostBack(admin, Editor, Site.GetPage(admin, Editor).Html, Campos("ReglaNombre", "Puentes", "ReglaProceso", "1"), "ReglaProceso").Html
            page = Site.PostBack(admin, Editor, page, Campos("ReglaOrigenDeDatos", "vacaciones"), "ReglaOrigenDeDatos").Html
            page = Site.PostBack(admin, Editor, page, Campos("ReglaResultado", "conforme", "ReglaTipoEjec", "1", "ReglaOrden", "5", "Aplic1", "on"), "Button_Guardar").Html
            page = Site.PostBack(admin, Editor, page, Nothing, "Button_AniadirCondicion").Html
            page = Site.PostBack(admin, Editor, page, Campos("CndCampoN1", "Dias", "CndOperN1", ">", "CndValorN1", "0"), "AddSigCndN1").Html
            Site.PostBack(admin, Editor, page, Campos("CndCampoN2", "Motivo", "CndOperN2", "contiene", "CndValorN2", "puente", "CndResN2", ""), "Button_Guardar")
            Dim id = CStr(Site.DbScalar("SELECT max(ID) FROM REGLA WHERE Nombre = 'Puentes'"))
            Dim hija = "SELECT count(*) FROM REGLA_CONDICION WHERE IdPadre IS NOT NULL AND Campo = 'Motivo' AND IdVersion IN (SELECT Id FROM REGLA_VERSION WHERE IdRegla = " & id & ")"
            Try
                Dim url = Editor & "?id=" & id
                page = Site.GetPage(admin, url).Html
                Assert.Matches("id=""CndCampo\d+""[^>]*>.*id=""CndCampo\d+""", page.Replace(vbLf, " "))
                Site.PostBack(admin, url, page, Nothing, "Button_Guardar")
                Assert.Equal(1L, CLng(Site.DbScalar(hija)))

                Dim nuevo = "WFProceso.aspx?Id=0&TA=5&TP=1&navigate=1"
                page = Site.GetPage(ana, nuevo).Html
                ana.PostAsync("ws/ajxproceso.ashx?m=autocompleteProyecto_Select", New StringContent("{""identif"":""WFProceso0"",""value"":""1""}", Encoding.UTF8, "application/json")).Wait()
                Dim r = Site.PostBack(ana, nuevo, page, Campos("TAsunto", "Puente", "CF_vacaciones_peticion$Campo_dias", "3", "CF_vacaciones_peticion$Campo_motivo", "puente de mayo"), "guardar")
                Dim item = r.Location.Substring(r.Location.LastIndexOf("WFProceso.aspx", StringComparison.Ordinal))
                r = Site.PostBack(ana, item, Site.GetPage(ana, item).Html, Campos("INFO_BIFURCACION_ID", "1"), "TabButtonGuardar_pButton")
                Assert.Contains("No se pueden pedir más de 15 días seguidos", r.Html)
                Assert.Equal(1L, CLng(Site.DbScalar("SELECT CatalogFaseId FROM Proceso WHERE IdAgenda = " & Regex.Match(item, "Id=(\d+)").Groups(1).Value)))
            Finally
                Site.DbScalar("DELETE FROM REGLA_APLICACION WHERE IdRegla = " & id)
            End Try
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
