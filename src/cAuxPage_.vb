''' <summary>
''' What a page keeps in the session between requests: the user's context, the session slot's
''' name and the page's form.
''' </summary>
<Serializable()> Public Class cAuxPage_
    Public pb_Com As cComunArea
    Public vSesionName As String = String.Empty
    Public Formulario As cCatalogFormulario
    Public pControlesOcultosParaVisualizarCapaModal As New Collection

    ''' <summary>Reopens the database after the object came back from the session.</summary>
    Public Sub ReabrirBD_()
        If Not pb_Com Is Nothing Then pb_Com.BaseDatos.ReAbrir()
    End Sub
End Class

Namespace ASP
    ''' <summary>The application class; no Global.asax is shipped.</summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
