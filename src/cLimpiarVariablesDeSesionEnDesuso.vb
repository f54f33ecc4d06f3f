''' <summary>Frees what a page kept in the session once its window is gone.</summary>
Public Class cLimpiarVariablesDeSesionEnDesuso
    ''' <summary>The control a page adds for it: nothing here, as the session's entries end with the session (InProc).</summary>
    Public Shared Function CreateControl(ByVal Sesion As String, ByVal Com As cComunArea) As Control
        Return New LiteralControl(String.Empty)
    End Function
End Class
