''' <summary>What WFProceso keeps in the session between requests (key "WFProceso" + item id).</summary>
<Serializable()> Public Class cWFProcesoAux_
    Inherits cAuxPage_

    Public pAgenda As cAgenda
    Public AuxClaveToken As String = String.Empty
    Public pParamModoPreviewPlan As Boolean = False
    Public Hidden_IndicativoModal_Value As String = String.Empty
    Public HiddenVistaProcMemoriaEstado_Value As String = String.Empty
    Public INFO_BIFURCACION_NOMBREFORM_Value As String = String.Empty
    Public INFO_BIFURCACION_READONLY_Value As String = String.Empty
    Public INFO_DivDatosActividad_Visible_Value As String = String.Empty
    Public INFO_DivToolbar_Visible_Value As String = String.Empty
    Public pTabFormularioMostrado As String = String.Empty
    Public UltimoFormuladoMostrado As String = String.Empty
    Public RespondiendoCambioDeFase As Boolean = False
    Public FirmandoDocumentos As Boolean = False
    Public CancelandoFirmaDocumentos As Boolean = False
    Public pEsperandoRespuesta As Boolean = False
    Public YaHayRespuestasEnEstaFase As Boolean = False
    Public AuxGuardarYSalir As Boolean = False
    ''' <summary>The employee picked for a selectable role while advancing.</summary>
    Public pEmpleado_RolSelecionable As cEmpleado
    ''' <summary>A file being added (not stored yet).</summary>
    Public pFicheroTemporal As cAgendaArchivo
    ''' <summary>The schedule's day, in the user's time zone.</summary>
    Public Fecha_Horario As New cCIBFecha
    ''' <summary>When the user last opened the item before this visit.</summary>
    Public Fecha_AnteriorAcceso As New cCIBFecha
    ''' <summary>The page's buttons by group (cCatalogProcesoBotones.Get_SeccionesDeBotones).</summary>
    Public SListBotones As SortedList
    Public ContadorDeRespuestas As Integer
    Public ContadorDeRespuestasSinLeer As Integer
    Public ContadorDeParticipantes As Integer
    Public ContadorDeParticipantesSinLeer As Integer
    Public ContadorDeArchivos As Integer
    Public ContadorDeArchivosSinLeer As Integer
    Public ContadorDeFases As Integer
    Public ContadorDeFasesSinLeer As Integer


    ''' <summary>Ends the request's use of the object: its connection is closed (ReabrirBD_ opens it again).</summary>
    Public Sub dispose()
        If pb_Com IsNot Nothing Then pb_Com.BaseDatos.Cerrar()
    End Sub
End Class

''' <summary>A custom action button on the process page's toolbar.</summary>
Public Class cDynTabbuttonAccion
    Inherits Button
End Class
