''' <summary>Kinds that the activity list page works in.</summary>
Public Class cAuxListaActividades
    ''' <summary>Where the list comes from: the personal agenda or a tree node, a stored node, a search, the print view.</summary>
    Public Enum eModoFuncionamiento
        OrigenPorDefecto = 0
        OrigenPorDefectoMultiple = 1
        OrigenBusquedaPre = 2
        OrigenImpresionPre = 3
    End Enum
End Class
