' Defines an attached Boolean property that shows or hides an Image named PART_LockedIcon inside a
' HeaderedContentControl's visual tree. Setting it to True hooks the control's Loaded event, so
' the icon is made visible once the template's elements exist. Setting it to False collapses the
' icon at once. FindPartByName performs the depth-first search both paths use to locate the icon.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public NotInheritable Class LockedHeaderedControlBehavior
    Public Shared ReadOnly LockedHeaderedControlProperty As DependencyProperty = DependencyProperty.RegisterAttached("LockedHeaderedControl", GetType(Boolean), GetType(LockedHeaderedControlBehavior), New UIPropertyMetadata(False, AddressOf OnLockedHeaderedControlEnabledStateChanged))

    Public Shared Function GetLockedHeaderedControl(ByVal source As DependencyObject) As Boolean
        Return CType(source.GetValue(LockedHeaderedControlProperty), Boolean)
    End Function
    Public Shared Sub SetLockedHeaderedControl(ByVal source As DependencyObject, ByVal value As Boolean)
        source.SetValue(LockedHeaderedControlProperty, value)
    End Sub

    Private Shared Sub OnLockedHeaderedControlEnabledStateChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)

        Dim headeredcontrol As HeaderedContentControl = TryCast(sender, HeaderedContentControl)
        ' The property has no effect on elements that are not HeaderedContentControl.
        If headeredcontrol Is Nothing Then Return 'craziness

        ' Removing first keeps repeated True assignments from attaching the handler more than
        ' once.
        RemoveHandler headeredcontrol.Loaded, New RoutedEventHandler(AddressOf OnLockedHeaderedContentControlLoaded)
        ' Anything other than a Boolean, including Nothing, counts as False.
        Dim value As Boolean = If(e.NewValue IsNot Nothing AndAlso e.NewValue.[GetType]() Is GetType(Boolean), CBool(e.NewValue), False)
        If value Then
            ' The icon becomes visible only when Loaded next fires, not at the moment the property
            ' is set.
            AddHandler headeredcontrol.Loaded, New RoutedEventHandler(AddressOf OnLockedHeaderedContentControlLoaded)
        Else
            Dim lockedIcon = TryCast(FindPartByName(headeredcontrol, "PART_LockedIcon"), Image)
            If lockedIcon IsNot Nothing Then
                lockedIcon.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    Private Shared Sub OnLockedHeaderedContentControlLoaded(ByVal sender As Object, ByVal e As EventArgs)
        Dim headeredcontrol As HeaderedContentControl = TryCast(sender, HeaderedContentControl)
        If headeredcontrol Is Nothing Then Return 'craziness
        Dim lockedIcon = TryCast(FindPartByName(headeredcontrol, "PART_LockedIcon"), Image)
        If lockedIcon IsNot Nothing Then
            lockedIcon.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Pre-order depth-first search over visual children that returns the first element whose Name
    ''' equals name, or Nothing if none matches.
    ''' </summary>
    Public Shared Function FindPartByName(ByVal ele As DependencyObject, ByVal name As String) As DependencyObject
        Dim result As DependencyObject = Nothing
        If ele Is Nothing Then Return Nothing
        'if results found
        If name.Equals(ele.GetValue(FrameworkElement.NameProperty)) Then
            Return ele
        Else
            Dim count = VisualTreeHelper.GetChildrenCount(ele)
            'check children elements
            For i As Integer = 0 To count - 1
                Dim child As DependencyObject = VisualTreeHelper.GetChild(ele, i)
                ' Stores the child's search result and returns it as soon as it is non-Nothing,
                ' stopping the remaining siblings.
                If (InlineAssignHelper(result, FindPartByName(child, name))) IsNot Nothing Then
                    Return result
                End If
            Next
        End If
        Return result
    End Function

    Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

End Class
