''' <summary>
''' A search box over two fields (SearchFields, e.g. name and agency): the text typed is the
''' SearchText; Enter runs SearchCommand, and the list shows what it found (ItemsSource); choosing
''' one runs SelectionChangedCommand with the item chosen.
''' </summary>
Public Class DualSearchtextbox
    Inherits ComboBox

#Region "Properties"
    ''' <summary>
    ''' What the markup says of the search: the fields it looks in, its name and its label. The view
    ''' model does the search, so the box only keeps them.
    ''' </summary>
    Public Property SearchFields As String
    Public Property DisplayName As String
    Public Property LabelContent As Object
#End Region

#Region "Dependency properties"
    Public Shared ReadOnly SearchCommandProperty As DependencyProperty = DependencyProperty.Register("SearchCommand", GetType(ICommand), GetType(DualSearchtextbox))
    Public Shared ReadOnly SelectionChangedCommandProperty As DependencyProperty = DependencyProperty.Register("SelectionChangedCommand", GetType(ICommand), GetType(DualSearchtextbox))
    Public Shared ReadOnly SearchTextProperty As DependencyProperty = DependencyProperty.Register("SearchText", GetType(String), GetType(DualSearchtextbox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property SearchCommand As ICommand
        Get
            Return CType(GetValue(SearchCommandProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(SearchCommandProperty, value)
        End Set
    End Property

    Public Property SelectionChangedCommand As ICommand
        Get
            Return CType(GetValue(SelectionChangedCommandProperty), ICommand)
        End Get
        Set(value As ICommand)
            SetValue(SelectionChangedCommandProperty, value)
        End Set
    End Property

    Public Property SearchText As String
        Get
            Return CStr(GetValue(SearchTextProperty))
        End Get
        Set(value As String)
            SetValue(SearchTextProperty, value)
        End Set
    End Property
#End Region

    Public Sub New()
        IsEditable = True
    End Sub

#Region "Methods"
    ''' <summary>Enter searches for the text typed and opens the list of what was found.</summary>
    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        If e.Key = Key.Return AndAlso SearchCommand IsNot Nothing Then
            SearchText = Text
            SearchCommand.Execute(Text)
            IsDropDownOpen = HasItems
            e.Handled = True
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If SelectedItem IsNot Nothing AndAlso SelectionChangedCommand IsNot Nothing Then SelectionChangedCommand.Execute(SelectedItem)
    End Sub
#End Region

End Class
