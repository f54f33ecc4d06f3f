Namespace _Apunte

    ''' <summary>A repository: a named entry point to a form and its records, with its edit and access info.</summary>
    <Serializable()> Partial Public Class cRepositorio
        ''' <summary>The kind of repository: a tree over a table, a tree of groups and their items, or a form.</summary>
        Public Enum eTipo
            TIPO_TABLA = 1
            TIPO_GRUPO = 2
            InterfazEstructurasNet = 3
            ''' <summary>The directory lookup (WFgesus): people searched in the directory and added as employees.</summary>
            Estructura = 4
            ''' <summary>A report of the report server (a viewer, one report, a folder of reports).</summary>
            JasperReports = 5
        End Enum

        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
        Public TituloExtendido As String = String.Empty
        Public Tipo As eTipo
        Public Desarrollo As Boolean
        Public InfoAcceso As New cRepositorioInfoAcceso
        Public MiCom As cComunArea
        Private pNBFormulario As String = String.Empty
        Private pIdFormulario As String = String.Empty
        Private pInfoEdicion As New cRepositorioInfoEdicion

        Public Sub New(ByVal Com As cComunArea)
            MiCom = Com
        End Sub

        ''' <summary>Loads the repository from its row; False when there is none.</summary>
        Public Function LoadXId(ByVal aId As String) As Boolean
            Dim s As New cSelect_(MiCom.BaseDatos, "SELECT * FROM Repositorio WHERE Id = @p0", aId)
            If s.EOF Then Return False
            Id = s.Campo("Id") & "" : Nombre = s.Campo("Nombre") & "" : TituloExtendido = s.Campo("TituloExtendido") & ""
            Tipo = CInt(s.CampoNumSiExiste("Tipo")) : Desarrollo = s.CampoNumSiExiste("Desarrollo") <> 0
            InfoAcceso.Oculto = s.CampoNumSiExiste("Oculto") <> 0
            pNBFormulario = s.Campo("NBFormulario") & "" : pIdFormulario = s.Campo("IdFormulario") & ""
            pInfoEdicion.Edicion = CInt(s.CampoNumSiExiste("Edicion"))
            pInfoEdicion.Prohibido = s.CampoNumSiExiste("Prohibido") <> 0
            pInfoEdicion.Refresh = s.CampoNumSiExiste("Refresh") <> 0
            Nivel2Expand = CInt(s.CampoNumSiExiste("NivelExpandir"))
            Return True
        End Function

        ''' <summary>The name of the form that shows the repository's records.</summary>
        Public Function Get_NBFormulario() As String
            Return pNBFormulario
        End Function

        ''' <summary>The fixed record the repository shows; empty when the page names it.</summary>
        Public Function Get_IdFormulario() As String
            Return pIdFormulario
        End Function

        Public Function Get_InfoEdicion() As cRepositorioInfoEdicion
            Return pInfoEdicion
        End Function
    End Class

    ''' <summary>The edit levels, lowest first: any level above SoloLectura edits.</summary>
    Public Enum eEdicion
        SoloLectura = 1
        DirectaAControl = 2
    End Enum

    ''' <summary>How a repository's form may be used: not at all (Prohibido), its edit level, and whether it offers a refresh button.</summary>
    <Serializable()> Public Class cRepositorioInfoEdicion
        Public Prohibido As Boolean
        Public Edicion As eEdicion = eEdicion.SoloLectura
        Public Refresh As Boolean
        ''' <summary>The page offers Guardar.</summary>
        Public ConBotonDeGrabar As Boolean
        Public Visible As Boolean = True

        ''' <summary>A node whose form is not shown.</summary>
        Public Shared Function Bloqueado() As cRepositorioInfoEdicion
            Return New cRepositorioInfoEdicion With {.Visible = False}
        End Function
    End Class

    ''' <summary>Who sees a repository: a hidden one is reached by its link only and opens in a tab of its own.</summary>
    <Serializable()> Public Class cRepositorioInfoAcceso
        Public Oculto As Boolean
    End Class
End Namespace
