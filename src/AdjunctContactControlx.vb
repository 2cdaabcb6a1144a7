''' <summary>
''' Empty class: the shown declaration adds no members and no base type.
''' </summary>
Public Class AdjunctContactControlx
End Class
