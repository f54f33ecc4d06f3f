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
    ''' <summary>
    ''' Whom the answer kept for the save (WUCResponderajx) marks unread, as the dialog's reply /
    ''' notify choice said: everyone else (Todos) or else the creator.
    ''' </summary>
    Public RespuestaTodos As Boolean = True
    Public RespuestaCreador As Boolean = True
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

#Region "Contadores de las secciones: todos, y los llegados desde el anterior acceso del usuario"
    Private Function Contar(ByVal Tabla As String, ByVal ColumnaFecha As String, ByVal SoloNuevos As Boolean) As Integer
        If pAgenda Is Nothing OrElse cUtilCadena.IsNull(pAgenda.IdAgenda) Then Return 0
        Dim Desde As Object = If(SoloNuevos, Fecha_AnteriorAcceso.ToSql, Nothing)
        Return CInt(pb_Com.BaseDatos.Escalar("SELECT COUNT(*) FROM " & Tabla & " WHERE IdAgenda = @p0 AND (@p1 IS NULL OR " & ColumnaFecha & " > @p1)", pAgenda.IdAgenda, Desde))
    End Function

    Public ReadOnly Property ContadorDeRespuestas As Integer
        Get
            Return Contar("AgendaRespuesta", "Fecha", False)
        End Get
    End Property

    Public ReadOnly Property ContadorDeRespuestasSinLeer As Integer
        Get
            Return Contar("AgendaRespuesta", "Fecha", True)
        End Get
    End Property

    Public ReadOnly Property ContadorDeParticipantes As Integer
        Get
            Return Contar("AgendaTrabajo", "CuandoIncorpora", False)
        End Get
    End Property

    Public ReadOnly Property ContadorDeParticipantesSinLeer As Integer
        Get
            Return Contar("AgendaTrabajo", "CuandoIncorpora", True)
        End Get
    End Property

    Public ReadOnly Property ContadorDeArchivos As Integer
        Get
            Return Contar("AgendaArchivo", "Fecha", False)
        End Get
    End Property

    Public ReadOnly Property ContadorDeArchivosSinLeer As Integer
        Get
            Return Contar("AgendaArchivo", "Fecha", True)
        End Get
    End Property

    Public ReadOnly Property ContadorDeFases As Integer
        Get
            Return Contar("ProcesoHistorico", "Fecha", False)
        End Get
    End Property

    Public ReadOnly Property ContadorDeFasesSinLeer As Integer
        Get
            Return Contar("ProcesoHistorico", "Fecha", True)
        End Get
    End Property
#End Region


    ''' <summary>Ends the request's use of the object: its connection is closed (ReabrirBD_ opens it again).</summary>
    Public Sub dispose()
        If pb_Com IsNot Nothing Then pb_Com.BaseDatos.Cerrar()
    End Sub
End Class

''' <summary>A custom action button on the process page's toolbar.</summary>
Public Class cDynTabbuttonAccion
    Inherits Button
End Class

''' <summary>What a repository tree page keeps between requests: the repository, the tree as the user has it, the node and form shown.</summary>
<Serializable()> Public Class cWFEstructuraFormAux2_
    Inherits cAuxPage_
    Public pIdRep As String
    Public pInfoEd As cRepositorioInfoEdicion
    Public pSelNode As cRespositorioNodo
    Public PrimeraVez As Boolean = True
    Public pHidden_IndicativoModal As String
    Public pFalsoArbol As New cMemoriaNodoRepositorio(Nothing, True)
    <NonSerialized()> Private pRep As cRepositorio

    Public ReadOnly Property Rep As cRepositorio
        Get
            If pRep Is Nothing OrElse pRep.Id <> pIdRep Then pRep = pb_Com.RepositorioXId(pIdRep, Nothing)
            Return pRep
        End Get
    End Property
End Class

''' <summary>What the form designer page keeps between requests: the repository it was opened for, the element and value to select.</summary>
<Serializable()> Public Class cWFDisenoAux_
    Inherits cAuxPage_
    Public IdRep As String
    Public ForzarSeleccionElemento As String = String.Empty
    Public ForzarSeleccionValor As String = String.Empty

    Public ReadOnly Property Rep As cRepositorio
        Get
            Return pb_Com.RepositorioXId(IdRep, Nothing)
        End Get
    End Property
End Class
