Namespace _Apunte

    Partial Public Class cEmpleado
        Private pPuesto As cPuesto

        ''' <summary>The employee's post (Nothing without one), read once unless Recargar.</summary>
        Public Function Puesto(ByVal Recargar As Boolean) As cPuesto
            If IdPuesto = 0 Then Return Nothing
            If pPuesto Is Nothing Or Recargar Then
                Dim s As New cSelect_(pCom.BaseDatos, "SELECT Id, Nombre, PanelDeControl FROM Puesto WHERE Id = @p0", IdPuesto)
                If s.EOF Then Return Nothing
                pPuesto = New cPuesto With {.Id = IdPuesto, .Nombre = s.Campo("Nombre") & "", .PanelDeControl = s.Campo("PanelDeControl") & ""}
            End If
            Return pPuesto
        End Function
    End Class

    ''' <summary>A job post; PanelDeControl names the form its holders see on the start page.</summary>
    <Serializable()> Public Class cPuesto
        Public Id As Long
        Public Nombre As String = String.Empty
        Public PanelDeControl As String = String.Empty
    End Class
End Namespace
