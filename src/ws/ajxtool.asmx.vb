''' <summary>
''' The process page's calls on the item it shows (found by the page's session state name,
''' identif): its follow-up mark and its answers. Each answers an array whose first item is the
''' error ("" when none).
''' </summary>
<System.Web.Script.Services.ScriptService()>
Public Class ajxtool
    Inherits System.Web.Services.WebService

    Private Function Aux(ByVal identif As String) As cWFProcesoAux_
        Dim A As cWFProcesoAux_ = TryCast(Session(identif), cWFProcesoAux_)
        If A IsNot Nothing Then A.ReabrirBD_()
        Return A
    End Function

    ''' <summary>Switches the user's follow-up mark: error, icon, mark ("1"/"0"), text and title.</summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Function agendaMarca(ByVal identif As String) As String()
        Dim A As cWFProcesoAux_ = Aux(identif)
        If A Is Nothing OrElse A.pAgenda.ParticipanteActual Is Nothing OrElse cUtilCadena.IsNull(A.pAgenda.IdAgenda) Then Return {"¬Sesión caducada"}
        Dim Com As cComunArea = A.pb_Com
        Dim Marca As Boolean = Not A.pAgenda.Marca
        A.pAgenda.ParticipanteActual.Marca = Marca
        Dim Texto As String = Com.GetWord(If(Marca, "¬Quitar marca de seguimiento", "¬Marcar para seguimiento"), Nothing)
        Com.BaseDatos.Cerrar()
        Return {String.Empty, cAppIco.UrlIcoXNombre(If(Marca, "desmarcarseguimiento.gif", "marcarseguimiento.gif"), Com), If(Marca, "1", "0"), Texto, Texto}
    End Function

    ''' <summary>
    ''' Stores an answer at once and marks it unseen for everyone else (t) or for the creator (c).
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Function agendaRespuestaResponder(ByVal identif As String, ByVal t As Boolean, ByVal c As Boolean, ByVal r As String) As String()
        Dim A As cWFProcesoAux_ = Aux(identif)
        If A Is Nothing OrElse cUtilCadena.IsNull(A.pAgenda.IdAgenda) Then Return {"¬Sesión caducada"}
        Try
            If Not A.pAgenda.AddRespuesta(r) Then Return {A.pb_Com.GetWord("¬La respuesta está vacía", Nothing)}
            A.pAgenda.CambiarANoVistoRestoDeParticipantes(t, c)
            A.YaHayRespuestasEnEstaFase = True
            Return {String.Empty}
        Finally
            A.pb_Com.BaseDatos.Cerrar()
        End Try
    End Function
End Class
