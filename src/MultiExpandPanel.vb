' Stacks MultiExpandPanelItem children along ControlOrientation. Each item gets a slot of
' ExpanderButtonHeight; fixed-size items are measured first, and the remaining length is shared
' among expanded non-fixed items. Any leftover space is handed out again at arrange time. Children
' are kept in step with the Content property. Once loaded, each item's expand-button height and
' expand direction are bound to the panel's own properties, both for items present at load and for
' items added later. Layout runs only after Loaded, which also subscribes to the visual parent's
' SizeChanged so that parent resizes re-measure; Unloaded detaches that handler.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A Panel that supports multiple expanded child.
''' </summary>
''' <remarks>
''' Supports:
''' - Multiple expanded child.
''' - Children set to be a certain size.
''' - If no child is expanded, the first child will be expanded.
''' - When a child is set to be the exact size it needs by setting Height or Width, other children will split the space.
''' - When a child is not set a certain size, other children will split the space and that child will split the rest of the space with other children that not set a certain size.
''' </remarks>
Public Class MultiExpandPanel
    Inherits Panel

    ''' <summary>
    ''' Compare MultiExpandPanelItem by HashCode
    ''' </summary>
    Public Class ItemHashCompare
        Inherits EqualityComparer(Of MultiExpandPanelItem)

        ''' <summary>
        ''' Two items count as equal when their GetHashCode values match, not through their Equals;
        ''' x and y must not be Nothing.
        ''' </summary>
        Public Overrides Function Equals(x As MultiExpandPanelItem, y As MultiExpandPanelItem) As Boolean
            Return x.GetHashCode() = y.GetHashCode()
        End Function

        ''' <summary>
        ''' Every item hashes to 0, so hash-based lookups fall through to Equals above for every
        ''' comparison.
        ''' </summary>
        Public Overrides Function GetHashCode(obj As MultiExpandPanelItem) As Integer
            obj.GetHashCode()
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' OnContentChanged runs only when a new collection is assigned, so changing the contents of
    ''' the same collection instance does not resync Children.
    ''' </summary>
    Public Shared ReadOnly ContentProperty As DependencyProperty =
        DependencyProperty.Register("Content", GetType(IEnumerable(Of MultiExpandPanelItem)),
                                    GetType(MultiExpandPanel),
                                    New PropertyMetadata(New List(Of MultiExpandPanelItem), AddressOf OnContentChanged))
    ''' <summary>
    ''' Registered without AffectsMeasure, so changing it does not by itself request a new layout
    ''' pass.
    ''' </summary>
    Public Shared ReadOnly ControlOrientationProperty As DependencyProperty =
        DependencyProperty.Register("ControlOrientation", GetType(Orientation), GetType(MultiExpandPanel),
                                    New PropertyMetadata(Orientation.Vertical))
    Public Shared ReadOnly ExpanderDirectionProperty As DependencyProperty =
        DependencyProperty.Register("ExpanderDirection", GetType(ExpandDirection), GetType(MultiExpandPanel),
                                    New FrameworkPropertyMetadata(ExpandDirection.Down, FrameworkPropertyMetadataOptions.AffectsMeasure))
    ''' <summary>
    ''' The length each item reserves along the stacking axis for its expander button, 23 by
    ''' default; changing it re-measures.
    ''' </summary>
    Public Shared ReadOnly ExpanderButtonHeightProperty As DependencyProperty =
        DependencyProperty.Register("ExpanderButtonHeight", GetType(Double), GetType(MultiExpandPanel),
                                    New FrameworkPropertyMetadata(23.0, FrameworkPropertyMetadataOptions.AffectsMeasure))

    ''' <summary>
    ''' A lazy query over Children: it is re-evaluated on every enumeration, and children that are
    ''' not MultiExpandPanelItem are skipped by the layout code.
    ''' </summary>
    Public ReadOnly Property Items As IEnumerable(Of MultiExpandPanelItem)
        Get
            Return Children.OfType(Of MultiExpandPanelItem)()
        End Get
    End Property

    Public ReadOnly Property FixedSizeItems As IEnumerable(Of MultiExpandPanelItem)
        Get
            Return Items.Where(Function(x) x.IsFixedSize)
        End Get
    End Property

    Public ReadOnly Property NonFixedSizeItems As IEnumerable(Of MultiExpandPanelItem)
        Get
            Return Items.Where(Function(x) Not x.IsFixedSize)
        End Get
    End Property

    Public ReadOnly Property ExpandedItems As IEnumerable(Of MultiExpandPanelItem)
        Get
            Return Items.Where(Function(x) x.IsExpanded)
        End Get
    End Property

    Public Property Content As IEnumerable(Of MultiExpandPanelItem)
        Get
            Return GetValue(ContentProperty)
        End Get
        Set(ByVal value As IEnumerable(Of MultiExpandPanelItem))
            SetValue(ContentProperty, value)
        End Set
    End Property

    Public Property ControlOrientation As Orientation
        Get
            Return DirectCast(GetValue(ControlOrientationProperty), Orientation)
        End Get
        Set(ByVal value As Orientation)
            SetValue(ControlOrientationProperty, value)
        End Set
    End Property

    Public Property ExpanderDirection As ExpandDirection
        Get
            Return DirectCast(GetValue(ExpanderDirectionProperty), ExpandDirection)
        End Get
        Set(ByVal value As ExpandDirection)
            SetValue(ExpanderDirectionProperty, value)
        End Set
    End Property

    Public Property ExpanderButtonHeight As Double
        Get
            Return DirectCast(GetValue(ExpanderButtonHeightProperty), Double)
        End Get
        Set(ByVal value As Double)
            SetValue(ExpanderButtonHeightProperty, value)
        End Set
    End Property

    Public Shared Sub OnContentChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        DirectCast(d, MultiExpandPanel).OnContentChanged(e)
    End Sub

    ''' <summary>
    ''' Nothing removes every item child; otherwise removals run before additions, so the add step
    ''' compares against the pruned child list. New items are appended at the end of Children, in
    ''' newItems order.
    ''' </summary>
    Public Overridable Sub OnContentChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Dim newItems As IEnumerable(Of MultiExpandPanelItem) = DirectCast(e.NewValue, IEnumerable(Of MultiExpandPanelItem))

        If e.NewValue Is Nothing Then
            ' ToList snapshots the children so removing them does not alter the collection being
            ' enumerated.
            For Each child In Children.OfType(Of MultiExpandPanelItem).ToList
                Children.Remove(child)
            Next
            Return
        End If

        ' Remove items that have been removed from our items collection
        For Each child In Items.ToList.FindAll(Function(d) Not newItems.Contains(d, New ItemHashCompare()))
            ' Matching uses ItemHashCompare, so an existing child stays if any new item has the
            ' same hash code.
            Children.Remove(child)
        Next

        ' Add any new items
        For Each item In newItems.Where(Function(d) Not Items.Contains(d))
            ' The Where is lazy, so Items is re-queried after each Add, and a repeated item in
            ' newItems is found and skipped.
            Children.Add(item)
        Next
    End Sub

    Private Sub MultiExpandPanel_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        ' Kept in m_SizeParent so Unloaded can detach the same handler from the same element.
        m_SizeParent = Me.GetVisualParent(Of FrameworkElement)()
        AddHandler m_SizeParent.SizeChanged, AddressOf OnParentSizeChanged
        For Each item In Items
            ' Items added after load are bound in OnVisualChildrenChanged instead.
            item.AddBindingDirectlyToSource(Of MultiExpandPanel)(Me, "ExpanderButtonHeight", MultiExpandPanelItem.ExpandButtonHeightProperty)
            item.AddBindingDirectlyToSource(Of MultiExpandPanel)(Me, "ExpanderDirection", Expander.ExpandDirectionProperty)
        Next

        ' MeasureOverride does no layout while not loaded, so a measure is requested once loading
        ' has finished.
        InvalidateMeasure()
    End Sub

    Private Sub OnParentSizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs)
        InvalidateMeasure()
    End Sub

    Private m_SizeParent As FrameworkElement

    Private Sub MultiExpandPanel_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Unloaded
        If m_SizeParent IsNot Nothing Then
            RemoveHandler m_SizeParent.SizeChanged, AddressOf OnParentSizeChanged
            m_SizeParent = Nothing
        End If
    End Sub

    Protected Overloads Overrides Sub OnVisualChildrenChanged(ByVal visualAdded As DependencyObject, ByVal visualRemoved As DependencyObject)
        ' Before load, the Loaded handler binds every item, so only later additions need binding
        ' here.
        If IsLoaded Then
            If TypeOf visualAdded Is MultiExpandPanelItem Then
                DirectCast(visualAdded, MultiExpandPanelItem).AddBindingDirectlyToSource(Of MultiExpandPanel)(Me, "ExpanderButtonHeight", MultiExpandPanelItem.ExpandButtonHeightProperty)
                DirectCast(visualAdded, MultiExpandPanelItem).AddBindingDirectlyToSource(Of MultiExpandPanel)(Me, "ExpanderDirection", Expander.ExpandDirectionProperty)
            End If
        End If

        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
    End Sub

    Protected Overrides Function MeasureOverride(ByVal availableSize As Size) As Size
        ' Panels that are not yet loaded or have no items fall back to the base measure.
        If Not IsLoaded Or Items.Count = 0 Then      ' Something was wrong
            Return MyBase.MeasureOverride(availableSize)
        End If

        ' Built from the children's DesiredSize of the previous pass, so extraHeight is last
        ' pass's spare length split across the expanded non-fixed items, never below 0.
        Dim desiredSize As Size = GetDesiredSize()
        Dim numberOfExpanded As Integer = NonFixedSizeItems.Where(Function(item) item.IsExpanded).Count()
        Dim extraHeight As Double = If(numberOfExpanded = 0, 0.0, Math.Max((availableSize.Height - desiredSize.Height) / numberOfExpanded, 0))

        If ExpandedItems.Count() = 0 Then
            ' Forces one expanded item; this runs after numberOfExpanded was counted, so that
            ' count does not include it on this pass.
            Items(0).IsExpanded = True
        End If

        Dim remainNonFixSizeItem As Integer = NonFixedSizeItems.Count
        Dim remainAvailableSize As Size = availableSize

        'When panel is not enough to display minimum
        If (ControlOrientation = Orientation.Vertical AndAlso remainAvailableSize.Height <= Items.Count * ExpanderButtonHeight) _
            OrElse (ControlOrientation = Orientation.Horizontal AndAlso remainAvailableSize.Width <= Items.Count * ExpanderButtonHeight) Then
            If ControlOrientation = Orientation.Vertical Then
                remainAvailableSize.Height = remainAvailableSize.Height / Items.Count
            Else
                remainAvailableSize.Width = remainAvailableSize.Width / Items.Count
            End If

            For Each i In Items
                i.Measure(remainAvailableSize)
            Next

            Return MyBase.MeasureOverride(availableSize)
        End If


        If ControlOrientation = Orientation.Vertical Then
            ' Reserves one button slot per item: height 300 with 3 items and button height 23
            ' leaves 231.
            remainAvailableSize.Height = Math.Max(remainAvailableSize.Height - Items.Count * ExpanderButtonHeight, 0)
        Else
            remainAvailableSize.Width = Math.Max(remainAvailableSize.Width - Items.Count * ExpanderButtonHeight, 0)
        End If


        For Each i In FixedSizeItems
            i.InvalidateMeasure()
            ' Each fixed item consumes its measured length from remainAvailableSize in turn,
            ' through the ByRef parameter.
            MeasureFixedSizeChild(i, remainAvailableSize)
        Next

        If NonFixedSizeItems.Count > 0 Then
            Dim numberOfExpandedFlexSized As Integer = NonFixedSizeItems.Where(Function(item) item.IsExpanded).Count()
            If ControlOrientation = Orientation.Vertical Then
                If numberOfExpandedFlexSized = 0 Then
                    remainAvailableSize.Height = ExpanderButtonHeight
                Else
                    ' Each expanded flexible item gets an equal share plus its own button slot
                    ' back: 181 left and 2 expanded gives (181 + 46) / 2 = 113.5. With none
                    ' expanded, each gets only the button length.
                    remainAvailableSize.Height = (remainAvailableSize.Height + ExpanderButtonHeight * numberOfExpandedFlexSized) / numberOfExpandedFlexSized
                End If
            Else
                If numberOfExpandedFlexSized = 0 Then
                    remainAvailableSize.Width = ExpanderButtonHeight
                Else
                    remainAvailableSize.Width = (remainAvailableSize.Width + ExpanderButtonHeight * numberOfExpandedFlexSized) / numberOfExpandedFlexSized
                End If
            End If

            For Each child In NonFixedSizeItems
                ' Forces a fresh measure even when the size passed in matches the last one.
                child.InvalidateMeasure()

                Dim childSize As Size = remainAvailableSize
                If Not child.IsFixedSize Then
                    ' Adds the share of the previous pass's spare length computed at the top.
                    childSize.Height += extraHeight
                End If

                child.Measure(childSize)

            Next
        End If

        Return MyBase.MeasureOverride(availableSize)
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        If Not IsLoaded Then
            Return MyBase.ArrangeOverride(finalSize)
        End If

        ' With nothing expanded, a new measure is requested (which expands the first item) and
        ' this pass arranges nothing.
        Dim expandedCount As Integer = ExpandedItems.Count
        If expandedCount = 0 Then
            InvalidateMeasure()
            Return finalSize
        End If

        Dim numberOfEnabledFixedSized As Integer = FixedSizeItems.Where(Function(item) item.IsEnabled).Count()
        Dim numberOfExpandedFlexSized As Integer = NonFixedSizeItems.Where(Function(item) item.IsExpanded).Count
        Dim offset As Double = 0.0
        Dim extraHeight As Double = 0.0

        ' The children's summed length along the stacking axis and the largest across it, from the
        ' measure pass.
        Dim s As Size = GetDesiredSize()
        ' If extra space - expand rollers - if expander direction has the extra size
        If ControlOrientation = Orientation.Vertical Then
            If finalSize.Height > s.Height Then

                If (numberOfExpandedFlexSized = 0) Then
                    extraHeight = Math.Max((finalSize.Height - s.Height), 0)

                Else
                    ' Spare length is split across expanded flexible items: final height 400,
                    ' desired 340, 2 expanded gives 30 each; with none, the whole 60 stays as one
                    ' share.
                    extraHeight = Math.Max((finalSize.Height - s.Height) / numberOfExpandedFlexSized, 0)
                End If

            End If
        Else
            If finalSize.Width > s.Width Then

                If numberOfExpandedFlexSized = 0 Then
                    extraHeight = Math.Max(finalSize.Width - s.Width, 0)

                Else
                    extraHeight = Math.Max((finalSize.Width - s.Width) / numberOfExpandedFlexSized, 0)
                End If

            End If
        End If

        If ControlOrientation = Orientation.Vertical Then
            ' Items are laid end to end from offset 0 at their desired length, spanning the full
            ' width. Expanded flexible items also get the spare share; when none are flexible,
            ' only the last expanded fixed item gets it.
            For Each child In Items
                Dim originalChildHeight As Double = child.DesiredSize.Height

                If (child.IsExpanded AndAlso extraHeight > 0) Then
                    If child.IsFixedSize AndAlso numberOfExpandedFlexSized = 0 Then
                        ' ExpandedItems is re-queried for each child; the last expanded item is
                        ' picked out by comparing hash codes.
                        If child.GetHashCode() = ExpandedItems(ExpandedItems.Count() - 1).GetHashCode() Then
                            originalChildHeight += extraHeight
                        End If
                    Else
                        If child.IsFixedSize = False Then
                            originalChildHeight += extraHeight
                        End If
                    End If
                End If

                child.Arrange(New Rect(0, offset, finalSize.Width, originalChildHeight))    ' Arrange with desired size
                offset += originalChildHeight
            Next
        Else

            For Each child In Items
                ' Mirrors the vertical loop with widths; originalChildHeight holds a width here.
                Dim originalChildHeight As Double = child.DesiredSize.Width

                If child.IsExpanded AndAlso extraHeight > 0 Then
                    If child.IsFixedSize AndAlso numberOfExpandedFlexSized = 0 Then
                        If child.GetHashCode() = ExpandedItems(ExpandedItems.Count() - 1).GetHashCode() Then
                            originalChildHeight += extraHeight
                        End If
                    Else
                        If child.IsFixedSize = False Then
                            originalChildHeight += extraHeight
                        End If
                    End If
                End If

                child.Arrange(New Rect(offset, 0, originalChildHeight, finalSize.Height))    ' Arrange with desired size
                offset += originalChildHeight
            Next

        End If

        Return MyBase.ArrangeOverride(finalSize)
    End Function

    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
    End Sub

    ''' <summary>
    ''' Adds back the button slot reserved for this item, measures the child with it, then subtracts
    ''' the child's measured length so later items share what is left.
    ''' </summary>
    Protected Overridable Sub MeasureFixedSizeChild(ByVal Child As MultiExpandPanelItem, ByRef AvailableSize As Size)

        If ControlOrientation = Orientation.Vertical Then
            AvailableSize.Height += ExpanderButtonHeight
        Else
            AvailableSize.Width += ExpanderButtonHeight
        End If

        Child.Measure(AvailableSize)


        If ControlOrientation = Orientation.Vertical Then
            AvailableSize.Height -= Child.DesiredSize.Height
        Else
            AvailableSize.Width -= Child.DesiredSize.Width
        End If

    End Sub
    ''' <summary>
    ''' Sums the children's DesiredSize along the stacking axis and keeps the largest value across
    ''' it; this reflects whatever the last Measure calls produced.
    ''' </summary>
    Protected Overridable Function GetDesiredSize() As Size
        Dim s As New Size(0, 0)

        If ControlOrientation = Orientation.Vertical Then
            For Each child In Items
                s.Height += child.DesiredSize.Height
                If s.Width < child.DesiredSize.Width Then
                    s.Width = child.DesiredSize.Width
                End If
            Next
        Else
            For Each child In Items
                s.Width += child.DesiredSize.Width
                If s.Height < child.DesiredSize.Height Then
                    s.Height = child.DesiredSize.Height
                End If
            Next
        End If

        Return s
    End Function
End Class
