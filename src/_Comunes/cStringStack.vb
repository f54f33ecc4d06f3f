Namespace _Comunes

    ''' <summary>An item of a cStringStack.</summary>
    <Serializable()> Public Class cStringStackItem
        Public Value As String = String.Empty

        Public Sub New(ByVal aValue As String)
            Value = If(aValue, String.Empty)
        End Sub
    End Class

    ''' <summary>A stack of names kept as text ("a|b|c", top last), as a hidden field holds it.</summary>
    <Serializable()> Public Class cStringStack
        Private pItems As New List(Of String)

        Public Sub New(ByVal Texto As String)
            If cUtilCadena.IsNotNull(Texto) Then pItems.AddRange(Texto.Split("|"c))
        End Sub

        ''' <summary>The top item; its Value is "" when the stack is empty.</summary>
        Public Function Peek() As cStringStackItem
            Return New cStringStackItem(If(pItems.Count = 0, String.Empty, pItems(pItems.Count - 1)))
        End Function

        Public Sub Push(ByVal Item As cStringStackItem)
            pItems.Add(Item.Value)
        End Sub

        Public Function Pop() As cStringStackItem
            Dim Item As cStringStackItem = Peek()
            If pItems.Count > 0 Then pItems.RemoveAt(pItems.Count - 1)
            Return Item
        End Function

        Public Overrides Function ToString() As String
            Return String.Join("|", pItems)
        End Function
    End Class

    ''' <summary>Text helpers of the system's messages.</summary>
    Public Class cFuncionesAuxiliaresSistema
        ''' <summary>Replaces every occurrence of Buscar in Texto (ignoring case when asked).</summary>
        Public Shared Function Reemplazar(ByVal Texto As String, ByVal Buscar As String, ByVal Poner As String, ByVal IgnorarMayusculas As Boolean) As String
            If Texto Is Nothing Then Return String.Empty
            Return Text.RegularExpressions.Regex.Replace(Texto, Text.RegularExpressions.Regex.Escape(Buscar), (If(Poner, String.Empty)).Replace("$", "$$"),
                                                         If(IgnorarMayusculas, Text.RegularExpressions.RegexOptions.IgnoreCase, Text.RegularExpressions.RegexOptions.None))
        End Function
    End Class

    ''' <summary>The temporary files folder (TmpFiles).</summary>
    Public Class cUtilTmpFiles
        ''' <summary>Deletes the files of a folder older than Minutos minutes (default a day), whose name matches Filtro.</summary>
        Public Shared Sub BorrarFicherosAntiguos(ByVal Carpeta As String, ByVal Minutos As String, ByVal Filtro As String)
            If Not IO.Directory.Exists(Carpeta) Then IO.Directory.CreateDirectory(Carpeta) : Exit Sub
            Dim Edad As Double = If(IsNumeric(Minutos), CDbl(Minutos), 24 * 60)
            For Each F As String In IO.Directory.GetFiles(Carpeta, If(cUtilCadena.IsNull(Filtro), "*", Filtro))
                If IO.File.GetLastWriteTime(F) < Date.Now.AddMinutes(-Edad) Then IO.File.Delete(F)
            Next
        End Sub
    End Class

    Public Module cUtilFicheros
        ''' <summary>Whether a file's type is forbidden (extensions listed in CONFIG_FICHEROS_PROHIBIDOS, e.g. "exe;bat"); Explicacion tells why.</summary>
        Public Function ComprobarSiFicheroEsDeUnTipoProhibido(ByVal Com As cComunArea, ByVal Nombre As String, ByRef Explicacion As String) As Boolean
            Dim Extension As String = IO.Path.GetExtension(If(Nombre, String.Empty)).TrimStart("."c).ToLower
            For Each Prohibida As String In Com.Get_ConfigValue2("CONFIG_FICHEROS_PROHIBIDOS").ToLower.Split(";"c, ","c)
                If Prohibida.Trim <> String.Empty AndAlso Prohibida.Trim = Extension Then
                    Explicacion = Com.GetWord("¬Tipo de archivo no permitido", Nothing) & ": " & Extension
                    Return True
                End If
            Next
            Return False
        End Function
    End Module
End Namespace
