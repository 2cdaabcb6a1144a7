''' <summary>
''' Derives straight from UserControl rather than ViewBase, with no added members.
''' </summary>
Public Class ParentContactControl
    Inherits System.Windows.Controls.UserControl
End Class
