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
    Protected WithEvents ButtonCancelarRespuesta As Button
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
            ButtonCancelarRespuesta.Text = Valor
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
        CapaModal(Me, True)
    End Sub

    ''' <summary>
    ''' Opens or closes the page's layer that holds the control (its parent): the page keeps its
    ''' open layers as a stack of ids in Hidden_IndicativoModal and shows the top one.
    ''' </summary>
    Friend Shared Sub CapaModal(ByVal Control As Control, ByVal Abrir As Boolean)
        Dim Indicativo As HtmlInputHidden = TryCast(Control.Page.FindControl("Hidden_IndicativoModal"), HtmlInputHidden)
        If Indicativo Is Nothing Then Exit Sub
        Dim Pila As New cStringStack(Indicativo.Value)
        Dim Capa As String = Control.Parent.ID
        If Abrir AndAlso Pila.Peek.Value <> Capa Then Pila.Push(New cStringStackItem(Capa))
        If Not Abrir AndAlso Pila.Peek.Value = Capa Then Pila.Pop()
        Indicativo.Value = Pila.ToString
    End Sub

    Private Sub ButtonCancelarRespuesta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancelarRespuesta.Click
        CapaModal(Me, False)
    End Sub

    Private Sub ButtonAceptarRespuesta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAceptarRespuesta.Click
        CapaModal(Me, False)
        Dim Args As New ImageClickEventArgs(0, 0)
        If GuardarAlAceptar AndAlso Metodo_Guardar IsNot Nothing Then Metodo_Guardar(sender, Args)
        If Metodo_ActualizarRespuestas IsNot Nothing Then Metodo_ActualizarRespuestas(sender, Args)
    End Sub
End Class
