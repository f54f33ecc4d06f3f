''' <summary>The modal layer of the form pages.</summary>
Public Module cUtilModal

    ''' <summary>
    ''' Shows the modal and opaque layers while a modal form is open (Indicativo holds a value),
    ''' hiding meanwhile the page's controls listed by id in ControlesOcultos; hides the layers otherwise.
    ''' </summary>
    Public Sub GestionDeCamposModales(ByVal DivModal As HtmlGenericControl, ByVal DivOpaca As HtmlGenericControl, ByVal Indicativo As HtmlInputHidden, ByVal Pagina As Page,
                                      ByVal ControlesOcultos As Collection, ByVal ControlFormulario As cControlFormulario)
        Dim Abierto As Boolean = cUtilCadena.IsNotNull(Indicativo.Value)
        DivModal.Style("display") = If(Abierto, "block", "none")
        DivOpaca.Style("display") = If(Abierto, "block", "none")
        For Each Id As String In ControlesOcultos
            Dim C As HtmlControl = TryCast(Pagina.FindControl(Id), HtmlControl)
            If Not C Is Nothing Then C.Style("visibility") = If(Abierto, "hidden", "visible")
        Next
    End Sub
End Module
