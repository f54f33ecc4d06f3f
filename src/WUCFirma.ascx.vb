''' <summary>
''' The signature dialog: it shows the signature application at URLTk. When the documents are
''' signed, the application clicks ButtonFirmado, which runs Metodo_Guardar; Cerrar (ButtonCancelar)
''' closes it and leaves the phase as it was.
''' </summary>
Public Class WUCFirma
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Has the signature of an image button's click handler, so a page's save handler of that kind
    ''' can be assigned to Metodo_Guardar; ButtonFirmado_Click calls it with an ImageClickEventArgs
    ''' at position 0,0.
    ''' </summary>
    Public Delegate Sub DelGuardar(ByVal sender As Object, ByVal e As ImageClickEventArgs)

    Protected WithEvents DivVentana As HtmlGenericControl
    Protected WithEvents IFrameFirma As HtmlGenericControl
    Protected WithEvents ButtonFirmado As Button
    Protected WithEvents ButtonCancelar As Button
    Protected WithEvents SpanCancelar As HtmlGenericControl
    Protected WithEvents ImgCancelar As HtmlImage
    Protected WithEvents SpanTxtCancelar As HtmlGenericControl

    Public Pag As Page
    Public Metodo_Guardar As DelGuardar

    ''' <summary>
    ''' Write-only: it only sets the iframe's src, so the signature application loads inside the
    ''' dialog. Nothing reads the value back.
    ''' </summary>
    Public WriteOnly Property URLTk As String
        Set(ByVal Valor As String)
            IFrameFirma.Attributes("src") = Valor
        End Set
    End Property

    Public WriteOnly Property URLImagenCancelar As String
        Set(ByVal Valor As String)
            ImgCancelar.Src = Valor
        End Set
    End Property

    Public WriteOnly Property TxtCancelar As String
        Set(ByVal Valor As String)
            SpanTxtCancelar.InnerText = Valor
        End Set
    End Property

    ''' <summary>
    ''' Shows the window and pushes the parent's id onto the page's modal stack through
    ''' WUCResponder.CapaModal. Both click handlers pop it again.
    ''' </summary>
    Public Sub ExpandirVistaModal()
        DivVentana.Style("display") = "block"
        WUCResponder.CapaModal(Me, True)
    End Sub

    Private Sub ButtonCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancelar.Click
        WUCResponder.CapaModal(Me, False)
    End Sub

    ''' <summary>
    ''' Closes the layer first. When no Metodo_Guardar was assigned, the click only closes the
    ''' dialog.
    ''' </summary>
    Private Sub ButtonFirmado_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFirmado.Click
        WUCResponder.CapaModal(Me, False)
        If Metodo_Guardar IsNot Nothing Then Metodo_Guardar(sender, New ImageClickEventArgs(0, 0))
    End Sub
End Class
