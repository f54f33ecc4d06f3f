Namespace _Apunte

    ''' <summary>
    ''' Titles of the catalogue may start with an icon marker, "{ico:name.gif}" (a hover icon after
    ''' a comma), and hold blocks "[[...]]" translated on their own; the rest is translated whole.
    ''' </summary>
    Public Class cUtilCaracteresEspeciales
        Public Const INDICADOR_INICIOBLOQUE As String = "[["
        Public Const INDICADOR_FINBLOQUE As String = "]]"
        Private Const INDICADOR_ICONO As String = "{ico:"

        ''' <summary>The text without its icon marker.</summary>
        Public Shared Function QuitarIndicadorDeIcono(ByVal Texto As String) As String
            Dim Iconos As String = String.Empty
            Return SepararIcono(Texto, Iconos)
        End Function

        Private Shared Function SepararIcono(ByVal Texto As String, ByRef Iconos As String) As String
            Iconos = String.Empty
            If Texto Is Nothing Then Return String.Empty
            If Not Texto.StartsWith(INDICADOR_ICONO) OrElse Texto.IndexOf("}"c) < 0 Then Return Texto
            Dim Fin As Integer = Texto.IndexOf("}"c)
            Iconos = Texto.Substring(INDICADOR_ICONO.Length, Fin - INDICADOR_ICONO.Length)
            Return Texto.Substring(Fin + 1).TrimStart
        End Function

        Private Shared Function Traducir(ByVal Com As cComunArea, ByVal Texto As String) As String
            If Not Texto.Contains(INDICADOR_INICIOBLOQUE) Then Return Com.GetWord(Texto, Nothing)
            Return Text.RegularExpressions.Regex.Replace(Texto, "\[\[(.*?)\]\]", Function(m) Com.GetWord(m.Groups(1).Value, Nothing))
        End Function

        ''' <summary>The shown part of a subform table's cell: a list value is kept as "key|text".</summary>
        Public Shared Function ExtraerValorParaTablaCamposFormularios(ByVal Texto As String) As String
            If Texto Is Nothing OrElse Not Texto.Contains("|") Then Return Texto
            Return Texto.Substring(Texto.IndexOf("|"c) + 1)
        End Function

        ''' <summary>The text translated, without its icon marker.</summary>
        Public Shared Function Grupo_Icono_Idioma(ByVal Com As cComunArea, ByVal Texto As String) As String
            Return Traducir(Com, QuitarIndicadorDeIcono(Texto))
        End Function

        ''' <summary>Splits a title into its icon's URL (empty without one), its translation and its untranslated text.</summary>
        Public Shared Sub Grupo_Icono_Idioma(ByVal Com As cComunArea, ByVal Texto As String, ByRef UrlIcono As String, ByRef Traducido As String, Optional ByRef SinTraducir As String = Nothing)
            Dim Iconos As String = String.Empty
            SinTraducir = SepararIcono(Texto, Iconos)
            Traducido = Traducir(Com, SinTraducir)
            UrlIcono = If(Iconos = String.Empty, String.Empty, cAppIco.UrlIcoXNombre(Iconos.Split(","c)(0).Trim, Com))
        End Sub

        ''' <summary>As Grupo_Icono_Idioma, with the hover icon's URL (the icon's own without one).</summary>
        Public Shared Sub Grupo_Icono_Idioma_Hover(ByVal Com As cComunArea, ByVal Texto As String, ByRef UrlIcono As String, ByRef UrlIconoHover As String, ByRef Traducido As String)
            Dim Iconos As String = String.Empty
            Traducido = Traducir(Com, SepararIcono(Texto, Iconos))
            Dim Partes() As String = Iconos.Split(","c)
            UrlIcono = If(Iconos = String.Empty, String.Empty, cAppIco.UrlIcoXNombre(Partes(0).Trim, Com))
            UrlIconoHover = If(Partes.Length > 1, cAppIco.UrlIcoXNombre(Partes(1).Trim, Com), UrlIcono)
        End Sub
    End Class
End Namespace
