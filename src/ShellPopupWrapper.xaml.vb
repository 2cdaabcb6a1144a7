Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls

Public Class ShellPopupWrapper
    Inherits ItemsControl

    ''' <summary>
    ''' List of objects to be popped up over the Shell
    ''' </summary>
    ''' <remarks>Private setter instantiated in constructor</remarks>
    Public Shared ReadOnly ShellPopupsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("ShellPopups", GetType(ObservableCollection(Of FrameworkElement)), GetType(ShellPopupWrapper), New FrameworkPropertyMetadata(New ObservableCollection(Of FrameworkElement)))
    Public Shared ReadOnly ShellPopupsProperty As DependencyProperty = ShellPopupsPropertyKey.DependencyProperty
    Public ReadOnly Property ShellPopups() As ObservableCollection(Of FrameworkElement)
        Get
            Return GetValue(ShellPopupsProperty)
        End Get
    End Property

    ''' <summary>
    ''' The metadata default is one collection shared by every instance. Setting a fresh one
    ''' here gives each wrapper its own list.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Have to do here so IOC can use the collection
        SetValue(ShellPopupsPropertyKey, New ObservableCollection(Of FrameworkElement))
    End Sub

    ''' <summary>
    ''' Popups are placed only when the wrapper loads, and only on pages that expose a
    ''' ShellFrameGrid; other pages show none.
    ''' </summary>
    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Only one instance of the ShellPopupWrapper (and only one parent) and it is destroyed/reloaded on navigation...
        If Me.ShellPopups.Count > 0 AndAlso ShellPage.CurrentPage IsNot Nothing Then

            ' Does the current screen have a topmost grid? ("ShellFrameGrid")
            ' Not all screens do
            Dim _TopMostGrid As Grid = ShellPage.CurrentPage.ShellFrameGrid
            If _TopMostGrid IsNot Nothing Then
                For Each _Obj As FrameworkElement In Me.ShellPopups
                    AddToTopLevelGrid(_TopMostGrid, _Obj)
                Next
            End If

        End If
    End Sub

    Private Sub AddToTopLevelGrid(_TopMostGrid As Grid, _Obj As FrameworkElement)
        ' Is this already a PopupContainer?
        If TypeOf _Obj Is PopupContainer Then
            ' An element can have only one parent, so containers already in a panel are left
            ' where they are.
            If Not _TopMostGrid.Children.Contains(_Obj) AndAlso _Obj.Parent Is Nothing Then
                _TopMostGrid.Children.Add(_Obj)
            End If
        Else
            Dim _Par As Object = _Obj.Parent
            ' Hasn't been added to the Grid and doesn't have a parent (for x/y binding in the ShellPopupBehavior)
            If _Par Is Nothing Then
                ' Wrap in a PopupContainer
                Dim _Boxed As New PopupContainer
                ' A ZIndex of 99 puts the popup above grid siblings with a lower ZIndex.
                _Boxed.SetValue(Panel.ZIndexProperty, 99)
                _Boxed.Content = _Obj
                ' Title and button visibility are copied once from the element's attached
                ' properties. Later changes to them do not reach the container.
                _Boxed.TitleContent = PopupContainer.GetTitle(_Obj)
                If PopupContainer.GetIsXButtonVisible(_Obj) Then
                    _Boxed.XButtonVisibility = Visibility.Visible
                Else
                    _Boxed.XButtonVisibility = Visibility.Collapsed
                End If

                If PopupContainer.GetIsExpandCollapseButtonVisible(_Obj) Then
                    _Boxed.ExpandCollapseButtonVisibility = Visibility.Visible
                Else
                    _Boxed.ExpandCollapseButtonVisibility = Visibility.Collapsed
                End If

                If Not _TopMostGrid.Children.Contains(_Boxed) Then
                    ' Spans two columns from its own column so the popup covers both.
                    _Boxed.SetValue(Grid.ColumnSpanProperty, 2)
                    _TopMostGrid.Children.Add(_Boxed)
                End If
            End If
        End If

    End Sub
End Class
