Namespace _Apunte

    ''' <summary>An application error that is written to the log when raised; IdLog is its log row (0 when not logged).</summary>
    <Serializable()> Public Class cCIBException
        Inherits Exception

        Public IdLog As Long = 0

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Com As cComunArea, ByVal Mensaje As String, ByVal Origen As String)
            MyBase.New(Mensaje)
            If Not Com Is Nothing Then IdLog = Com.Log(Mensaje, "ERROR", Nothing, Origen)
        End Sub
    End Class
End Namespace
