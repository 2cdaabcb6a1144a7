''' <summary>
''' A titled group of input fields: a group box whose GroupHeader is its header and whose GroupBody
''' (or direct content) is its body.
''' </summary>
Public Class DataInputForm
    Inherits GroupBox

#Region "Properties"
    ''' <summary>What the group's title shows.</summary>
    Public Property GroupHeader As Object
        Get
            Return Header
        End Get
        Set(value As Object)
            Header = value
        End Set
    End Property

    ''' <summary>The group's fields.</summary>
    Public Property GroupBody As Object
        Get
            Return Content
        End Get
        Set(value As Object)
            Content = value
        End Set
    End Property
#End Region

End Class
