Namespace _Comunes

    ''' <summary>String helpers shared by every page.</summary>
    Public Class cUtilCadena

        ''' <summary>
        ''' Whitespace-only text counts as empty too, and any other value is judged by its text
        ''' through CStr.
        ''' </summary>
        Public Shared Function IsNull(ByVal Valor As Object) As Boolean
            Return Valor Is Nothing OrElse IsDBNull(Valor) OrElse CStr(Valor).Trim = String.Empty
        End Function

        Public Shared Function IsNotNull(ByVal Valor As Object) As Boolean
            Return Not IsNull(Valor)
        End Function

        ''' <summary>The value's digits as a number string, or the default when it holds none.</summary>
        Public Shared Function Str2StrNum(ByVal Valor As Object, ByVal PorDefecto As String) As String
            ' A value that reads as a number comes back as its own trimmed text, not reformatted:
            ' " 12 " gives "12", while "abc" or an empty value gives PorDefecto.
            If IsNull(Valor) OrElse Not IsNumeric(Valor) Then Return PorDefecto
            Return CStr(Valor).Trim
        End Function

        ''' <summary>
        ''' Empty gives SiVacio; any text outside the list below, such as "no" or "2", gives False.
        ''' "-1" is VB's True as a number.
        ''' </summary>
        Public Shared Function Str2Bool(ByVal Valor As Object, Optional ByVal SiVacio As Boolean = False) As Boolean
            If IsNull(Valor) Then Return SiVacio
            Select Case CStr(Valor).Trim.ToLowerInvariant
                Case "1", "true", "si", "sí", "s", "yes", "on", "-1" : Return True
            End Select
            Return False
        End Function

        ''' <summary>The text as a quoted JavaScript string literal.</summary>
        Public Shared Function Str2JavascriptParametro(ByVal Valor As String, Optional ByVal Comilla As String = "'") As String
            ' Backslashes are doubled first so the ones added before quotes are not doubled again:
            ' O'Neil gives 'O\'Neil'. "</" becomes "<\/" so the text cannot close a script block.
            Dim s As String = If(Valor, String.Empty).Replace("\", "\\").Replace(Comilla, "\" & Comilla).Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("</", "<\/")
            Return Comilla & s & Comilla
        End Function

        ''' <summary>Escapes the text for a JavaScript string written inside an HTML attribute.</summary>
        Public Shared Function CambiarCaracteresEspecialesHtmlAlert(ByVal Valor As String) As String
            ' The JavaScript escaping comes before the attribute encoding, because the browser
            ' decodes the attribute before the script runs. CrLf is replaced before Lf so the pair
            ' becomes one \n.
            Return HttpUtility.HtmlAttributeEncode(If(Valor, String.Empty).Replace("\", "\\").Replace("'", "\'").Replace(vbCrLf, "\n").Replace(vbLf, "\n"))
        End Function

        Public Shared Function Str2InnerHtmlEncode(ByVal Valor As String) As String
            ' Encoding comes first so the added <br/> tags are not escaped. CrLf is handled before
            ' Lf so one line break gives one <br/>.
            Return HttpUtility.HtmlEncode(Valor).Replace(vbCrLf, "<br/>").Replace(vbLf, "<br/>")
        End Function

        Public Shared Function Split(ByVal Valor As String, ByVal Separador As String) As String()
            ' Empty text gives no items, not one empty item. Empty entries are kept: "a||b" split
            ' on "|" gives a, "" and b.
            If IsNull(Valor) Then Return New String() {}
            Return Valor.Split(New String() {Separador}, StringSplitOptions.None)
        End Function

        Public Shared Function RamdomString(ByVal Longitud As Integer) As String
            Const Letras As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
            Dim Bytes(Longitud - 1) As Byte
            Using Rng As New System.Security.Cryptography.RNGCryptoServiceProvider
                Rng.GetBytes(Bytes)
            End Using
            Dim sb As New Text.StringBuilder
            For Each b As Byte In Bytes
                ' Each random byte picks a character by its remainder over the 62 characters, e.g.
                ' 200 Mod 62 = 14 gives "o".
                sb.Append(Letras(b Mod Letras.Length))
            Next
            Return sb.ToString
        End Function

        ''' <summary>A name usable as a file name: accents dropped, other signs replaced by "_".</summary>
        Public Shared Function NormalizarCadenaParaNombreDeFichero_ElminandoacentosYSimilares(ByVal Valor As String, ByVal ConEspacios As Boolean) As String
            Dim sb As New Text.StringBuilder
            For Each c As Char In If(Valor, String.Empty).Normalize(Text.NormalizationForm.FormD)
                ' FormD splits "é" into "e" plus a combining accent, which is skipped here, so
                ' "Año 1.pdf" without spaces gives "Ano_1.pdf".
                If Globalization.CharUnicodeInfo.GetUnicodeCategory(c) = Globalization.UnicodeCategory.NonSpacingMark Then Continue For
                If Char.IsLetterOrDigit(c) OrElse c = "."c OrElse c = "-"c OrElse (ConEspacios And c = " "c) Then sb.Append(c) Else sb.Append("_"c)
            Next
            Return sb.ToString
        End Function
    End Class
End Namespace
