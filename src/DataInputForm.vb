''' <summary>
''' A titled input section that folds open and shut: GroupHeader is its title, GroupBody (or the
''' content written inside it) its body. It starts open; Expanded/Collapsed are raised as the
''' user opens and shuts it.
''' </summary>
Public Class DataInputForm
    Inherits Expander

    Public Sub New()
        IsExpanded = True
    End Sub

    ''' <summary>The section's title.</summary>
    Public Property GroupHeader As Object
        Get
            Return Header
        End Get
        Set(value As Object)
            Header = value
        End Set
    End Property

    ''' <summary>The section's body.</summary>
    Public Property GroupBody As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property

End Class
