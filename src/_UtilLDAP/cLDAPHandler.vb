Namespace _UtilLDAP

    ''' <summary>
    ''' Searches the directory through Mono's LDAP client (Novell.Directory.Ldap). The connection
    ''' string (option LDAPPLAN_CONEXION) is "host=..;port=..;base=..;usuario=..;clave=.." (the
    ''' bind user and password may be left out for an anonymous bind).
    ''' </summary>
    <Serializable()> Public Class cLDAPHandler
        Private pHost As String = String.Empty
        Private pPuerto As Integer = 389
        Private pBase As String = String.Empty
        Private pUsuario As String = String.Empty
        Private pClave As String = String.Empty

        ''' <summary>Reads the connection string; False (and why, in Mensaje) when it lacks the host or the base.</summary>
        Public Function LoadParametros(ByVal Cadena As String, ByRef Mensaje As String) As Boolean
            For Each Parte As String In If(Cadena, String.Empty).Split(";"c)
                Dim i As Integer = Parte.IndexOf("="c)
                If i < 0 Then Continue For
                Dim Valor As String = Parte.Substring(i + 1).Trim
                Select Case Parte.Substring(0, i).Trim.ToLower
                    Case "host" : pHost = Valor
                    Case "port" : pPuerto = CInt(Val(Valor))
                    Case "base" : pBase = Valor
                    Case "usuario" : pUsuario = Valor
                    Case "clave" : pClave = Valor
                End Select
            Next
            If pHost = String.Empty OrElse pBase = String.Empty Then Mensaje = "LDAPPLAN_CONEXION: host, base" : Return False
            Return True
        End Function

        ''' <summary>
        ''' The entries under the base that the filter finds, keyed by the key property's value, with
        ''' the properties asked for. A failure gives what was found (nothing) and its reason in
        ''' ErrorDesc; Traza holds the steps taken, each after a "^".
        ''' </summary>
        Public Function BuscarEnLDap(ByVal Filtro As String, ByVal Propiedades() As String, ByVal PropiedadClave As String, ByRef ErrorDesc As String, ByRef Traza As String) As Hashtable
            Dim Resultado As New Hashtable
            ' An empty filter would list the whole directory: a search needs something to look for.
            If String.IsNullOrWhiteSpace(Filtro) Then ErrorDesc = "Indique qué buscar" : Return Resultado
            Dim Conexion As New Novell.Directory.Ldap.LdapConnection
            Try
                Traza &= "^connect " & pHost & ":" & pPuerto
                Conexion.Connect(pHost, pPuerto)
                If pUsuario <> String.Empty Then Traza &= "^bind " & pUsuario : Conexion.Bind(pUsuario, pClave)
                Dim Atributos As New List(Of String)(Propiedades)
                If Not Atributos.Contains(PropiedadClave) Then Atributos.Add(PropiedadClave)
                Traza &= "^search " & pBase & " " & Filtro
                Dim Busqueda As Novell.Directory.Ldap.LdapSearchResults = Conexion.Search(pBase, Novell.Directory.Ldap.LdapConnection.SCOPE_SUB, Filtro, Atributos.ToArray, False)
                While Busqueda.hasMore
                    Dim Entrada As Novell.Directory.Ldap.LdapEntry = Busqueda.next
                    Dim Item As New cResultItem
                    For Each Nombre As String In Atributos
                        Dim Atributo As Novell.Directory.Ldap.LdapAttribute = Entrada.getAttribute(Nombre)
                        If Atributo IsNot Nothing Then Item.Propiedades(Nombre) = Atributo.StringValue
                    Next
                    Dim Clave As String = If(Item.Propiedades.Contains(PropiedadClave), CStr(Item.Propiedades(PropiedadClave)), Entrada.DN)
                    Resultado(Clave) = Item
                End While
            Catch ex As Exception
                ErrorDesc = ex.Message
            Finally
                If Conexion.Connected Then Conexion.Disconnect()
            End Try
            Return Resultado
        End Function
    End Class

    ''' <summary>An entry found in the directory: its properties by name (any case).</summary>
    <Serializable()> Public Class cResultItem
        Public Propiedades As New Hashtable(StringComparer.OrdinalIgnoreCase)
    End Class
End Namespace
