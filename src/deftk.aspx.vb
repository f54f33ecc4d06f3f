''' <summary>
''' The landing page of a token (cToken): deftk.aspx?tk= spends one use of the user's token and goes
''' on to the page its action stands for; an unknown, spent or expired token is refused.
''' </summary>
Public Class deftk
    Inherits System.Web.UI.Page

    Private cCom As cComunArea

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim Preferencias As cPreferenciasDeUsuario = Nothing
        cCom = cUtilMisc.PrepararPagina_(Me, Preferencias, False, String.Empty, False, False, False, 0, True)
        Dim Accion As String = cToken.Consumir(cCom, If(Request.QueryString("tk"), String.Empty))
        ' [@VALMELORFunc!OpenPreview(<id>,<print>)]: the item's print view.
        Dim Vista As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(If(Accion, String.Empty), "^\[@VALMELORFunc!OpenPreview\((\d+),(\d+)\)\]$")
        If Not Vista.Success Then
            Response.StatusCode = 403
            Response.Write(HttpUtility.HtmlEncode(cCom.GetWord("¬El enlace no es válido o ya se ha usado", Nothing)))
            Exit Sub
        End If
        Response.Redirect("./WFProcesoPrint.aspx?id=" & Vista.Groups(1).Value & "&print=" & Vista.Groups(2).Value, False)
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        cUtilMisc.SalirDeLaPagina(cCom, Session)
    End Sub
End Class
