''' <summary>Draws a catalogue form on a page.</summary>
Public Module cUtilForm

    ''' <summary>
    ''' Adds the form to the container as a control with the given id, read-only or editable;
    ''' Tocado is the hidden field marked when a value is edited (Nothing: no marking).
    ''' Autonomo: a form that stands on its own, headed by its title and with its own Guardar.
    ''' </summary>
    Public Function CrearControlFormulario_(ByVal Formulario As cCatalogFormulario, ByVal Contenedor As Control, ByVal Pagina As Page, ByVal SoloLectura As Boolean,
                                            ByVal Id As String, ByVal Tocado As HiddenField, Optional ByVal Autonomo As Boolean = False,
                                            Optional ByVal Reservado As Boolean = False, Optional ByVal Reservado2 As Boolean = False, Optional ByVal Reservado3 As Boolean = False,
                                            Optional ByVal Reservado4 As Object = Nothing, Optional ByVal Reservado5 As Object = Nothing) As cControlFormulario
        Dim C As New cControlFormulario(Formulario, SoloLectura, Tocado, Autonomo) With {.ConBotonGuardar = Autonomo}
        C.ID = Id
        Contenedor.Controls.Add(C)
        C.ConstruirCampos()
        Return C
    End Function

    ''' <summary>Sends the file that a form's file field names (one of the item's files) to the browser.</summary>
    Public Sub DownloadFileFromCampo(ByVal Com As cComunArea, ByVal Pagina As Page, ByVal Formulario As cCatalogFormulario, ByVal IdAgenda As String, ByVal NombreCampo As String)
        If Not Formulario.CamposFormulario.Contains(NombreCampo) Then Exit Sub
        Dim Agenda As New cAgenda(Com)
        Agenda.LoadXId(IdAgenda)
        For Each A As cAgendaArchivo In Agenda.Archivos(False)
            If A.Nombre = CType(Formulario.CamposFormulario(NombreCampo), cCatalogProcesoCampo).Valor Then cAuxProceso.AbrirArchivo_Agenda(Com, Agenda, A.Id, Pagina) : Exit Sub
        Next
    End Sub
End Module
