Namespace _Apunte

    ''' <summary>
    ''' A stored activity list ("first glance" node): the parts of its query, the form that gives its
    ''' columns and its title. Kept in the session under the NodeTag the list page reads.
    ''' </summary>
    <Serializable()> Public Class cPrimerVistazoAtributo
        Public SqL4Select As String = String.Empty
        Public SqlCond As String = String.Empty
        Public SqlOrden As String = String.Empty
        Public SqlGroup As String = String.Empty
        Public SqlFromGroup As String = String.Empty
        Public SqlVariables As String = String.Empty
        Public CatalogFormularioDesigner As String = String.Empty
        Public Nombre As String = String.Empty

        ''' <summary>A new node, a copy of Origen when one is given.</summary>
        Public Sub New(ByVal Com As cComunArea, ByVal Origen As cPrimerVistazoAtributo)
            If Origen Is Nothing Then Exit Sub
            SqL4Select = Origen.SqL4Select
            SqlCond = Origen.SqlCond
            SqlOrden = Origen.SqlOrden
            SqlGroup = Origen.SqlGroup
            SqlFromGroup = Origen.SqlFromGroup
            SqlVariables = Origen.SqlVariables
            CatalogFormularioDesigner = Origen.CatalogFormularioDesigner
            Nombre = Origen.Nombre
        End Sub

        ''' <summary>A copy of Origen (an empty node when it is Nothing).</summary>
        Public Sub New(ByVal Origen As cPrimerVistazoAtributo)
            Me.New(Nothing, Origen)
        End Sub
    End Class
End Namespace
