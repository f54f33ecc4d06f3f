Namespace _Apunte

    ''' <summary>A macro: the activity, client, project, mode and subject a new item starts with (table MacroAgenda).</summary>
    <Serializable()> Public Class cMacroAgenda
        Public Id As String = String.Empty
        Public IdActividad As String = String.Empty
        Public IdCliente As String = String.Empty
        Public IdProyecto As String = String.Empty
        Public Modo As eModoAgenda = eModoAgenda.ModoParticipanteNormal
        Public Asunto As String = String.Empty
        <NonSerialized()> Private pBd As cbasedatos

        Public Sub New(ByVal Bd As cbasedatos)
            pBd = Bd
        End Sub

        ''' <summary>Loads the macro; False when it does not exist.</summary>
        Public Function LoadXId(ByVal aId As String) As Boolean
            Dim s As New cSelect_(pBd, "SELECT * FROM MacroAgenda WHERE Id = @p0", aId)
            If s.EOF Then Return False
            Id = CStr(s.Campo("Id")) : IdActividad = s.Campo("IdActividad") & "" : IdCliente = s.Campo("IdCliente") & ""
            IdProyecto = s.Campo("IdProyecto") & "" : Modo = CInt(s.CampoNumSiExiste("Modo")) : Asunto = s.Campo("Asunto") & ""
            Return True
        End Function
    End Class
End Namespace
