''' <summary>
''' The answer dialog: a text and Aceptar. The text is kept for the page's next save, or saved at
''' once through Metodo_Guardar when GuardarAlAceptar says so.
''' </summary>
Public Class WUCResponder
    Inherits System.Web.UI.UserControl

    Public Delegate Sub DelGuardar(ByVal sender As Object, ByVal e As ImageClickEventArgs)

    Protected WithEvents DivVentana As HtmlGenericControl
    Protected WithEvents SpanCabecera As HtmlGenericControl
    Protected WithEvents TxtRespuesta As HtmlTextArea
    Protected WithEvents ButtonAceptarRespuesta As Button
    Protected WithEvents SpanCancelar As HtmlGenericControl
    Protected WithEvents ImgCancelar As HtmlImage

    Public Pag_ As Page
    Public CCom As cComunArea
    Public GuardarAlAceptar As Boolean = False
    Public Metodo_Guardar As DelGuardar
    Public Metodo_ActualizarRespuestas As DelGuardar

    Public WriteOnly Property TxtCabecera As String
        Set(ByVal Valor As String)
            SpanCabecera.InnerText = Valor
        End Set
    End Property

    Public WriteOnly Property TxtAceptar As String
        Set(ByVal Valor As String)
            ButtonAceptarRespuesta.Text = Valor
        End Set
    End Property

    Public WriteOnly Property TxtCancelar As String
        Set(ByVal Valor As String)
            SpanCancelar.Attributes("title") = Valor
        End Set
    End Property

    Public WriteOnly Property IcoCancelar As String
        Set(ByVal Valor As String)
            ImgCancelar.Src = Valor
        End Set
    End Property

    Public WriteOnly Property CssBotones As String
        Set(ByVal Valor As String)
            ButtonAceptarRespuesta.CssClass = Valor
            SpanCancelar.Attributes("class") = Valor
        End Set
    End Property

    ''' <summary>The answer written and not saved yet.</summary>
    Public Property Respuesta As String
        Get
            Return TxtRespuesta.Value
        End Get
        Set(ByVal Valor As String)
            TxtRespuesta.Value = Valor
        End Set
    End Property

    ''' <summary>Opens the dialog.</summary>
    Public Sub ExpandirVistaModal()
        DivVentana.Style("display") = "block"
    End Sub

    Private Sub ButtonAceptarRespuesta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAceptarRespuesta.Click
        Dim Args As New ImageClickEventArgs(0, 0)
        If GuardarAlAceptar AndAlso Metodo_Guardar IsNot Nothing Then Metodo_Guardar(sender, Args)
        If Metodo_ActualizarRespuestas IsNot Nothing Then Metodo_ActualizarRespuestas(sender, Args)
    End Sub
End Class
