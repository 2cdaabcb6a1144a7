' Backs a resource dictionary with menu behaviour. The hover handlers open and close top-level
' menus without a click and publish auto-log-off warning events through the shared event
' aggregator. The CheckMenuHeaderVisibility attached property hides headers with no visible child
' items, settling nested submenu headers before their parents. The ShowHelp attached property
' makes a menu item's click show help keyed by its CommandParameter. Both passes run from
' property-changed callbacks, so they run when a value changes, not when child items later change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events

Imports Tormevo.Framework.Security
Imports System.Windows.Data
Imports System.ComponentModel

Partial Public Class MenuHelper
    Inherits ResourceDictionary

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The sender must be a MenuItem or CType throws; every item entered publishes
    ''' AutoLogOffWarningDisplayed with False, not only top-level headers.
    ''' </summary>
    Public Sub OnMouseEnter(sender As Object, e As MouseEventArgs)
        Dim m As MenuItem
        m = CType(sender, MenuItem)
        If m.Role = MenuItemRole.TopLevelHeader Then
            m.IsSubmenuOpen = True
        End If
        ViewModel.EventAggregatorservice.EventService.GetEvent(Of ViewModel.AutoLogOffWarningDisplayed).Publish(False)
    End Sub

    ''' <summary>
    ''' Mirrors OnMouseEnter: a top-level header closes its submenu, and AutoLogOffWarningClosed is
    ''' published with Nothing for any item left.
    ''' </summary>
    Public Sub OnMouseLeave(sender As Object, e As MouseEventArgs)
        Dim m As MenuItem
        m = CType(sender, MenuItem)
        If m.Role = MenuItemRole.TopLevelHeader Then
            m.IsSubmenuOpen = False
        End If
        ViewModel.EventAggregatorservice.EventService.GetEvent(Of ViewModel.AutoLogOffWarningClosed)().Publish(Nothing)
    End Sub

#Region " Menu Check Header Visibility"
    ''' <summary>
    ''' The callback fires on every change of the value, and OnCheckHeaderVisibility ignores the new
    ''' value, so setting it back to False runs the same pass again.
    ''' </summary>
    Public Shared ReadOnly CheckMenuHeaderVisibilityProperty As DependencyProperty = DependencyProperty.RegisterAttached("CheckMenuHeaderVisibility", _
                                                     GetType(Boolean), GetType(MenuHelper), New UIPropertyMetadata(False, AddressOf OnCheckHeaderVisibility))

    Public Shared Function GetCheckMenuHeaderVisibility(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(CheckMenuHeaderVisibilityProperty), Boolean)

    End Function

    Public Shared Sub SetCheckMenuHeaderVisibility(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(CheckMenuHeaderVisibilityProperty, value)
    End Sub

    ''' <summary>
    ''' Runs only for a Menu; other element types are ignored.
    ''' </summary>
    Public Shared Sub OnCheckHeaderVisibility(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim parentMenu = TryCast(sender, Menu)
        If parentMenu Is Nothing Then
            Return
        End If
        For Each item As Object In parentMenu.Items
            ' Every top-level item must be a MenuItem, because CType throws on anything else, such
            ' as a Separator placed directly in the Menu.
            Dim headerItem = CType(item, MenuItem)

            If headerItem.Role = MenuItemRole.TopLevelHeader Then
                ' Nested submenu headers are settled first, so their final visibility is what the
                ' loop below checks for this header.
                CheckSubMenuHasItems(headerItem.Items)
                ' A header whose Visibility is bound locally keeps whatever the binding gives;
                ' only unbound headers are recomputed here.
                Dim be = TryCast(headerItem.ReadLocalValue(UIElement.VisibilityProperty), System.Windows.Data.BindingExpression)
                If be Is Nothing Then

                    ' Collapsed first, then made Visible only if a direct MenuItem child is
                    ' Visible; for example, a header with a Separator and two Collapsed items
                    ' stays Collapsed.
                    headerItem.Visibility = Visibility.Collapsed

                    For Each item2 As Object In headerItem.Items
                        If TypeOf (item2) Is MenuItem Then
                            Dim item3 As MenuItem = CType(item2, MenuItem)
                            If item3.Visibility = Visibility.Visible Then
                                headerItem.Visibility = Visibility.Visible
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collapses each submenu header unless a direct non-separator child is Visible. It settles
    ''' nested headers first. Non-separator children must be MenuItems, or CType
    ''' throws.
    ''' </summary>
    Protected Shared Sub CheckSubMenuHasItems(ByVal menuItems As ItemCollection)
        For Each item As Object In menuItems
            If TypeOf (item) Is MenuItem Then
                Dim subMenuItem As MenuItem = CType(item, MenuItem)
                If subMenuItem.Role = MenuItemRole.SubmenuHeader Then
                    ' Collapsed before the children are checked, so a header whose children are
                    ' all hidden or Separators ends up Collapsed.
                    subMenuItem.Visibility = Visibility.Collapsed

                    If subMenuItem.HasItems Then
                        Dim showSubMenuHeader As Boolean = False
                        CheckSubMenuHasItems(subMenuItem.Items)
                        For Each item2 As Object In subMenuItem.Items
                            If Not TypeOf item2 Is Separator Then
                                Dim item3 As MenuItem = CType(item2, MenuItem)
                                If item3.Visibility = Visibility.Visible Then
                                    showSubMenuHeader = True
                                    Exit For
                                End If
                            End If
                        Next
                        If showSubMenuHeader Then
                            subMenuItem.Visibility = Visibility.Visible
                        End If
                    End If


                End If

            End If
        Next
    End Sub


#End Region


#Region " Menu Help Menu "

    ''' <summary>
    ''' As with CheckMenuHeaderVisibility, the callback runs on any change, so setting ShowHelp to
    ''' False also wires up the click handler.
    ''' </summary>
    Public Shared ReadOnly ShowHelpProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShowHelp", _
                                                     GetType(Boolean), GetType(MenuHelper), New UIPropertyMetadata(False, AddressOf OnShowHelp))

    Public Shared Function GetShowHelp(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(ShowHelpProperty), Boolean)

    End Function

    Public Shared Sub SetShowHelp(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(ShowHelpProperty, value)
    End Sub

    Public Shared Sub OnShowHelp(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' The element must be a MenuItem, or CType throws.
        Dim helpItem As MenuItem = CType(sender, MenuItem)
        ' Removing before adding keeps a single subscription even when the property changes
        ' several times on the same item.
        RemoveHandler helpItem.Click, AddressOf OnMenuItemClick
        AddHandler helpItem.Click, AddressOf OnMenuItemClick
    End Sub

    Public Shared Sub OnMenuItemClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim helpItem As MenuItem = CType(sender, MenuItem)
        ' TryCast yields Nothing when CommandParameter is missing or not a String, and that
        ' Nothing is passed on as the help key.
        Dim helpKey As String = TryCast(helpItem.CommandParameter, String)
        AttachedProperties.ShowHelp(helpKey)
    End Sub
#End Region
End Class
