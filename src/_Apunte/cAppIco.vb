Namespace _Apunte

    ''' <summary>The application's icons: files under Iconos/, named or numbered in table Icono.</summary>
    Public Class cAppIco

        ''' <summary>
        ''' Builds the application-absolute URL of a file under Iconos/, joining the name as given;
        ''' Com is not used.
        ''' </summary>
        Public Shared Function UrlIcoXNombre(ByVal Nombre As String, ByVal Com As cComunArea) As String
            Return VirtualPathUtility.ToAbsolute("~/Iconos/" & Nombre)
        End Function

        ''' <summary>
        ''' Wraps the icon URL in CSS url('...') form, for use as a style value.
        ''' </summary>
        Public Shared Function CSSUrlIcoXNombre(ByVal Nombre As String, ByVal Com As cComunArea) As String
            Return "url('" & UrlIcoXNombre(Nombre, Com) & "')"
        End Function

        Public Shared Function UrlIcoXId(ByVal IdIcono As Object, ByVal Com As cComunArea) As String
            ' Reads the icon's Nombre from table Icono by id.
            Dim Nombre As Object = Com.BaseDatos.Escalar("SELECT Nombre FROM Icono WHERE Id = @p0", IdIcono)
            ' Falls back to Vacio.gif when no row matches or Nombre is null, so a URL is returned
            ' even for an unknown id.
            Return UrlIcoXNombre(If(Nombre Is Nothing OrElse IsDBNull(Nombre), "Vacio.gif", CStr(Nombre)), Com)
        End Function

        ''' <summary>
        ''' Same CSS url('...') wrapping, applied to the icon found by id.
        ''' </summary>
        Public Shared Function CSSUrlIcoXId_html(ByVal IdIcono As Object, ByVal Com As cComunArea) As String
            Return "url('" & UrlIcoXId(IdIcono, Com) & "')"
        End Function
    End Class

    Public Class cApunteGen
        ''' <summary>The kinds of message box.</summary>
        Public Enum eTiposDeAlert
            Alerta = 0
            Information = 1
            WARNING = 2
            [ERROR] = 3
            Question = 4
        End Enum
    End Class

    ''' <summary>The user's display preferences kept for the session.</summary>
    <Serializable()> Public Class cPreferenciasDeUsuario
        Public DesplegarBifurcaciones As Boolean = True
    End Class
End Namespace
