Namespace _Apunte

    ''' <summary>What identifies a person: contract and national id.</summary>
    <Serializable()> Public Class cEmpleadoBase
        Public IDContrato As String = String.Empty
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

        ''' <summary>The employees' columns, by contract (alias c; e the employee, a the area, p the post).</summary>
        Friend Const SQL_EMPLEADOS As String = "SELECT e.Id, c.Id AS IdContrato, e.Nombre, e.Apellidos, e.DNI, e.Login, c.IdArea, a.Nombre AS NbArea, c.IdPuesto, p.Nombre AS NbPuesto, c.Activo, c.SuperAdministrador, e.TimeZone FROM Contrato c JOIN Empleado e ON e.Id = c.IdEmpleado LEFT JOIN Area a ON a.Id = c.IdArea LEFT JOIN Puesto p ON p.Id = c.IdPuesto"

        ''' <summary>Loads the employee of a contract id; False when there is none (or the id is no number).</summary>
        Public Function LoadXContrato(ByVal Contrato As Object) As Boolean
            If Not IsNumeric(Contrato) Then Return False
            Dim s As New _Comunes.cSelect_(pCom.BaseDatos, SQL_EMPLEADOS & " WHERE c.Id = @p0", Contrato)
            If s.EOF Then Return False
            Leer(s)
            Return True
        End Function

        ''' <summary>Fills the employee from the cursor's current row (SQL_EMPLEADOS).</summary>
        Friend Sub Leer(ByVal s As _Comunes.cSelect_)
            Id = s.Campo("Id") : IDContrato = s.Campo("IdContrato")
            Nombre = s.Campo("Nombre") & "" : Apellidos = s.Campo("Apellidos") & "" : DNI = s.Campo("DNI") & "" : Login = s.Campo("Login") & ""
            IdArea = s.CampoNumSiExiste("IdArea") : NbArea = s.Campo("NbArea") & ""
            IdPuesto = s.CampoNumSiExiste("IdPuesto") : NbPuesto = s.Campo("NbPuesto") & ""
            Activo = s.CampoNumSiExiste("Activo") <> 0 : SuperAdministrador = s.CampoNumSiExiste("SuperAdministrador") <> 0
            TimeZone = s.Campo("TimeZone") & ""
        End Sub
    End Class
End Namespace
