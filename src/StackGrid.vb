Imports System
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Data

Imports Tormevo.Framework

''' <summary>
''' A Grid that adds one star column (Horizontal) or row (Vertical) per child. That column or row
''' shrinks to 0 while its child's Visibility maps to collapsed.
''' </summary>
Public Class StackGrid : Inherits Grid

#Region " Dependency Properties "

    ''' <summary>
    ''' Any orientation change rebuilds every row and column definition through
    ''' OnOrientationChanged.
    ''' </summary>
    Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation",
                                                                                                    GetType(Orientation),
                                                                                                    GetType(StackGrid),
                                                                                                    New PropertyMetadata(Orientation.Horizontal,
                                                                                                                         AddressOf OnOrientationChanged))

#End Region

#Region " Class Variables "
    ''' <summary>
    ''' Set when definitions could not be added because the collections were read-only;
    ''' LayoutUpdated then rebuilds them.
    ''' </summary>
    Private m_LayoutDirty As Boolean
#End Region

#Region " Standard Properties "

    ''' <summary>
    ''' Holds one StackGridDefinition per added child, in order. Grid columns and rows bind to each
    ''' entry's ActualLength.
    ''' </summary>
    Public Property m_StackGridDefinitions As ThreadSafeObservableCollection(Of StackGridDefinition)

    ''' <summary>
    ''' Gets or sets the orientation in which the StackGrid's child elements
    ''' should be divided
    ''' </summary>
    Public Property Orientation() As Orientation
        Get
            Return CType(GetValue(OrientationProperty), Orientation)
        End Get
        Set(value As Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property
#End Region

#Region " Standard Events "

    Public Shared Sub OnOrientationChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, StackGrid).OnOrientationChanged(e)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' At construction Orientation still holds its default. A value set later runs
    ''' OnOrientationChanged, which rebuilds the single cross-axis definition added here.
    ''' </summary>
    Public Sub New()

        ' create a new instance of the StackGridDefinitions collection
        m_StackGridDefinitions = New ThreadSafeObservableCollection(Of StackGridDefinition)()

        ' add a handler to that collection so we can watch for changes
        AddHandler m_StackGridDefinitions.CollectionChanged, AddressOf OnStackGridDefinitionsCollectionChanged

        Select Case Me.Orientation
            Case Controls.Orientation.Horizontal
                ' add a default row definition
                Me.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(1, GridUnitType.Star)})
            Case Controls.Orientation.Vertical
                ' add a default column definition
                Me.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Select

    End Sub

    ''' <summary>
    ''' Handles changes in the Definitions collection
    ''' </summary>
    ''' <param name="sender">the sender object for the event</param>
    ''' <param name="e">the collection change events arguments</param>
    Private Sub OnStackGridDefinitionsCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                ' One Add can carry several items; each gets its own column or row.
                For Each _StackGridDefinition As StackGridDefinition In e.NewItems
                    AddAndBindGridDefinition(_StackGridDefinition)
                Next

            Case NotifyCollectionChangedAction.Remove
                ' Definitions are handled as a stack: a removal always drops the last column
                ' (Horizontal) or row (Vertical), not one tied to the removed item.
                If If(Me.Orientation = Controls.Orientation.Horizontal, ColumnDefinitions.Count, RowDefinitions.Count) = 0 Then Return
                Select Case Me.Orientation
                    Case Controls.Orientation.Horizontal
                        Me.ColumnDefinitions.RemoveAt(Me.ColumnDefinitions.Count - 1)
                    Case Controls.Orientation.Vertical
                        Me.RowDefinitions.RemoveAt(Me.RowDefinitions.Count - 1)
                End Select

            Case NotifyCollectionChangedAction.Reset
                ' Reset rebuilds everything from the collection's current contents.
                OnOrientationChanged(Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Handles changes in the orientation property
    ''' </summary>
    ''' <param name="e">event arguments</param>
    Private Sub OnOrientationChanged(e As DependencyPropertyChangedEventArgs)
        ' Since we're changing re-creating the definitions, remove any existing definitions
        ' and all binding
        Me.RowDefinitions.Clear()
        ' Clearing the definitions also discards the bindings attached to them.
        Me.ColumnDefinitions.Clear()

        ' The cross axis gets one star definition so every child fills it.
        Select Case Me.Orientation
            Case Controls.Orientation.Horizontal
                ' add a default row definition
                Me.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(1, GridUnitType.Star)})
            Case Controls.Orientation.Vertical
                ' add a default column definition
                Me.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Select

        ' Re-adds one bound definition per entry in order. While the collections are read-only,
        ' each call only sets m_LayoutDirty.
        For Each _StackGridDefinition As StackGridDefinition In m_StackGridDefinitions
            AddAndBindGridDefinition(_StackGridDefinition)
        Next
    End Sub

    Protected Overrides Sub OnVisualChildrenChanged(visualAdded As DependencyObject, visualRemoved As DependencyObject)
        ' The base call runs first, so for an addition Children already holds the new child; during
        ' a removal the leaving child's slot is still there but empty.
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)

        ' A single change can report both a removal and an addition; the removal is handled first.
        If visualRemoved IsNot Nothing Then
            If TypeOf (visualRemoved) Is UIElement Then
                OnUIElementRemoved(CType(visualAdded, UIElement))
            End If
        End If

        If visualAdded IsNot Nothing Then
            If TypeOf (visualAdded) Is UIElement Then
                OnUIElementAdded(CType(visualAdded, UIElement))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each new child gets a star definition whose Collapsed flag follows the child's Visibility
    ''' one-way.
    ''' </summary>
    Private Sub OnUIElementAdded(ByRef VisualElement As UIElement)
        ' grab the Value Converter that maps the element's visibility to the collapsed flag
        Dim visibilityConverter As New VisibilityToBooleanConverter

        ' create a new star definition with a collapsed value we bind to the VisibilityProperty of the added element
        ' using the VisibilityToBooleanConverter to flip the bool value.  This allows the width to be '0' when
        ' the element is collapsed.

        Dim NewDefinition As New StackGridDefinition With {
            .Length = New GridLength(1, GridUnitType.Star)}
        NewDefinition.AddBindingDP(VisualElement, UIElement.VisibilityProperty,
                                   StackGridDefinition.CollapsedProperty, UpdateSourceTrigger.Default, visibilityConverter,
                                   Nothing, BindingMode.OneWay, Nothing)

        ' Adding raises CollectionChanged, whose handler creates the matching Grid column or row.
        m_StackGridDefinitions.Add(NewDefinition)

        ' Update the grid values and bindings of every element instance
        RebindStackGridDefinitions()
    End Sub

    Private Sub OnUIElementRemoved(ByRef VisualElement As UIElement)
        ' Drops the last definition whichever child left; definitions are positional, not tracked
        ' per child.
        m_StackGridDefinitions.RemoveAt(m_StackGridDefinitions.Count - 1)
        RebindStackGridDefinitions()
    End Sub

    ''' <summary>
    ''' Binds each definition to the child at the same position and updates every child's grid values.
    ''' During a removal the leaving child's slot is already empty and later children keep their old
    ''' indexes, so the children are taken in order without that slot.
    ''' </summary>
    Private Sub RebindStackGridDefinitions()
        Dim visibilityConverter As New VisibilityToBooleanConverter
        Dim Elements As List(Of UIElement) = Me.Children.OfType(Of UIElement).ToList
        For i As Integer = 0 To m_StackGridDefinitions.Count - 1
            Dim Element As UIElement = Elements(i)
            Dim Definition As StackGridDefinition = m_StackGridDefinitions(i)
            Definition.AddBindingDP(Element, UIElement.VisibilityProperty,
                                   StackGridDefinition.CollapsedProperty, UpdateSourceTrigger.Default, visibilityConverter,
                                   Nothing, BindingMode.OneWay, Nothing)
            Element.SetValue(If(Me.Orientation = Controls.Orientation.Horizontal, Grid.RowProperty, Grid.ColumnProperty), 0)
            Element.SetValue(If(Me.Orientation = Controls.Orientation.Horizontal, Grid.ColumnProperty, Grid.RowProperty), i)
        Next
    End Sub

    ''' <summary>
    ''' Update the grid values of the incoming UIElement instance
    ''' </summary>
    Protected Shared Sub UpdateGridItems(ByVal Element As UIElement,
                                         ByVal ParentStackGrid As StackGrid)

        ' The child's index in Children becomes its column (Horizontal) or row (Vertical). For
        ' example, the third child goes to column 2, row 0.
        Select Case ParentStackGrid.Orientation
            Case Controls.Orientation.Horizontal
                Element.SetValue(Grid.RowProperty, 0)
                Element.SetValue(Grid.ColumnProperty, ParentStackGrid.Children.IndexOf(Element))
            Case Controls.Orientation.Vertical
                Element.SetValue(Grid.ColumnProperty, 0)
                Element.SetValue(Grid.RowProperty, ParentStackGrid.Children.IndexOf(Element))
        End Select

    End Sub

    ''' <summary>
    ''' Retrieves the index of a child object within the current collection
    ''' </summary>
    ''' <param name="_Child">child object to search for</param>
    ''' <returns>integer value of the index of the object; -1 if object is not a part of the collection</returns>
    Private Function GetChildIndex(ByVal _Child As UIElement) As Integer
        Dim i As Integer
        For i = 0 To Me.Children.Count - 1
            If _Child.GetHashCode = Me.Children(i).GetHashCode Then Return i
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Adds a new column/row definition to the current grid based upon the current orientation 
    ''' and binds the incoming class properties to the Length dependency property
    ''' </summary>
    ''' <param name="Definition"></param>
    Protected Sub AddAndBindGridDefinition(ByRef Definition As StackGridDefinition)

        ' if the row/column definition propeties are read only (during load) then set the flag and return immediately
        If Me.RowDefinitions.IsReadOnly Then
            ' Definition collections are read-only while the grid is in a layout pass, so the
            ' rebuild waits until after layout.
            m_LayoutDirty = True
            Return
        End If

        Select Case Me.Orientation
            Case Controls.Orientation.Horizontal
                Dim NewDefinition As New ColumnDefinition
                ' The width follows ActualLength one-way, so collapsing makes it 0 and showing the
                ' child again restores Length.
                NewDefinition.AddBindingDP(Definition, StackGridDefinition.ActualLengthProperty,
                                           ColumnDefinition.WidthProperty, UpdateSourceTrigger.Default,
                                           Nothing, Nothing, BindingMode.OneWay, Nothing)
                Me.ColumnDefinitions.Add(NewDefinition)

            Case Controls.Orientation.Vertical
                Dim NewDefinition As New RowDefinition
                ' The height follows ActualLength one-way, so collapsing makes it 0 and showing
                ' the child again restores Length.
                NewDefinition.AddBindingDP(Definition, StackGridDefinition.ActualLengthProperty,
                                           RowDefinition.HeightProperty, UpdateSourceTrigger.Default,
                                           Nothing, Nothing, BindingMode.OneWay, Nothing)
                Me.RowDefinitions.Add(NewDefinition)
        End Select

    End Sub

    ''' <summary>
    ''' LayoutUpdated fires after a layout pass. The deferred rebuild covers the whole collection,
    ''' not only the definitions that were skipped.
    ''' </summary>
    Private Sub StackGrid_LayoutUpdated(sender As Object, e As EventArgs) Handles Me.LayoutUpdated
        If m_LayoutDirty Then
            OnOrientationChanged(Nothing)
            m_LayoutDirty = False
        End If
    End Sub

#Region " Private Classes "
    ''' <summary>
    ''' Per-child length state. ActualLength equals Length while visible and 0 while collapsed:
    ''' Length 2* collapsed gives 0, and un-collapsing gives 2* again.
    ''' </summary>
    Public Class StackGridDefinition : Inherits DependencyObject

#Region " Dependency Properties "

        ''' <summary>
        ''' Specifies if the current column/row item is collapsed or not.  This needs to be bound to the 'IsVisible/Visibility'
        ''' property of the UIElement that holds the associated item
        ''' </summary>
        Public Shared ReadOnly CollapsedProperty As DependencyProperty = DependencyProperty.Register("Collapsed",
                                                                                                      GetType(Boolean),
                                                                                                      GetType(StackGridDefinition),
                                                                                                      New PropertyMetadata(False,
                                                                                                                           AddressOf OnCollapsedChanged))

        ''' <summary>
        ''' This is the baseline value for the length of grid definition.  It is recommended to set only relative star column/row
        ''' lengths such as 0.5*, 1* etc.
        ''' </summary>
        Public Shared ReadOnly LengthProperty As DependencyProperty = DependencyProperty.Register("Length",
                                                                                                  GetType(GridLength),
                                                                                                  GetType(StackGridDefinition),
                                                                                                  New PropertyMetadata(New GridLength(1, GridUnitType.Star),
                                                                                                                       AddressOf OnLengthChanged))


        ''' <summary>
        ''' No callback. Only OnLengthChanged and OnCollapsedChanged write it, and the Grid
        ''' definitions bind to it.
        ''' </summary>
        Public Shared ReadOnly ActualLengthProperty As DependencyProperty = DependencyProperty.Register("ActualLength",
                                                                                                        GetType(GridLength),
                                                                                                        GetType(StackGridDefinition),
                                                                                                        New PropertyMetadata(LengthProperty.DefaultMetadata.DefaultValue))

#End Region

#Region " Standard Properties "
        Public Property Collapsed As Boolean
            Get
                Return CType(GetValue(CollapsedProperty), Boolean)
            End Get
            Set(value As Boolean)
                SetValue(CollapsedProperty, value)
            End Set
        End Property

        Public Property Length As GridLength
            Get
                Return CType(GetValue(LengthProperty), GridLength)
            End Get
            Set(value As GridLength)
                SetValue(LengthProperty, value)
            End Set
        End Property

        Public Property ActualLength As GridLength
            Get
                Return CType(GetValue(ActualLengthProperty), GridLength)
            End Get
            Set(value As GridLength)
                SetValue(ActualLengthProperty, value)
            End Set
        End Property
#End Region

#Region " Standard Events "
        Public Shared Sub OnLengthChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            If d Is Nothing Then Return
            CType(d, StackGridDefinition).OnLengthChanged(e)
        End Sub

        Public Shared Sub OnCollapsedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            If d Is Nothing Then Return
            CType(d, StackGridDefinition).OnCollapsedChanged(e)
        End Sub

#End Region

#Region " Base Methods "

        Public Overridable Sub OnLengthChanged(e As DependencyPropertyChangedEventArgs)
            If e.NewValue Is Nothing Then
                Me.ActualLength = New GridLength(0)
            End If

            ' A Length change while collapsed leaves ActualLength at 0. The new Length applies
            ' once OnCollapsedChanged reads it on un-collapse.
            If Not Collapsed Then
                Me.ActualLength = CType(e.NewValue, GridLength)
            Else
                Me.ActualLength = New GridLength(0)
            End If
        End Sub

        Public Overridable Sub OnCollapsedChanged(e As DependencyPropertyChangedEventArgs)
            ' True means collapsed, which gives the column or row zero length.
            If CType(e.NewValue, Boolean) = True Then
                Me.ActualLength = New GridLength(0)
            Else
                Me.ActualLength = Me.Length
            End If
            OnPropertyChanged(New DependencyPropertyChangedEventArgs(StackGridDefinition.CollapsedProperty, e.OldValue, e.NewValue))
        End Sub

#End Region

    End Class
#End Region

#End Region

End Class
