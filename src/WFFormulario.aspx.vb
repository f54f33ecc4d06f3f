''' <summary>
''' One form of a process over an item's data, read-only: WFFormulario.aspx?form=&lt;name&gt;&amp;id=&lt;item&gt;
''' [&amp;titulo=..][&amp;cab=1], as the process page's consult buttons open it. cab=1 shows the header bar.
''' </summary>
Public Class WFFormulario
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents MiXUACOMPATIBLE As HtmlMeta
    Protected WithEvents MyFavicon As HtmlLink
    Protected WithEvents MyStylesheet As HtmlLink
    Protected WithEvents MyBody As HtmlGenericControl
    Protected WithEvents form1 As HtmlForm
    Protected WithEvents BarraPrincipal As WUCCabeceraPrincipal3
    Protected WithEvents content As HtmlGenericControl
    Protected WithEvents Titulo As HtmlGenericControl
    Protected WithEvents DivFormulario As HtmlGenericControl

    Private pCom As cComunArea

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim Preferencias As cPreferenciasDeUsuario = Nothing
        ' The common area is prepared before the Try, so the handler below can pass it to
        ' LogExcepcionYRedirect.
        pCom = cUtilMisc.PrepararPagina_(Me, Preferencias, True, String.Empty, False, False, False, 0, True)
        Try
            Dim IdAgenda As String = cUtilCadena.Str2StrNum(Request.QueryString("id"), String.Empty)
            Dim Agenda As New cAgenda(pCom)
            Agenda.LoadXId(IdAgenda)
            ' Only a participant of the activity may see the form. Any throw here is caught below
            ' and redirected.
            If Agenda.ParticipanteActual Is Nothing Then Throw New cCIBException(pCom, pCom.GetWord("¬No Tiene permisos para acceder a la actividad", Nothing), "WFFormulario")
            Dim F As New cCatalogFormulario_Proceso(pCom, Request.QueryString("form"))
            ' Nombre comes from the "form" query value, and it is named in the error when loading
            ' fails.
            If Not F.LoadXNombre(F.Nombre, Nothing, True) Then Throw New cCIBException(pCom, pCom.GetWord("¬No existe el formulario", Nothing) & " " & F.Nombre, "WFFormulario")
            F.CargarDatosDelformularioXDatosProceso(IdAgenda)
            Dim Control As cControlFormulario = cControlFormulario.GetApropiateControlFormulario(Me, F, Nothing)
            DivFormulario.Controls.Add(Control)
            ' The control is added to DivFormulario before it is built. It is read-only unless
            ' readonly=0, and that includes when the parameter is absent.
            Control.ConstruirControl(Request.QueryString("readonly") <> "0", 0, 0, True, False)
            ' A "titulo" query value replaces the form's own title. Either one is passed through
            ' GetWord.
            Titulo.InnerText = pCom.GetWord(If(cUtilCadena.IsNull(Request.QueryString("titulo")), F.Titulo, Request.QueryString("titulo")), Nothing)
            Title = Titulo.InnerText
            BarraPrincipal.Visible = Request.QueryString("cab") = "1"
            ' The header is initialised only when it is shown.
            If BarraPrincipal.Visible Then BarraPrincipal.InicializarCabecera(pCom, False)
        Catch ex As Exception
            cUtilMisc.LogExcepcionYRedirect(Me, ex, pCom, "WFFormulario", Me)
        End Try
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' This runs on every unload, including after an error redirect.
        cUtilMisc.SalirDeLaPagina(pCom, Session)
    End Sub
End Class
