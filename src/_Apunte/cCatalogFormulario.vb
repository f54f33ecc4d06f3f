Namespace _Apunte

    ''' <summary>A form of the form catalogue: its definition and one record's data.</summary>
    <Serializable()> Partial Public Class cCatalogFormulario
    End Class
End Namespace

Namespace _Apunte

    ''' <summary>A form drawn as controls on a page, read-only or editable, and saved back.</summary>
    Partial Public Class cControlFormulario
    End Class
End Namespace
