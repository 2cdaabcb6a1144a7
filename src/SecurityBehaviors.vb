' Attached properties apply permission-driven read-only state at field level and at group level.
' IsFieldReadOnly and IsGroupReadOnly are the settable triggers. Their callbacks write
' FieldReadOnly or GroupReadOnly on the target, then walk its visual descendants and resolve each
' one against its parent's group state. GroupReadOnly inherits down the tree, and its own callback
' locks or restores DataGrid columns. The shared handlers for the comment and slider controls
' reapply GroupReadOnly as a local value when such a control turns editable while its parent is
' group read-only.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Practices.Composite.Wpf.Events

Public Class SecurityBehaviors
    ''' <summary>
    ''' This property is not data-bindable, so its value comes from local sets made by
    ''' ApplySecurityReadOnlyBehavior.
    ''' </summary>
    Public Shared FieldReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("FieldReadOnly",
                                                                                                GetType(Boolean), GetType(SecurityBehaviors),
                                                                                                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.NotDataBindable, New PropertyChangedCallback(AddressOf OnReadOnlyChanged)))

    ''' <summary>
    ''' Inherits means a value set on a container flows to every descendant that has no value of its
    ''' own, and the change callback runs for each of those descendants.
    ''' </summary>
    Public Shared GroupReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("GroupReadOnly",
                                                                                                GetType(Boolean), GetType(SecurityBehaviors),
                                                                                                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.Inherits, New PropertyChangedCallback(AddressOf OnGroupReadOnlyChanged)))


    ''' <summary>
    ''' This is a trigger property: changing it in either direction runs
    ''' ApplySecurityReadOnlyBehavior with FieldReadOnly as the target.
    ''' </summary>
    Public Shared IsFieldReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsFieldReadOnly",
                                                                                              GetType(Boolean), GetType(SecurityBehaviors),
                                                                                              New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsFieldReadOnlyPropertyChanged)))

    ''' <summary>
    ''' This trigger targets GroupReadOnly, whose inheritance then spreads the state to descendants.
    ''' </summary>
    Public Shared IsGroupReadOnlyProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsGroupReadOnly",
                                                                                              GetType(Boolean), GetType(SecurityBehaviors),
                                                                                              New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf OnIsGroupReadOnlyPropertyChanged)))

    Public Shared Function GetFieldReadOnly(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(FieldReadOnlyProperty))
    End Function

    Public Shared Sub SetFieldReadOnly(element As DependencyObject, value As Boolean)
        element.SetValue(FieldReadOnlyProperty, value)
    End Sub

    Private Shared Sub OnReadOnlyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

    End Sub

    Public Shared Function GetGroupReadOnly(element As DependencyObject) As Boolean
        Return CBool(element.GetValue(GroupReadOnlyProperty))
    End Function

    Public Shared Sub SetGroupReadOnly(element As DependencyObject, value As Boolean)
        element.SetValue(GroupReadOnlyProperty, value)
    End Sub

    ''' <summary>
    ''' This applies only when the element's exact type is DataGrid. Going to True, each column that
    ''' is already read-only is first tagged with DataGridHelper.DataGridColumnReadOnlyProperty, and
    ''' then every column is locked. Going to False, only untagged columns are unlocked. Example:
    ''' column A is read-only and column B is editable; True tags A and locks both, and False
    ''' unlocks B but leaves A read-only.
    ''' </summary>
    Private Shared Sub OnGroupReadOnlyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        If element IsNot Nothing Then
            Dim elementType As Type = element.[GetType]
        If elementType Is GetType(DataGrid) Then
                Dim grid As DataGrid = DirectCast(sender, DataGrid)
                If CBool(e.NewValue) Then
                    For Each col As DataGridColumn In grid.Columns
                        If col.IsReadOnly Then
                            col.SetValue(DataGridHelper.DataGridColumnReadOnlyProperty, True)
                        End If
                        col.IsReadOnly = True
                    Next
                Else
                    For Each col As DataGridColumn In grid.Columns
                        ' The tag is not cleared here, so a column tagged once stays excluded from
                        ' later unlocks.
                        If Not CBool(col.GetValue(DataGridHelper.DataGridColumnReadOnlyProperty)) Then
                            col.IsReadOnly = False
                        End If
                    Next
                End If
        End If
        End If
    End Sub

    Public Shared Function GetIsFieldReadOnly(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsFieldReadOnlyProperty))
    End Function

    Public Shared Sub SetIsFieldReadOnly(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsFieldReadOnlyProperty, value)
    End Sub

    Private Shared Sub OnIsFieldReadOnlyPropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ApplySecurityReadOnlyBehavior(obj, FieldReadOnlyProperty, CBool(e.NewValue))
    End Sub

    Public Shared Function GetIsGroupReadOnly(obj As DependencyObject) As Boolean
        Return CBool(obj.GetValue(IsGroupReadOnlyProperty))
    End Function

    Public Shared Sub SetIsGroupReadOnly(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsGroupReadOnlyProperty, value)
    End Sub

    Private Shared Sub OnIsGroupReadOnlyPropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ApplySecurityReadOnlyBehavior(obj, GroupReadOnlyProperty, CBool(e.NewValue))
    End Sub

    ''' <summary>
    ''' This method writes readOnlyProperty, either FieldReadOnly or GroupReadOnly, on the element.
    ''' It then reconciles those visual descendants that carry a local IsGroupReadOnly value.
    ''' Objects that are not FrameworkElements are ignored. Elements with a parent pass a guard
    ''' first, while elements with no parent skip the guard and are processed directly.
    ''' </summary>
    Private Shared Sub ApplySecurityReadOnlyBehavior(obj As DependencyObject, readOnlyProperty As DependencyProperty, isReadOnly As Boolean)
        Dim element As FrameworkElement = TryCast(obj, FrameworkElement)
        If element IsNot Nothing Then
            Dim container As DependencyObject = element.Parent
            If container IsNot Nothing Then
                'Handle in Group Read Only chnaged if we are setting read only to false and container and element has Group read only is true
                'Don't change in group read only for false case
                If isReadOnly OrElse Not CBool(container.GetValue(GroupReadOnlyProperty)) Then
                    ' A ContentPresenter is replaced by its Content, so the value lands on the
                    ' presented control rather than on the presenter.
                    If TypeOf element Is ContentPresenter Then
                        element = DirectCast(DirectCast(element, ContentPresenter).Content, FrameworkElement)
                    End If

                    element.SetValue(readOnlyProperty, isReadOnly)
                    ' The descendant list comes from the GetVisualChildsWithGroupReadOnlyProperty
                    ' extension, which starts from an empty list. The loop reuses the element and
                    ' container variables for each item.
                    Dim uiElements As List(Of Media.Visual) = element.GetVisualChildsWithGroupReadOnlyProperty(New List(Of Media.Visual)())
                    For Each item In uiElements
                        element = TryCast(item, FrameworkElement)
                        container = element.Parent
                        If container IsNot Nothing Then
                            Dim val As Object = element.ReadLocalValue(IsGroupReadOnlyProperty)

                            ' ReadLocalValue returns UnsetValue when no local value exists. Only
                            ' descendants that had IsGroupReadOnly set explicitly are reconciled,
                            ' and the others keep whatever they inherit.
                            If val IsNot DependencyProperty.UnsetValue Then


                                'Set Group ReadOnly if container has group readonly is true and element GroupReadOnly property is false;
                                If CBool(container.GetValue(GroupReadOnlyProperty)) AndAlso Not CBool(element.GetValue(IsGroupReadOnlyProperty)) Then
                                    element.SetValue(readOnlyProperty, True)
                                    'Remove read only if container has Group read only is false and element GroupReadOnly is false and "element GroupReadonly property is true"
                                ElseIf Not CBool(container.GetValue(GroupReadOnlyProperty)) AndAlso Not CBool(element.GetValue(IsGroupReadOnlyProperty)) AndAlso
                                CBool(element.GetValue(GroupReadOnlyProperty)) Then
                                    element.SetValue(readOnlyProperty, False)
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                ' With no parent, there is no container group state to respect, so the value is
                ' applied in both directions. The remaining steps match the branch above.
                If TypeOf element Is ContentPresenter Then
                    element = DirectCast(DirectCast(element, ContentPresenter).Content, FrameworkElement)
                End If

                element.SetValue(readOnlyProperty, isReadOnly)
                Dim uiElements As List(Of Media.Visual) = element.GetVisualChildsWithGroupReadOnlyProperty(New List(Of Media.Visual)())
                For Each item In uiElements
                    element = TryCast(item, FrameworkElement)
                    container = element.Parent
                    If container IsNot Nothing Then
                        Dim val As Object = element.ReadLocalValue(IsGroupReadOnlyProperty)

                        ' This is the same reconciliation as in the branch with a parent: only
                        ' descendants with a local IsGroupReadOnly value are adjusted, each one
                        ' judged by its own parent's GroupReadOnly.
                        If val IsNot DependencyProperty.UnsetValue Then


                            'Set Group ReadOnly if container has group readonly is true and element GroupReadOnly property is false;
                            If CBool(container.GetValue(GroupReadOnlyProperty)) AndAlso Not CBool(element.GetValue(IsGroupReadOnlyProperty)) Then
                                element.SetValue(readOnlyProperty, True)
                                'Remove read only if container has Group read only is false and element GroupReadOnly is false and "element GroupReadonly property is true"
                            ElseIf Not CBool(container.GetValue(GroupReadOnlyProperty)) AndAlso Not CBool(element.GetValue(IsGroupReadOnlyProperty)) AndAlso
                            CBool(element.GetValue(GroupReadOnlyProperty)) Then
                                element.SetValue(readOnlyProperty, False)
                            End If

                        End If

                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the control's IsReadOnly is False while its parent is group read-only, GroupReadOnly is
    ''' set locally to True on the control, so the group lock is held on the control itself. Nothing
    ''' happens when the control is read-only or has no parent.
    ''' </summary>
    Public Shared Sub OnThreadedCommentsIsReadOnlyChanged(Sender As Object, e As EventArgs)
        Dim commentsControl As ThreadedComments = TryCast(Sender, ThreadedComments)
        Dim parent As DependencyObject = commentsControl.Parent
        If parent IsNot Nothing Then
            'Remove read only Case
            If Not commentsControl.IsReadOnly AndAlso CBool(parent.GetValue(GroupReadOnlyProperty)) Then
                commentsControl.SetValue(GroupReadOnlyProperty, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The same rule as the threaded comments handler, applied to FixedThreadedComments and its
    ''' IsReadOnly.
    ''' </summary>
    Public Shared Sub OnFixedThreadedCommentsIsReadOnlyChanged(Sender As Object, e As EventArgs)
        Dim commentsControl As FixedThreadedComments = TryCast(Sender, FixedThreadedComments)
        Dim parent As DependencyObject = commentsControl.Parent
        If parent IsNot Nothing Then
            'Remove read only Case
            If Not commentsControl.IsReadOnly AndAlso CBool(parent.GetValue(GroupReadOnlyProperty)) Then
                commentsControl.SetValue(GroupReadOnlyProperty, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The same rule again, but the editable check reads CommentIsReadOnly.
    ''' </summary>
    Public Shared Sub OnCommentsIsReadOnlyChanged(Sender As Object, e As EventArgs)
        Dim commentsControl As Comments = TryCast(Sender, Comments)
        Dim parent As DependencyObject = commentsControl.Parent
        If parent IsNot Nothing Then
            'Remove read only Case
            If Not commentsControl.CommentIsReadOnly AndAlso CBool(parent.GetValue(GroupReadOnlyProperty)) Then
                commentsControl.SetValue(GroupReadOnlyProperty, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The same rule for MultiSelectSlider, keyed on its IsReadOnly.
    ''' </summary>
    Public Shared Sub OnMultiSelectSliderIsReadOnlyChanged(Sender As Object, e As EventArgs)
        Dim multiSelectSliderControl As MultiSelectSlider = TryCast(Sender, MultiSelectSlider)
        Dim parent As DependencyObject = multiSelectSliderControl.Parent
        If parent IsNot Nothing Then
            'Remove read only Case
            If Not multiSelectSliderControl.IsReadOnly AndAlso CBool(parent.GetValue(GroupReadOnlyProperty)) Then
                multiSelectSliderControl.SetValue(GroupReadOnlyProperty, True)
            End If
        End If
    End Sub
End Class
