Namespace _Apunte

    Partial Public Class cCatalogFormulario
        ''' <summary>A second form shown over this one (a branch's form), and the branch it belongs to.</summary>
        Public FormularioAsociado As cCatalogFormulario
        Public FormularioAsociado_Bifurcacion As cCatalogProcesoRespuesta
    End Class

    ''' <summary>The form control as the process page uses it: built on demand, saved as the item's record, with a modal form over it.</summary>
    Partial Public Class cControlFormulario
        Public Delegate Sub DelCerrarVentana(ByVal sender As Object, ByVal e As EventArgs)

        Public MostrarBotonDeGrabar As Boolean = True
        ''' <summary>The phase's data to compare with (kept for the form; the form shows its own values).</summary>
        Public Datos2Compare As Object
        Public aViewState As StateBag
        Public DelegadoParaCerrarVentana As DelCerrarVentana
        Public ModoRenderizacion As cCatalogFormulario.eModoRenderizacion = cCatalogFormulario.eModoRenderizacion.Responsive_WorkFlow
        ''' <summary>Where a modal form (a branch's form) is built over this one; Nothing until one is.</summary>
        Public ControlParaCrearFormulariosModales As Control

        ''' <summary>The control for a form on a page, with its change marker; its id comes from the form's name.</summary>
        Public Shared Function GetApropiateControlFormulario(ByVal Pagina As Page, ByVal Formulario As cCatalogFormulario, ByVal Tocado As HiddenField) As cControlFormulario
            Dim C As New cControlFormulario(Formulario, False, Tocado, False)
            C.ID = "CF_" & Formulario.Nombre.Replace(".", "_")
            Return C
        End Function

        Public ReadOnly Property Formulario As cCatalogFormulario
            Get
                Return pFormulario
            End Get
        End Property

        Public ReadOnly Property NombreControl As String
            Get
                Return ID
            End Get
        End Property

        ''' <summary>A height that fits the fields (px).</summary>
        Public ReadOnly Property Altoform_ As Integer
            Get
                Dim Alto As Integer = If(MostrarTitulo, 40, 0)
                For Each Campo As cCatalogProcesoCampo In pFormulario.CamposFormulario
                    Alto += If(Campo.Tipo = cCatalogProcesoCampo.eTipoCampo.TextoLargo, 110, 46)
                Next
                Dim Modal As cControlCampoConFormularioModal = TryCast(ControlParaCrearFormulariosModales, cControlCampoConFormularioModal)
                If Modal IsNot Nothing AndAlso Modal.MiControlFormularioModal IsNot Nothing Then Alto += Modal.MiControlFormularioModal.Altoform_ + 50
                Return Alto
            End Get
        End Property

        Public ReadOnly Property Anchoform As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Draws the form, read-only or editable, with the branch's form over it when one was opened.</summary>
        Public Sub ConstruirControl(ByVal aSoloLectura As Boolean, ByVal Reservado As Integer, ByVal Reservado2 As Integer, ByVal HaCambiadoElFormulario As Boolean, ByVal Reservado3 As Boolean)
            SoloLectura = aSoloLectura
            ConstruirCampos()
            ControlParaCrearFormulariosModales = Nothing
            Dim Bifurcacion As cCatalogProcesoRespuesta = pFormulario.FormularioAsociado_Bifurcacion
            If pFormulario.FormularioAsociado IsNot Nothing AndAlso Bifurcacion IsNot Nothing Then
                ConstruirFormularioModal(pFormulario.FormularioAsociado.Nombre, pFormulario.IdRegistroDatos, Bifurcacion.FormularioSoloLectura, True, Nothing, True, String.Empty, String.Empty)
            End If
        End Sub

        ''' <summary>Whether the values can be saved; Mensaje tells why not.</summary>
        Public Function ValidarFormulario(ByRef Mensaje As String, ByVal Reservado As Boolean, ByVal Reservado2 As Boolean) As Boolean
            Return cUtilCadena.IsNull(Mensaje)
        End Function

        ''' <summary>
        ''' Saves the values (taken by Web2Form) as record Id. A read-only form has nothing to save.
        ''' Validation, when asked, runs before; ValidacionCorrecta tells whether it passed.
        ''' </summary>
        Public Function SaveForm_(ByVal Id As String, ByRef Mensaje As String, ByVal ValidarAlGuardar As Boolean, ByVal ValidarPreviamente As Boolean, ByRef ValidacionCorrecta As Boolean,
                                  ByVal Reservado As Boolean, ByVal ConTransacciones As Boolean) As Boolean
            If (ValidarAlGuardar Or ValidarPreviamente) AndAlso Not ValidarFormulario(Mensaje, False, False) Then ValidacionCorrecta = False : Return False
            If SoloLectura Then Return True
            pFormulario.IdRegistroDatos = Id
            Return pFormulario.GuardarDatosDelFormulario(Mensaje)
        End Function

        ''' <summary>Builds a form (by name, over record Id) in a modal layer over this one.</summary>
        Public Sub ConstruirFormularioModal(ByVal Nombre As String, ByVal Id As String, ByVal aSoloLectura As Boolean, ByVal Reservado As Boolean, ByVal Contenedor As Control,
                                           ByVal Reservado2 As Boolean, ByVal Reservado3 As String, ByVal Reservado4 As String)
            Dim Modal As cControlCampoConFormularioModal = TryCast(Contenedor, cControlCampoConFormularioModal)
            If Modal Is Nothing Then
                Modal = If(pFormulario.FormularioAsociado_Bifurcacion Is Nothing, New cControlCampoConFormularioModal, New cControlFormularioAsociado_Bifurcacion)
                Modal.ID = "MF_" & Me.ID
                Controls.Add(Modal)
                ControlParaCrearFormulariosModales = Modal
            End If
            Dim F As New cCatalogFormulario_Proceso(pFormulario.MiCom, Nombre)
            F.LoadXNombre(Nombre, Nothing, True, False, String.Empty, String.Empty, False)
            F.CargarDatosDelformularioXDatosProceso(Id)
            Modal.Controls.Clear()
            Modal.MiControlFormularioModal = GetApropiateControlFormulario(Page, F, pTocado)
            Modal.MiControlFormularioModal.MostrarTitulo = True
            Modal.Controls.Add(Modal.MiControlFormularioModal)
            Modal.MiControlFormularioModal.ConstruirControl(aSoloLectura, 0, 0, True, False)
            Dim Bifurcacion As cCatalogProcesoRespuesta = pFormulario.FormularioAsociado_Bifurcacion
            If Bifurcacion IsNot Nothing Then
                ' Accepting the branch's form advances through the branch (its hidden button, RadioButtonAvanzarDesdeFormularioDeFase_Click).
                Dim Aceptar As New HtmlInputButton With {.Value = pFormulario.MiCom.GetWord("¬Aceptar", Nothing)}
                Aceptar.Attributes("class") = "btn btn-default PWButton"
                Aceptar.Attributes("onclick") = "$('#INFO_BIFURCACION_ID').val('" & Bifurcacion.Id & "'); $('#BTN_BIFURCACION_CAMBIARFORMULARIO_POST_" & Bifurcacion.Id & "').click();"
                Modal.Controls.Add(Aceptar)
            End If
            Modal.Style("display") = "block"
            ' The page sized the form's container for the form alone.
            Dim Caja As HtmlControl = TryCast(Parent, HtmlControl)
            If Caja IsNot Nothing AndAlso Caja.Style("height") IsNot Nothing Then Caja.Style("height") = (Altoform_ + 30) & "px"
        End Sub
    End Class

    ''' <summary>A layer holding a modal form over a form.</summary>
    Public Class cControlCampoConFormularioModal
        Inherits HtmlGenericControl
        Implements INamingContainer

        Public MiControlFormularioModal As cControlFormulario

        Public Sub New()
            MyBase.New("div")
            Attributes("class") = "PWFormularioModal"
        End Sub

        ''' <summary>Closes the layer: the form under it forgets the form it showed.</summary>
        Public Sub CerrarModal()
            Style("display") = "none"
            MiControlFormularioModal = Nothing
            Dim Principal As cControlFormulario = TryCast(Parent, cControlFormulario)
            If Principal IsNot Nothing Then Principal.pFormulario.FormularioAsociado = Nothing : Principal.pFormulario.FormularioAsociado_Bifurcacion = Nothing
        End Sub
    End Class

    ''' <summary>The modal layer of a branch's own form: saving from it advances through the branch.</summary>
    Public Class cControlFormularioAsociado_Bifurcacion
        Inherits cControlCampoConFormularioModal
    End Class
End Namespace
