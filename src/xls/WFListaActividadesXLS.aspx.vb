''' <summary>
''' The Excel download of the activity list: the list's print view of the stored node (NodeTag) in
''' Excel form, which answers it as an attachment.
''' </summary>
Public Class WFListaActividadesXLS
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Redirect("../WFListaActividades.aspx?Identif=" & HttpUtility.UrlEncode(Request.QueryString("Identif")) & "&NodeTag=" & HttpUtility.UrlEncode(Request.QueryString("NodeTag")) & "&Exc=1", False)
    End Sub
End Class
