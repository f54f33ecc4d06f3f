''' <summary>
''' What the signature application asks the intranet about a token (cTokenFirma): GET ?tk= lists
''' its documents as JSON [{documento, firmado}]; POST ?tk= records them signed by the token's
''' user. An unknown token answers 404.
''' </summary>
Public Class firmas
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Contexto As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Bd As New cbasedatos
        Try
            Dim Token As String = If(Contexto.Request.QueryString("tk"), String.Empty)
            If Contexto.Request.HttpMethod = "POST" Then Bd.Ejecutar("UPDATE AgendaFirma SET Firmado = 1, Fecha = datetime('now','localtime') WHERE Token = @p0", Token)
            Dim s As New cSelect_(Bd, "SELECT Documento, Firmado FROM AgendaFirma WHERE Token = @p0 ORDER BY Documento", Token)
            If s.EOF Then Contexto.Response.StatusCode = 404 : Exit Sub
            Dim Lista As New List(Of Dictionary(Of String, Object))
            Do Until s.EOF
                Lista.Add(New Dictionary(Of String, Object) From {{"documento", s.Campo("Documento") & ""}, {"firmado", s.CampoNumSiExiste("Firmado") <> 0}})
                s.MoveNext()
            Loop
            Contexto.Response.ContentType = "application/json"
            Contexto.Response.Write(New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(Lista))
        Finally
            Bd.Cerrar()
        End Try
    End Sub
End Class
