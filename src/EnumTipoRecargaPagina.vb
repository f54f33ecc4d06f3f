''' <summary>How a page rebuilds itself: from its session state, as a page from history, or from scratch.</summary>
Public Enum EnumTipoRecargaPagina
    BuscarEnSesion = 0
    ReCargarDesdeHistory = 1
    ReCargarDesdeCero = 2
End Enum
