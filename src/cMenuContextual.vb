''' <summary>A context menu a list can offer on its rows (none is given to the activity list).</summary>
<Serializable()> Public Class cMenuContextual
End Class
