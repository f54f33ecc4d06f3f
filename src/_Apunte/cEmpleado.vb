Namespace _Apunte

    ''' <summary>What identifies a person: contract and national id.</summary>
    <Serializable()> Public Class cEmpleadoBase
        Public IDContrato As Long
        Public DNI As String = String.Empty
    End Class

    ''' <summary>An employee as seen through one of their contracts.</summary>
    <Serializable()> Partial Public Class cEmpleado
        Inherits cEmpleadoBase
        Public Id As Long
        Public Nombre As String = String.Empty
        Public Apellidos As String = String.Empty
        Public Login As String = String.Empty
        Public IdArea As Long
        Public NbArea As String = String.Empty
        Public IdPuesto As Long
        Public NbPuesto As String = String.Empty
        Public Activo As Boolean
        Public SuperAdministrador As Boolean
        Public Idioma As String = "es"
        ''' <summary>The employee's time zone (empty: the system's).</summary>
        Public TimeZone As String = String.Empty
        <NonSerialized()> Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public ReadOnly Property NombreCompleto As String
            Get
                Return (Nombre & " " & Apellidos).Trim
            End Get
        End Property

        Public Function LoadXContrato(ByVal Contrato As Long) As Boolean
            Dim s As New _Comunes.cSelect_(pCom.BaseDatos, "SELECT e.Id, c.Id AS IdContrato, e.Nombre, e.Apellidos, e.DNI, e.Login, c.IdArea, a.Nombre AS NbArea, c.IdPuesto, p.Nombre AS NbPuesto, c.Activo, c.SuperAdministrador, e.TimeZone FROM Contrato c JOIN Empleado e ON e.Id = c.IdEmpleado LEFT JOIN Area a ON a.Id = c.IdArea LEFT JOIN Puesto p ON p.Id = c.IdPuesto WHERE c.Id = @p0", Contrato)
            If s.EOF Then Return False
            Id = s.Campo("Id") : IDContrato = s.Campo("IdContrato")
            Nombre = s.Campo("Nombre") & "" : Apellidos = s.Campo("Apellidos") & "" : DNI = s.Campo("DNI") & "" : Login = s.Campo("Login") & ""
            IdArea = s.CampoNumSiExiste("IdArea") : NbArea = s.Campo("NbArea") & ""
            IdPuesto = s.CampoNumSiExiste("IdPuesto") : NbPuesto = s.Campo("NbPuesto") & ""
            Activo = s.CampoNumSiExiste("Activo") <> 0 : SuperAdministrador = s.CampoNumSiExiste("SuperAdministrador") <> 0
            TimeZone = s.Campo("TimeZone") & ""

            Return True
        End Function
    End Class
End Namespace
