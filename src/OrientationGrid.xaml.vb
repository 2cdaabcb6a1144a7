' Turns a Grid into one whose tracks are described along two logical axes, layout and fill, so the
' same content can be flipped between a vertical and a horizontal arrangement. In Vertical
' orientation each layout definition becomes a column and each fill definition becomes a row; in
' Horizontal the roles swap. The two definition lists raise events when items are added, removed
' or cleared. The grid's handlers mirror each change into ColumnDefinitions or RowDefinitions at
' the same index and bind each track's size to the definition's ActualLength. Children carry
' attached LayoutIndex, FillIndex, LayoutSpan and FillSpan values, which are copied to
' Grid.Column, Grid.Row and the spans according to an attached GridOrientation that is bound to
' the grid's Orientation when the child is added, and changing Orientation clears and rebuilds all
' row and column definitions from the two lists.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class OrientationGrid
    Inherits System.Windows.Controls.Grid
    ''' <summary>
    ''' Names the logical axis of a definition: the grid's handlers turn Layout definitions into
    ''' columns when Vertical and rows when Horizontal, and Fill definitions the other way round.
    ''' </summary>
    Public Enum OrientationDirections
        Layout
        Fill
    End Enum
    ''' <summary>
    ''' One logical track: Length is the requested size and Collapsed hides it. The change callbacks
    ''' keep ActualLength equal to Length, or to a zero-pixel length while collapsed. The grid ties
    ''' the real column width or row height to ActualLength, not to Length.
    ''' </summary>
    Public Class OrientationDefinition
        Inherits DependencyObject
        Public Shared ReadOnly CollapsedProperty As DependencyProperty = DependencyProperty.Register("Collapsed", GetType(System.Boolean), GetType(OrientationDefinition), New PropertyMetadata(CBool(False), AddressOf OnCollapsedChanged))
        ''' <summary>
        ''' Overwritten by the grid's add handlers to match the list the definition is added to, so
        ''' the value given at creation does not decide the axis.
        ''' </summary>
        Public Shared ReadOnly DirectionProperty As DependencyProperty = DependencyProperty.Register("Direction", GetType(OrientationDirections), GetType(OrientationDefinition), New PropertyMetadata(OrientationDirections.Layout))
        ''' <summary>
        ''' Defaults to 1*, so a new definition takes an equal share of the remaining space, as a
        ''' plain Grid column would.
        ''' </summary>
        Public Shared ReadOnly LengthProperty As DependencyProperty = DependencyProperty.Register("Length", GetType(System.Windows.GridLength), GetType(OrientationDefinition), New PropertyMetadata(New GridLength(1, GridUnitType.Star), AddressOf OnLengthChanged))
        ''' <summary>
        ''' Starts from the same 1* default as Length because a change callback does not run for a
        ''' default value; without this an untouched definition would not report its Length as
        ''' ActualLength.
        ''' </summary>
        Public Shared ReadOnly ActualLengthProperty As DependencyProperty = DependencyProperty.Register("ActualLength", GetType(System.Windows.GridLength), GetType(OrientationDefinition), New PropertyMetadata(LengthProperty.DefaultMetadata.DefaultValue))
        Public Property Collapsed() As System.Boolean
            Get
                Return CBool(GetValue(CollapsedProperty))
            End Get
            Set(ByVal value As System.Boolean)
                SetValue(CollapsedProperty, value)
            End Set
        End Property
        Public Property Direction() As OrientationDirections
            Get
                Return CType(GetValue(DirectionProperty), OrientationDirections)
            End Get
            Set(ByVal value As OrientationDirections)
                SetValue(DirectionProperty, value)
            End Set
        End Property
        Public Property Length() As GridLength
            Get
                Return CType(GetValue(LengthProperty), GridLength)
            End Get
            Set(ByVal value As GridLength)
                SetValue(LengthProperty, value)
            End Set
        End Property
        Public Property ActualLength() As GridLength
            Get
                Return CType(GetValue(ActualLengthProperty), GridLength)
            End Get
            Set(ByVal value As GridLength)
                SetValue(ActualLengthProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' The shared callbacks only forward to the overridable instance methods, so subclasses can
        ''' change how ActualLength is derived.
        ''' </summary>
        Public Shared Sub OnLengthChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            If d Is Nothing Then Return
            CType(d, OrientationDefinition).OnLengthChanged(e)
        End Sub
        Public Shared Sub OnCollapsedChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            If d Is Nothing Then Return
            CType(d, OrientationDefinition).OnCollapsedChanged(e)
        End Sub
        ''' <summary>
        ''' Collapsed takes precedence over the new length: setting Length to 2* while collapsed
        ''' leaves ActualLength at 0, and the 2* is picked up later from Length when Collapsed turns
        ''' false.
        ''' </summary>
        Public Overridable Sub OnLengthChanged(ByVal e As DependencyPropertyChangedEventArgs)
            If e.NewValue Is Nothing Then
                'invalid gridlength
                Me.ActualLength = New GridLength(0)
            End If
            If Not Me.Collapsed Then
                Me.ActualLength = CType(e.NewValue, GridLength)
            Else
                Me.ActualLength = New GridLength(0)
            End If
        End Sub
        ''' <summary>
        ''' Collapsing zeroes ActualLength and expanding restores it from the current Length, so a
        ''' length set while collapsed takes effect on expand.
        ''' </summary>
        Public Overridable Sub OnCollapsedChanged(ByVal e As DependencyPropertyChangedEventArgs)
            If CBool(e.NewValue) Then
                Me.ActualLength = New GridLength(0)
            Else
                Me.ActualLength = Me.Length
            End If
            Me.OnPropertyChanged(New DependencyPropertyChangedEventArgs(CollapsedProperty, e.OldValue, e.NewValue))
        End Sub
        ''' <summary>
        ''' Both factories preset only Direction; Length stays at the 1* default.
        ''' </summary>
        Public Shared Function NewLayoutDefinition() As OrientationDefinition
            Return New OrientationDefinition With {.Direction = OrientationDirections.Layout}
        End Function
        Public Shared Function NewFillDefinition() As OrientationDefinition
            Return New OrientationDefinition With {.Direction = OrientationDirections.Fill}
        End Function
    End Class
    ''' <summary>
    ''' Collection that reports changes to its owner through its own events: added after an item is
    ''' in the list, before-removed with the item's index and a cancel flag while it is still there,
    ''' and cleared after emptying. These members are declared Overloads, so the events come only
    ''' from calls made through this type.
    ''' </summary>
    Public Class OrientationDefinitionList
        Inherits Tormevo.Framework.ThreadSafeObservableCollection(Of OrientationDefinition)
        Public Event OrientationDefinitionAdded(ByRef Sender As OrientationDefinition)
        Public Event BeforeOrientationDefinitionRemoved(ByRef Sender As OrientationDefinition, ByVal index As Integer, ByRef Cancel As Boolean)
        Public Event Cleared As EventHandler
        Public Overloads Sub Add(ByVal item As OrientationDefinition)
            MyBase.Add(item)
            ' Raised after MyBase.Add, so a handler that calls IndexOf finds the item at its new
            ' position, the last index.
            RaiseEvent OrientationDefinitionAdded(item)
        End Sub
        Public Overloads Sub Clear()
            MyBase.Clear()
            RaiseEvent Cleared(Me, New EventArgs)
        End Sub
        Public Overloads Function Remove(ByVal item As OrientationDefinition) As Boolean
            Dim tmpItemRemoved As Boolean
            Dim tmpCancel As Boolean = False
            ' Raised while the item is still in the list, so the index is its current position and
            ' handlers can drop the matching track at that same position first; IndexOf gives -1
            ' for an item that is not in the list.
            RaiseEvent BeforeOrientationDefinitionRemoved(item, MyBase.IndexOf(item), tmpCancel)
            ' If any handler sets Cancel, the item stays and False is returned.
            If Not tmpCancel Then tmpItemRemoved = MyBase.Remove(item)
            Return tmpItemRemoved
        End Function
        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As OrientationDefinition)
            ' InsertItem places the item before the event fires, so for Insert(0, d) on a list of
            ' three the handler sees IndexOf(d) = 0 and inserts the new track first.
            MyBase.InsertItem(index, item)
            RaiseEvent OrientationDefinitionAdded(item)
        End Sub
        Public Overloads Sub RemoveAt(ByVal index As Integer)
            Dim tmpCancel As Boolean = False
            ' The item is read before anything is removed, and a cancelled removal leaves the list
            ' as it was.
            RaiseEvent BeforeOrientationDefinitionRemoved(Me.Item(index), index, tmpCancel)
            If Not tmpCancel Then MyBase.RemoveAt(index)
        End Sub
    End Class
    ''' <summary>
    ''' Definition list tagged with the axis it holds, so the handler shared by both lists can tell
    ''' which one emptied; the tag defaults to Fill and the grid sets it when it creates each list.
    ''' </summary>
    Public Class OrientationDefinitionFilteredList
        Inherits OrientationDefinitionList
        Protected m_OrientationDirectionProperty As OrientationDirections = OrientationDirections.Fill
        Public Property OrientationDirection() As OrientationDirections
            Get
                Return m_OrientationDirectionProperty
            End Get
            Set(ByVal value As OrientationDirections)
                m_OrientationDirectionProperty = value
                ' Raises a change notification for OrientationDirection after the field is stored.
                Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("OrientationDirection"))
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Defaults to Vertical; a real change clears and rebuilds every row and column definition
    ''' through OnOrientationChanged.
    ''' </summary>
    Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation", GetType(System.Windows.Controls.Orientation), GetType(OrientationGrid), New System.Windows.FrameworkPropertyMetadata(Controls.Orientation.Vertical, AddressOf OnOrientationChanged))
    ''' <summary>
    ''' Defaults to 0 and is coerced so it is never negative; the coercion also writes the Grid
    ''' position. AffectsParentMeasure makes the parent measure again when it changes.
    ''' </summary>
    Public Shared ReadOnly LayoutIndexProperty As DependencyProperty = DependencyProperty.RegisterAttached("LayoutIndex", GetType(System.Int32), GetType(UIElement), New FrameworkPropertyMetadata(CInt(0), FrameworkPropertyMetadataOptions.AffectsParentMeasure, AddressOf OnLayoutIndexChanged, AddressOf OnCoerceLayoutIndex))
    Public Shared ReadOnly FillIndexProperty As DependencyProperty = DependencyProperty.RegisterAttached("FillIndex", GetType(System.Int32), GetType(UIElement), New FrameworkPropertyMetadata(CInt(0), FrameworkPropertyMetadataOptions.AffectsParentMeasure, AddressOf OnFillIndexChanged))
    ''' <summary>
    ''' Defaults to 1 so a child covers one layout track unless told otherwise.
    ''' </summary>
    Public Shared ReadOnly LayoutSpanProperty As DependencyProperty = DependencyProperty.RegisterAttached("LayoutSpan", GetType(System.Int32), GetType(UIElement), New FrameworkPropertyMetadata(CInt(1), FrameworkPropertyMetadataOptions.AffectsParentMeasure, AddressOf OnLayoutSpanChanged))
    Public Shared ReadOnly FillSpanProperty As DependencyProperty = DependencyProperty.RegisterAttached("FillSpan", GetType(System.Int32), GetType(UIElement), New FrameworkPropertyMetadata(CInt(1), FrameworkPropertyMetadataOptions.AffectsParentMeasure, AddressOf OnFillSpanChanged))
    ''' <summary>
    ''' Per-child copy of the grid's orientation, default Vertical. VisualChildAdded binds it to the
    ''' grid's Orientation, and each change remaps all four Grid placement values.
    ''' </summary>
    Public Shared ReadOnly GridOrientationProperty As DependencyProperty = DependencyProperty.RegisterAttached("GridOrientation", GetType(System.Windows.Controls.Orientation), GetType(OrientationGrid), New UIPropertyMetadata(Controls.Orientation.Vertical, AddressOf OnGridOrientationChanged))
    ''' <summary>
    ''' Created on first read of the properties below; use those properties rather than the fields
    ''' so the event handlers get attached.
    ''' </summary>
    Private m_LayoutDefinitions As OrientationDefinitionFilteredList
    Private m_FillDefinitions As OrientationDefinitionFilteredList
    ''' <summary>
    ''' Created on first access with OrientationDirection Layout and its three events wired to this
    ''' grid's handlers; every later read returns the same list.
    ''' </summary>
    Public ReadOnly Property LayoutDefinitions() As OrientationDefinitionFilteredList
        Get
            If m_LayoutDefinitions Is Nothing Then
                m_LayoutDefinitions = New OrientationDefinitionFilteredList With {.OrientationDirection = OrientationDirections.Layout}
                AddHandler m_LayoutDefinitions.OrientationDefinitionAdded, AddressOf OnLayoutDefinitionAdded
                AddHandler m_LayoutDefinitions.BeforeOrientationDefinitionRemoved, AddressOf BeforeLayoutDefinitionRemoved
                AddHandler m_LayoutDefinitions.Cleared, AddressOf Cleared
            End If
            Return m_LayoutDefinitions
        End Get
    End Property
    ''' <summary>
    ''' Same lazy creation as LayoutDefinitions, tagged Fill and wired to the fill handlers; both
    ''' lists share the Cleared handler.
    ''' </summary>
    Public ReadOnly Property FillDefinitions() As OrientationDefinitionFilteredList
        Get
            If m_FillDefinitions Is Nothing Then
                m_FillDefinitions = New OrientationDefinitionFilteredList With {.OrientationDirection = OrientationDirections.Fill}
                AddHandler m_FillDefinitions.OrientationDefinitionAdded, AddressOf OnFillDefinitionAdded
                AddHandler m_FillDefinitions.BeforeOrientationDefinitionRemoved, AddressOf BeforeFillDefinitionRemoved
                AddHandler m_FillDefinitions.Cleared, AddressOf Cleared
            End If
            Return m_FillDefinitions
        End Get
    End Property
    Public Property Orientation() As System.Windows.Controls.Orientation
        Get
            Return CType(GetValue(OrientationProperty), System.Windows.Controls.Orientation)
        End Get
        Set(ByVal value As System.Windows.Controls.Orientation)
            SetValue(OrientationProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Forces coercion on each change so OnCoerceLayoutIndex, which also writes the Grid position,
    ''' runs again.
    ''' </summary>
    Public Shared Sub OnLayoutIndexChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        sender.CoerceValue(LayoutIndexProperty)
    End Sub
    ''' <summary>
    ''' Clamps negative indices to 0 and, as part of coercion, writes the clamped value to
    ''' Grid.Column in Vertical or Grid.Row in Horizontal: -3 becomes 0 and a Vertical child gets
    ''' Grid.Column 0, while 2 stays 2.
    ''' </summary>
    Public Shared Function OnCoerceLayoutIndex(ByVal d As DependencyObject, ByVal value As Object) As Object
        Dim tmpVal As Integer = CInt(value)
        If tmpVal < 0 Then tmpVal = 0
        If CType(d.GetValue(GridOrientationProperty), System.Windows.Controls.Orientation) = Controls.Orientation.Vertical Then
            d.SetValue(Controls.Grid.ColumnProperty, tmpVal)
        Else
            d.SetValue(Controls.Grid.RowProperty, tmpVal)
        End If
        Return tmpVal
    End Function
    Public Shared Function GetLayoutIndex(ByVal element As DependencyObject) As Integer
        Return CInt(element.GetValue(LayoutIndexProperty))
    End Function
    Public Shared Sub SetLayoutIndex(ByVal element As DependencyObject, ByVal value As Integer)
        element.SetValue(LayoutIndexProperty, value)
    End Sub
    ''' <summary>
    ''' In Vertical, the fill index drives Grid.Row; in Horizontal, Grid.Column.
    ''' </summary>
    Public Shared Sub OnFillIndexChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If CType(sender.GetValue(GridOrientationProperty), System.Windows.Controls.Orientation) = Controls.Orientation.Vertical Then
            sender.SetValue(Controls.Grid.RowProperty, e.NewValue)
        Else
            sender.SetValue(Controls.Grid.ColumnProperty, e.NewValue)
        End If
    End Sub
    Public Shared Function GetFillIndex(ByVal element As DependencyObject) As Integer
        Return CInt(element.GetValue(FillIndexProperty))
    End Function
    Public Shared Sub SetFillIndex(ByVal element As DependencyObject, ByVal value As Integer)
        element.SetValue(FillIndexProperty, value)
    End Sub
    ''' <summary>
    ''' Spans below 1 are raised to 1 before reaching the Grid span, so 0 or -2 become 1 and 3 stays
    ''' 3; Vertical maps the layout span to ColumnSpan, Horizontal to RowSpan.
    ''' </summary>
    Public Shared Sub OnLayoutSpanChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If CType(sender.GetValue(GridOrientationProperty), System.Windows.Controls.Orientation) = Controls.Orientation.Vertical Then
            sender.SetValue(Controls.Grid.ColumnSpanProperty, Math.Max(CInt(e.NewValue), 1))
        Else
            sender.SetValue(Controls.Grid.RowSpanProperty, Math.Max(CInt(e.NewValue), 1))
        End If
    End Sub
    Public Shared Function GetLayoutSpan(ByVal element As DependencyObject) As Integer
        Return CInt(element.GetValue(LayoutSpanProperty))
    End Function
    Public Shared Sub SetLayoutSpan(ByVal element As DependencyObject, ByVal value As Integer)
        element.SetValue(LayoutSpanProperty, value)
    End Sub
    ''' <summary>
    ''' The fill span goes to RowSpan in Vertical and to ColumnSpan in Horizontal, passed on
    ''' unchanged.
    ''' </summary>
    Public Shared Sub OnFillSpanChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If CType(sender.GetValue(GridOrientationProperty), System.Windows.Controls.Orientation) = Controls.Orientation.Vertical Then
            sender.SetValue(Controls.Grid.RowSpanProperty, e.NewValue)
        Else
            sender.SetValue(Controls.Grid.ColumnSpanProperty, e.NewValue)
        End If
    End Sub
    Public Shared Function GetFillSpan(ByVal element As DependencyObject) As Integer
        Return CInt(element.GetValue(FillSpanProperty))
    End Function
    Public Shared Sub SetFillSpan(ByVal element As DependencyObject, ByVal value As Integer)
        element.SetValue(FillSpanProperty, value)
    End Sub
    ''' <summary>
    ''' Remaps all four values when the child's orientation flips: a child at LayoutIndex 2 and
    ''' FillIndex 1 sits at Column 2, Row 1 in Vertical and at Row 2, Column 1 in Horizontal.
    ''' GetValue returns the effective value, so LayoutIndex arrives already coerced.
    ''' </summary>
    Public Shared Sub OnGridOrientationChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If sender Is Nothing Or e.NewValue Is Nothing Then Return
        If CType(e.NewValue, System.Windows.Controls.Orientation) = Controls.Orientation.Vertical Then
            sender.SetValue(Controls.Grid.ColumnProperty, sender.GetValue(OrientationGrid.LayoutIndexProperty))
            sender.SetValue(Controls.Grid.RowProperty, sender.GetValue(OrientationGrid.FillIndexProperty))
            sender.SetValue(Controls.Grid.ColumnSpanProperty, sender.GetValue(OrientationGrid.LayoutSpanProperty))
            sender.SetValue(Controls.Grid.RowSpanProperty, sender.GetValue(OrientationGrid.FillSpanProperty))
        Else
            sender.SetValue(Controls.Grid.RowProperty, sender.GetValue(OrientationGrid.LayoutIndexProperty))
            sender.SetValue(Controls.Grid.ColumnProperty, sender.GetValue(OrientationGrid.FillIndexProperty))
            sender.SetValue(Controls.Grid.RowSpanProperty, sender.GetValue(OrientationGrid.LayoutSpanProperty))
            sender.SetValue(Controls.Grid.ColumnSpanProperty, sender.GetValue(OrientationGrid.FillSpanProperty))
        End If
    End Sub
    Public Shared Function GetGridOrientation(ByVal element As DependencyObject) As System.Windows.Controls.Orientation
        Return CType(element.GetValue(OrientationGrid.GridOrientationProperty), System.Windows.Controls.Orientation)
    End Function
    Public Shared Sub SetGridOrientation(ByVal element As DependencyObject, ByVal value As System.Windows.Controls.Orientation)
        element.SetValue(OrientationGrid.GridOrientationProperty, value)
    End Sub
    ''' <summary>
    ''' Runs after the item is in LayoutDefinitions, so IndexOf gives its position and the new track
    ''' goes in at the same index. This keeps track order equal to list order as long as every
    ''' change goes through the list. If the same definition is in the list twice, IndexOf finds the
    ''' first copy.
    ''' </summary>
    Public Overridable Sub OnLayoutDefinitionAdded(ByRef Sender As OrientationDefinition)
        Sender.Direction = OrientationDirections.Layout
        If Me.Orientation = Controls.Orientation.Vertical Then
            Dim tmpCD As New ColumnDefinition
            Me.ColumnDefinitions.Insert(Me.LayoutDefinitions.IndexOf(Sender), tmpCD)
            ' The helper gets the new column, the definition, ActualLengthProperty and
            ' WidthProperty in one-way mode, so size changes flow from the definition to the
            ' column only.
            UIExtentionMethods.AddBindingDP(Of ColumnDefinition, OrientationDefinition)(tmpCD, Sender, OrientationDefinition.ActualLengthProperty, ColumnDefinition.WidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Else
            Dim tmpRD As New RowDefinition
            Me.RowDefinitions.Insert(Me.LayoutDefinitions.IndexOf(Sender), tmpRD)
            UIExtentionMethods.AddBindingDP(Of RowDefinition, OrientationDefinition)(tmpRD, Sender, OrientationDefinition.ActualLengthProperty, RowDefinition.HeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Removes the track at the list index before the definition leaves the list, which keeps
    ''' positions aligned; Cancel is not set here, so removal proceeds unless another handler sets
    ''' it.
    ''' </summary>
    Public Overridable Sub BeforeLayoutDefinitionRemoved(ByRef Sender As OrientationDefinition, ByVal Index As Integer, ByRef Cancel As Boolean)
        If Me.Orientation = Controls.Orientation.Vertical Then
            Me.ColumnDefinitions.RemoveAt(Index)
        Else
            Me.RowDefinitions.RemoveAt(Index)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of OnLayoutDefinitionAdded for the other axis: fill definitions become rows in
    ''' Vertical and columns in Horizontal, at the definition's index in FillDefinitions.
    ''' </summary>
    Public Overridable Sub OnFillDefinitionAdded(ByRef Sender As OrientationDefinition)
        Sender.Direction = OrientationDirections.Fill
        If Me.Orientation = Controls.Orientation.Vertical Then
            Dim tmpRD As New RowDefinition
            Me.RowDefinitions.Insert(Me.FillDefinitions.IndexOf(Sender), tmpRD)
            UIExtentionMethods.AddBindingDP(Of RowDefinition, OrientationDefinition)(tmpRD, Sender, OrientationDefinition.ActualLengthProperty, RowDefinition.HeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        Else
            Dim tmpCD As New ColumnDefinition
            Me.ColumnDefinitions.Insert(Me.FillDefinitions.IndexOf(Sender), tmpCD)
            UIExtentionMethods.AddBindingDP(Of ColumnDefinition, OrientationDefinition)(tmpCD, Sender, OrientationDefinition.ActualLengthProperty, ColumnDefinition.WidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same index rule as BeforeLayoutDefinitionRemoved, applied to rows in Vertical and to columns
    ''' in Horizontal.
    ''' </summary>
    Public Overridable Sub BeforeFillDefinitionRemoved(ByRef Sender As OrientationDefinition, ByVal Index As Integer, ByRef Cancel As Boolean)
        If Me.Orientation = Controls.Orientation.Vertical Then
            Me.RowDefinitions.RemoveAt(Index)
        Else
            Me.ColumnDefinitions.RemoveAt(Index)
        End If
    End Sub
    ''' <summary>
    ''' The sender's OrientationDirection and the current Orientation pick the axis to clear: a
    ''' Layout list clears columns in Vertical and rows in Horizontal, and a Fill list does the
    ''' opposite. Senders that are not a filtered list are ignored.
    ''' </summary>
    Public Overridable Sub Cleared(ByVal Sender As Object, ByVal e As EventArgs)
        Dim tmpCollection As OrientationDefinitionFilteredList = TryCast(Sender, OrientationDefinitionFilteredList)
        If tmpCollection Is Nothing Then Exit Sub
        If Me.Orientation = Controls.Orientation.Vertical Then
            If tmpCollection.OrientationDirection = OrientationDirections.Layout Then
                'clear column definitions
                Me.ColumnDefinitions.Clear()
            Else
                'clear row definitions
                Me.RowDefinitions.Clear()
            End If
        Else
            If tmpCollection.OrientationDirection = OrientationDirections.Fill Then
                'clear column definitions
                Me.ColumnDefinitions.Clear()
            Else
                'clear row definitions
                Me.RowDefinitions.Clear()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns early when the value did not really change, then hands off to the instance method;
    ''' by then Orientation already reads the new value.
    ''' </summary>
    Public Shared Sub OnOrientationChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then Return
        If CType(e.NewValue, System.Windows.Controls.Orientation) = CType(e.OldValue, System.Windows.Controls.Orientation) Then Return
        CType(d, OrientationGrid).OnOrientationChanged(e)
    End Sub
    ''' <summary>
    ''' Rebuilds both axes from scratch: every track is dropped and recreated in list order, so
    ''' track i again matches definition i. Children are not touched here; their placement follows
    ''' their GridOrientation.
    ''' </summary>
    Public Overridable Sub OnOrientationChanged(ByVal e As DependencyPropertyChangedEventArgs)
        Me.RowDefinitions.Clear()
        Me.ColumnDefinitions.Clear()
        If Me.Orientation = Controls.Orientation.Vertical Then
            'add the layout definitions as columns
            For Each ori As OrientationDefinition In Me.LayoutDefinitions
                Dim tmpCD As New ColumnDefinition
                Me.ColumnDefinitions.Add(tmpCD)
                UIExtentionMethods.AddBindingDP(Of ColumnDefinition, OrientationDefinition)(tmpCD, ori, OrientationDefinition.ActualLengthProperty, ColumnDefinition.WidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
            Next
            'add the fill definitions as rows
            For Each ori As OrientationDefinition In Me.FillDefinitions
                Dim tmpRD As New RowDefinition
                Me.RowDefinitions.Add(tmpRD)
                UIExtentionMethods.AddBindingDP(Of RowDefinition, OrientationDefinition)(tmpRD, ori, OrientationDefinition.ActualLengthProperty, RowDefinition.HeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
            Next
        Else
            'add the fill definitions as columns
            For Each ori As OrientationDefinition In Me.FillDefinitions
                Dim tmpCD As New ColumnDefinition
                Me.ColumnDefinitions.Add(tmpCD)
                UIExtentionMethods.AddBindingDP(Of ColumnDefinition, OrientationDefinition)(tmpCD, ori, OrientationDefinition.ActualLengthProperty, ColumnDefinition.WidthProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
            Next
            'add the layout definitions as rows
            For Each ori As OrientationDefinition In Me.LayoutDefinitions
                Dim tmpRD As New RowDefinition
                Me.RowDefinitions.Add(tmpRD)
                UIExtentionMethods.AddBindingDP(Of RowDefinition, OrientationDefinition)(tmpRD, ori, OrientationDefinition.ActualLengthProperty, RowDefinition.HeightProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.OneWay, Nothing)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The base class runs first; each added or removed visual is then handed to the overridable
    ''' hooks.
    ''' </summary>
    Protected Overrides Sub OnVisualChildrenChanged(ByVal visualAdded As DependencyObject, ByVal visualRemoved As DependencyObject)
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
        If Not visualAdded Is Nothing Then
            VisualChildAdded(visualAdded)
        End If
        If Not visualRemoved Is Nothing Then
            VisualChildRemoved(visualRemoved)
        End If
    End Sub
    Public Overridable Sub VisualChildAdded(ByVal VisualAdded As DependencyObject)
        'bind the grid orientation to the orientation grid's orientation
        UIExtentionMethods.AddBinding(Of DependencyObject, OrientationGrid)(VisualAdded, Me, "Orientation", OrientationGrid.GridOrientationProperty, UpdateSourceTrigger.Default, Nothing, Nothing, BindingMode.Default)
        ' The direct copy below places the child even when GridOrientation does not change: it
        ' defaults to Vertical, so in a Vertical grid no change callback runs.
        If Me.Orientation = Controls.Orientation.Vertical Then
            VisualAdded.SetValue(Controls.Grid.ColumnProperty, VisualAdded.GetValue(OrientationGrid.LayoutIndexProperty))
            VisualAdded.SetValue(Controls.Grid.RowProperty, VisualAdded.GetValue(OrientationGrid.FillIndexProperty))
            VisualAdded.SetValue(Controls.Grid.ColumnSpanProperty, VisualAdded.GetValue(OrientationGrid.LayoutSpanProperty))
            VisualAdded.SetValue(Controls.Grid.RowSpanProperty, VisualAdded.GetValue(OrientationGrid.FillSpanProperty))
        Else
            VisualAdded.SetValue(Controls.Grid.RowProperty, VisualAdded.GetValue(OrientationGrid.LayoutIndexProperty))
            VisualAdded.SetValue(Controls.Grid.ColumnProperty, VisualAdded.GetValue(OrientationGrid.FillIndexProperty))
            VisualAdded.SetValue(Controls.Grid.RowSpanProperty, VisualAdded.GetValue(OrientationGrid.LayoutSpanProperty))
            VisualAdded.SetValue(Controls.Grid.ColumnSpanProperty, VisualAdded.GetValue(OrientationGrid.FillSpanProperty))
        End If
    End Sub
    ''' <summary>
    ''' Hook for subclasses; it does nothing here, and a removed child keeps its attached values and
    ''' Grid placement.
    ''' </summary>
    Public Overridable Sub VisualChildRemoved(ByVal VisualRemoved As DependencyObject)
    End Sub
    ''' <summary>
    ''' Adds a definition with the default 1* length, so the grid gets one more equal-share track on
    ''' the layout axis.
    ''' </summary>
    Protected Overridable Sub AddLayoutDefinition()
        Me.LayoutDefinitions.Add(OrientationDefinition.NewLayoutDefinition)
    End Sub
    ''' <summary>
    ''' Adds a 1* definition on the fill axis: a new row in Vertical or a new column in Horizontal.
    ''' </summary>
    Protected Overridable Sub AddFillDefinition()
        Me.FillDefinitions.Add(OrientationDefinition.NewFillDefinition)
    End Sub
    ''' <summary>
    ''' Children are removed first; then each list's Clear raises Cleared, which empties the
    ''' matching column or row definitions. After this call the grid has no tracks and no children
    ''' in either orientation.
    ''' </summary>
    Public Overridable Sub Clear()
        Me.Children.Clear()
        Me.LayoutDefinitions.Clear()
        Me.FillDefinitions.Clear()
    End Sub
End Class
