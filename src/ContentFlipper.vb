''' <summary>
''' Pages of a form laid over one another (ContentFlipperItem children, each with a Key): the page
''' named by FlipperItem1 is in front, the one named by FlipperItem2 right behind it.
''' </summary>
Public Class ContentFlipper
    Inherits ItemsControl

    Public Shared ReadOnly FlipperItem1Property As DependencyProperty = DependencyProperty.Register("FlipperItem1", GetType(String), GetType(ContentFlipper), New PropertyMetadata(AddressOf OnFlipperItemChanged))
    Public Shared ReadOnly FlipperItem2Property As DependencyProperty = DependencyProperty.Register("FlipperItem2", GetType(String), GetType(ContentFlipper), New PropertyMetadata(AddressOf OnFlipperItemChanged))

    Public Sub New()
        ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(Grid)))
        AddHandler Loaded, Sub() ArrangePages()
    End Sub

    Public Property FlipperItem1 As String
        Get
            Return CStr(GetValue(FlipperItem1Property))
        End Get
        Set(value As String)
            SetValue(FlipperItem1Property, value)
        End Set
    End Property

    Public Property FlipperItem2 As String
        Get
            Return CStr(GetValue(FlipperItem2Property))
        End Get
        Set(value As String)
            SetValue(FlipperItem2Property, value)
        End Set
    End Property

    Private Shared Sub OnFlipperItemChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ContentFlipper).ArrangePages()
    End Sub

    ''' <summary>Puts the front page on top and the side page right under it.</summary>
    Private Sub ArrangePages()
        For Each item As ContentFlipperItem In Items.OfType(Of ContentFlipperItem)()
            Panel.SetZIndex(item, If(item.Key = FlipperItem1, 2, If(item.Key = FlipperItem2, 1, 0)))
        Next
    End Sub
End Class

''' <summary>A page of a ContentFlipper, named by its Key.</summary>
Public Class ContentFlipperItem
    Inherits ContentControl

    Public Property Key As String
End Class
