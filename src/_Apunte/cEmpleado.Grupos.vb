Namespace _Apunte

    Partial Public Class cEmpleado
        ''' <summary>
        ''' Cache for GruposContrato: Nothing until the first read, then kept until a call asks to
        ''' reload.
        ''' </summary>
        Private pGrupos As Collection

#Region "Listas de empleados: colecciones por contrato, con los que ya no están (Activo) incluidos"
        Private Shared Function Lista(ByVal Com As cComunArea, ByVal Condicion As String, ByVal ParamArray Valores() As Object) As Collection
            Dim L As New Collection
            Dim s As New _Comunes.cSelect_(Com.BaseDatos, SQL_EMPLEADOS & " WHERE " & Condicion & " ORDER BY e.Apellidos, e.Nombre", Valores)
            Do Until s.EOF
                Dim E As New cEmpleado(Com)
                E.Leer(s)
                L.Add(E, E.IDContrato)
                s.MoveNext()
            Loop
            Return L
        End Function

        ''' <summary>The employees whose name, surnames, post or DNI contain the text (all for an empty text), among the contracts listed (all for an empty list).</summary>
        Public Shared Function EmpleadosXTextoBusqueda(ByVal Com As cComunArea, ByVal Texto As String, ByVal ConBajas As Boolean, ByVal Permitidos As String, ByVal Reservado As Integer, ByVal Reservado2 As String) As Collection
            ' An empty or Nothing text makes the first test true for every row; otherwise each
            ' column is matched with LIKE '%text%', so a % or _ in the text acts as a wildcard.
            ' Permitidos is a comma list: "3,15" becomes ",3,15," and contract 15 matches through
            ' ",15,", while contracts 1 and 5 do not.
            Return Lista(Com, "(@p0 = '' OR e.Nombre LIKE '%' || @p0 || '%' OR e.Apellidos LIKE '%' || @p0 || '%' OR p.Nombre LIKE '%' || @p0 || '%' OR e.DNI LIKE '%' || @p0 || '%') AND (@p1 = '' OR ',' || @p1 || ',' LIKE '%,' || c.Id || ',%')",
                         If(Texto, String.Empty).Trim, If(Permitidos, String.Empty))
        End Function

        Public Shared Function EmpleadosXArea(ByVal Com As cComunArea, ByVal IdArea As Object, ByVal ConBajas As Boolean, ByVal Reservado As String) As Collection
            Return Lista(Com, "c.IdArea = @p0", IdArea)
        End Function

        Public Shared Function EmpleadosXGrupoContrato(ByVal Com As cComunArea, ByVal IdGrupo As Object, ByVal ConBajas As Boolean, ByVal Reservado As String) As Collection
            Return Lista(Com, "c.Id IN (SELECT ContratoId FROM GrupoContratoMiembro WHERE IdGrupo = @p0)", IdGrupo)
        End Function

        Public Shared Function TodosLosEmpleados(ByVal Com As cComunArea, ByVal ConBajas As Boolean, ByVal Reservado As String) As Collection
            ' A condition true for every row keeps the WHERE that Lista appends valid.
            Return Lista(Com, "1 = 1")
        End Function
#End Region

#Region "Grupos y favoritos del empleado"
        ''' <summary>The employee's own groups, keyed by id (favourites are apart, group "0").</summary>
        Public Function GruposContrato(ByVal Recargar As Boolean) As Collection
            ' Reads the table when nothing is cached or Recargar is set; otherwise a group saved
            ' since the last read is missing from the result.
            If pGrupos Is Nothing Or Recargar Then
                pGrupos = New Collection
                Dim s As New _Comunes.cSelect_(pCom.BaseDatos, "SELECT Id, Nombre FROM GrupoContrato WHERE IdContrato = @p0 ORDER BY Nombre", IDContrato)
                Do Until s.EOF
                    pGrupos.Add(New cGrupoContrato(pCom.BaseDatos) With {.Id = CStr(s.Campo("Id")), .Nombre = s.Campo("Nombre") & "", .IdContrato = IDContrato}, CStr(s.Campo("Id")))
                    s.MoveNext()
                Loop
            End If
            Return pGrupos
        End Function

        ''' <summary>
        ''' Queries on every call whatever Recargar says, unlike GruposContrato; the favourites come
        ''' keyed by contract like the other lists.
        ''' </summary>
        Public Function Leer_Favoritos(ByVal Recargar As Boolean) As Collection
            Return Lista(pCom, "c.Id IN (SELECT ContratoId FROM Favorito WHERE IdContrato = @p0)", IDContrato)
        End Function

        Public Sub AgregarAFavoritos(ByVal Contrato As Object)
            ' The NOT EXISTS guard makes adding an existing favourite do nothing instead of adding
            ' a second row.
            pCom.BaseDatos.Ejecutar("INSERT INTO Favorito (IdContrato, ContratoId) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM Favorito WHERE IdContrato = @p0 AND ContratoId = @p1)", IDContrato, Contrato)
        End Sub

        Public Sub SacarDeFavoritos(ByVal Contrato As Object)
            pCom.BaseDatos.Ejecutar("DELETE FROM Favorito WHERE IdContrato = @p0 AND ContratoId = @p1", IDContrato, Contrato)
        End Sub
#End Region
    End Class

    ''' <summary>A group of people an employee keeps (GrupoContrato, members in GrupoContratoMiembro).</summary>
    <Serializable()> Public Class cGrupoContrato
        Public Id As String = String.Empty
        Public Nombre As String = String.Empty
        ''' <summary>The owner's contract.</summary>
        Public IdContrato As Long
        ''' <summary>
        ''' Not serialized: a deserialized group has no database, so Save, Delete and the member
        ''' methods need an instance built with one.
        ''' </summary>
        <NonSerialized()> Private pBd As cbasedatos

        Public Sub New(ByVal Bd As cbasedatos)
            pBd = Bd
        End Sub

        Public Sub Save()
            ' An empty Id means the group is not stored yet: it is inserted and takes the id the
            ' database gave last; otherwise only the name is updated and the owner stays.
            If cUtilCadena.IsNull(Id) Then
                pBd.Ejecutar("INSERT INTO GrupoContrato (Nombre, IdContrato) VALUES (@p0, @p1)", Nombre, IdContrato)
                Id = pBd.UltimoId.ToString
            Else
                pBd.Ejecutar("UPDATE GrupoContrato SET Nombre = @p0 WHERE Id = @p1", Nombre, Id)
            End If
        End Sub

        Public Function Delete() As Boolean
            ' Members go first, then the group; the result is True only when the group row itself
            ' was deleted, so an unknown Id gives False.
            pBd.Ejecutar("DELETE FROM GrupoContratoMiembro WHERE IdGrupo = @p0", Id)
            Return pBd.Ejecutar("DELETE FROM GrupoContrato WHERE Id = @p0", Id) > 0
        End Function

        Public Function AgregarAlGrupo(ByVal Contrato As Object) As Boolean
            ' Adding a member twice leaves one row, and the result is True either way.
            pBd.Ejecutar("INSERT INTO GrupoContratoMiembro (IdGrupo, ContratoId) SELECT @p0, @p1 WHERE NOT EXISTS (SELECT 1 FROM GrupoContratoMiembro WHERE IdGrupo = @p0 AND ContratoId = @p1)", Id, Contrato)
            Return True
        End Function

        Public Function SacarDelGrupo(ByVal Contrato As Object) As Boolean
            Return pBd.Ejecutar("DELETE FROM GrupoContratoMiembro WHERE IdGrupo = @p0 AND ContratoId = @p1", Id, Contrato) > 0
        End Function
    End Class

    ''' <summary>A contract that holds a role.</summary>
    <Serializable()> Public Class cContratoRolInfo
        Public IdContrato As Long
    End Class

    ''' <summary>A group of roles (GrupoRoles): the contracts of its roles.</summary>
    Public Class cGrupoRoles
        Public Id As String = String.Empty
        Public ContratosRol As New List(Of cContratoRolInfo)
        Private pCom As cComunArea

        Public Sub New(ByVal Com As cComunArea)
            pCom = Com
        End Sub

        Public Function LoadXId(ByVal aId As String, ByVal Reservado As Object) As Boolean
            ' An unknown id returns False with Id and ContratosRol left as they were.
            If pCom.BaseDatos.Escalar("SELECT Id FROM GrupoRoles WHERE Id = @p0", aId) Is Nothing Then Return False
            Id = aId
            ' Collects once each contract holding any role of the group; the results are added to
            ' ContratosRol without emptying it first, so a second load adds them again.
            Dim s As New cSelect_(pCom.BaseDatos, "SELECT DISTINCT ContratoId FROM CatalogRolContrato WHERE IdRol IN (SELECT IdRol FROM GrupoRolesRol WHERE IdGrupo = @p0)", aId)
            Do Until s.EOF
                ContratosRol.Add(New cContratoRolInfo With {.IdContrato = CLng(s.Campo("ContratoId"))})
                s.MoveNext()
            Loop
            Return True
        End Function
    End Class
End Namespace
