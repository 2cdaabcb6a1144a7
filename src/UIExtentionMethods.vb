Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports Tormevo.Framework

Imports Tormevo.Clinic.ViewModel

Module UIExtentionMethods
    ''' <summary>
    ''' Holds the candidate chosen by SetFirstFocusableEnabledElement. Being module-level, it is
    ''' shared by every caller, and SetFocusToFirstFocusableEnabledElement clears it before each
    ''' walk.
    ''' </summary>
    Private MinimumTabIndexedControl As UIElement

    ''' <summary>
    ''' Get the relitive position of a Me control within the parent control
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="Me"></param>
    ''' <param name="Element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetRelitivePosition([Me] As Visual, Element As Visual) As Point
        ' Maps Me's top-left corner through screen coordinates into Element's coordinates. If Me
        ' starts 100 right of and 20 below Element's top-left corner, the result is (100, 20).
        Try
            Return Element.PointFromScreen([Me].PointToScreen(New Point(0, 0)))

        Catch
            ' Any failure gives (0, 0), for example a visual not connected to a
            ' PresentationSource, so a failure cannot be told apart from a real zero offset.
            Return New Point(0, 0)
        End Try
    End Function
    <Runtime.CompilerServices.Extension()> _
    Function GetVisualParentOfDependencyObject(Of T As Visual)(element As DependencyObject) As T
        ' The element itself is tested first. A non-Visual element, or reaching a parent that is
        ' not a Visual, gives Nothing.
        Dim current As Visual = TryCast(element, Visual)
        While current IsNot Nothing
            Dim obj As T = TryCast(current, T)

            If obj IsNot Nothing Then
                Return obj
            End If

            current = TryCast(VisualTreeHelper.GetParent(current), Visual)
        End While

        Return Nothing
    End Function
    ''' <summary>
    ''' The element itself counts as a match.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetVisualParent(Of T As Visual)(element As Visual) As T
        While element IsNot Nothing
            Dim obj As T = TryCast(element, T)

            If obj IsNot Nothing Then
                Return obj
            End If

            element = TryCast(VisualTreeHelper.GetParent(element), Visual)
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Do not use VisualTreeHelper.GetParent to find the parent, because when A Grid is inside a FlipControl,
    ''' the GetVisualParent function was not returning the GRID as the Parent
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetLogicalParent(Of T As Visual)(element As Visual) As T
        While element IsNot Nothing
            Dim obj As T = TryCast(element, T)

            If obj IsNot Nothing Then
                Return obj
            End If

            ' The walk ends at the logical root, or at a logical parent that is not a Visual.
            element = TryCast(LogicalTreeHelper.GetParent(element), Visual)
        End While

        Return Nothing
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function GetNamedVisualParent(Of T As Visual)(element As Visual, Name As String) As T
        ' Elements of type T with another name are passed over and the walk continues upward. A T
        ' that is not a FrameworkElement never matches.
        While element IsNot Nothing
            Dim obj As T = TryCast(element, T)

            If obj IsNot Nothing Then
                Dim FrameworkElement As FrameworkElement = TryCast(obj, FrameworkElement)
                If FrameworkElement IsNot Nothing Then
                    If FrameworkElement.Name = Name Then
                        Return obj
                    End If
                End If
            End If

            element = TryCast(VisualTreeHelper.GetParent(element), Visual)
        End While
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension()> _
    Function GetVisualChild(Of T As Visual)(parent As Visual) As T
        ' Depth-first: each child is tested before its descendants, and one child's whole subtree
        ' is searched before the next child.
        Dim child As T = Nothing

        ' Only Nothing fails this test, so Nothing in gives Nothing out.
        If Not (TypeOf parent Is DependencyObject) Then
            Return Nothing
        End If

        Dim numVisuals As Integer = VisualTreeHelper.GetChildrenCount(parent)


        For i As Integer = 0 To numVisuals - 1
            Dim v As Visual = CType(VisualTreeHelper.GetChild(parent, i), Visual)
            child = TryCast(v, T)
            If child Is Nothing Then
                child = GetVisualChild(Of T)(v)
            End If
            If child IsNot Nothing Then
                Exit For
            End If
        Next

        Return child
    End Function
    <Runtime.CompilerServices.Extension()> _
    Function GetVisualChildExtended(Of T As Visual)(parent As Visual) As T
        Dim child As T = Nothing

        Dim numVisuals As Integer = VisualTreeHelper.GetChildrenCount(parent)

        ' A ContentControl with no visual children, as before its template is applied, is searched
        ' through its Content instead. This fallback applies only at this level, because deeper
        ' levels use GetVisualChild.
        If numVisuals = 0 Then
            If TypeOf parent Is System.Windows.Controls.ContentControl Then
                Dim FoundContent = CType(parent, System.Windows.Controls.ContentControl).Content
                If FoundContent IsNot Nothing Then
                    If TypeOf FoundContent Is T Then
                        Return FoundContent
                    ElseIf TypeOf FoundContent Is Visual Then
                        Return GetVisualChild(Of T)(CType(FoundContent, Visual))
                    End If
                End If
            End If
        Else

            For i As Integer = 0 To numVisuals - 1
                Dim v As Visual = CType(VisualTreeHelper.GetChild(parent, i), Visual)
                child = TryCast(v, T)
                If child Is Nothing Then
                    child = GetVisualChild(Of T)(v)
                End If
                If child IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return child
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function SetFocusToDefaultOrFirstIInputElement(parent As DependencyObject, Optional ByVal DefaultFocusElement As Boolean = False) As Boolean
        Return SetFocusToDefaultOrFirstIInputElement(Of IInputElement)(parent, DefaultFocusElement)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function SetFocusToDefaultOrFirstIInputElement(Of T As IInputElement)(parent As DependencyObject, Optional ByVal DefaultFocusElement As Boolean = False) As Boolean
        Dim Found As Boolean = False
        Dim childCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For Index As Integer = 0 To childCount - 1
            Dim v As DependencyObject = VisualTreeHelper.GetChild(parent, Index)
            ' With DefaultFocusElement set, only the attached default-focus flag counts, and T and
            ' Focusable are not tested. Otherwise the first focusable T in depth-first order is
            ' focused.
            If DefaultFocusElement Then
                If CBool(v.GetValue(FocusHelper.IsDefaultFocusedElementProperty)) Then
                    Keyboard.Focus(v)
                    Found = True
                    Return Found
                End If
            Else
                If TypeOf v Is T Then
                    If CType(v, IInputElement).Focusable Then
                        Keyboard.Focus(v)
                        ' Reports whether focus really landed inside the element, since
                        ' Keyboard.Focus can refuse, for example for a disabled or hidden element.
                        ' In that case False comes back without trying later elements.
                        Return CType(v, IInputElement).IsKeyboardFocusWithin
                    End If
                End If
            End If
            ' A child's descendants are searched before its next sibling, and the first hit ends
            ' the search.
            Found = SetFocusToDefaultOrFirstIInputElement(Of T)(v, DefaultFocusElement)
            If Found Then
                Exit For
            End If
        Next
        Return Found
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetFirstTabstopWithin(Parent As DependencyObject) As UIElement
        Return GetFirstTabstopWithin(Of UIElement)(Parent)
    End Function

    '''<summary>
    ''' Searches the visual tree to find the first Tabstop-child of the parent.
    '''</summary>
    '''<param name="Parent">The parent within.</param>
    '''<returns>The found control. If no control is found, <c>Nothing</c> is returned.</returns>
    <Runtime.CompilerServices.Extension()>
    Public Function GetFirstTabstopWithin(Of T As UIElement)(Parent As DependencyObject) As T
        ' Only children of type T are tested or searched into. The first tab stop in tree order
        ' wins, and TabIndex is not compared.
        For Index0 As Integer = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1
            Dim Child = VisualTreeHelper.GetChild(Parent, Index0)
            If Child IsNot Nothing Then
                If TypeOf Child Is T Then
                    If KeyboardNavigation.GetIsTabStop(Child) AndAlso CType(Child, T).Focusable Then
                        Return CType(Child, T)
                    Else
                        Dim found = GetFirstTabstopWithin(Of T)(Child)
                        If found IsNot Nothing Then Return found
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function SetFocusToFirstFocusableEnabledElement(Parent As DependencyObject) As Boolean
        ' Cleared first so the walk does not compare against the element chosen for an earlier
        ' screen.
        MinimumTabIndexedControl = Nothing
        SetFirstFocusableEnabledElement(Of UIElement)(Parent)
        Keyboard.Focus(MinimumTabIndexedControl)
        Return Nothing
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Sub SetFirstFocusableEnabledElement(Of T As UIElement)(Parent As DependencyObject)

        For Index0 As Integer = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1
            Dim Child = VisualTreeHelper.GetChild(Parent, Index0)
            If Child IsNot Nothing Then
                If TypeOf Child Is T Then
                    ' Only the element's own Visibility is tested, so an element inside a
                    ' collapsed container still qualifies.
                    If KeyboardNavigation.GetIsTabStop(Child) AndAlso CType(Child, T).Focusable AndAlso CType(Child, T).IsEnabled AndAlso CType(Child, T).Visibility = Visibility.Visible Then
                        If MinimumTabIndexedControl Is Nothing Then
                            MinimumTabIndexedControl = CType(Child, T)
                        Else
                            ' A later candidate replaces the current one only when its TabIndex is
                            ' lower and it is a TextBox, ComboBox, ListBox or ListView. An equal
                            ' TabIndex keeps the earlier one. Example: a Button with TabIndex 1
                            ' found first stays ahead of a Button with TabIndex 0, but gives way
                            ' to a TextBox with TabIndex 0. Both elements are cast to Control
                            ' here, so every candidate met after the first, and the first itself,
                            ' must be a Control.
                            If CType(Child, Controls.Control).TabIndex < CType(MinimumTabIndexedControl, Controls.Control).TabIndex AndAlso _
                            (TypeOf Child Is System.Windows.Controls.TextBox OrElse TypeOf Child Is Controls.ComboBox OrElse TypeOf Child Is Controls.ListBox OrElse TypeOf Child Is Controls.ListView) Then
                                MinimumTabIndexedControl = CType(Child, T)
                            End If
                        End If

                    End If
                    ' Recursion goes into every child of type T, whether or not it qualified, so
                    ' focusable parts nested inside a candidate compete too. Children not of type
                    ' T end their branch.
                    SetFirstFocusableEnabledElement(Of T)(Child)
                End If
            End If
        Next
    End Sub
    <System.Runtime.CompilerServices.Extension()>
    Public Function SetFocusToFirstTabstopWithin(Of T)(Parent As DependencyObject) As Boolean
        Dim firstTab = GetFirstTabstopWithin(Parent)
        If firstTab Is Nothing Then Return False
        Keyboard.Focus(firstTab)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function SetFocusToFirstTabstopWithin(Parent As DependencyObject) As Boolean
        SetFocusToFirstTabstopWithin(Of UIElement)(Parent)
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function GetVisualChildsWithGroupReadOnlyProperty(parent As Visual, DependencyPropertyVisuals As List(Of Visual)) As List(Of Visual)

        ' Depth-first, with the parent itself excluded. ReadLocalValue sees only locally set
        ' values, so a value coming from a style or inheritance does not add the element. Results
        ' are appended to the list passed in, and that same list is returned.
        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)

        For Index As Integer = 0 To childrenCount - 1
            Dim v As Visual = CType(VisualTreeHelper.GetChild(parent, Index), Visual)
            Dim value As Object = v.ReadLocalValue(SecurityBehaviors.IsGroupReadOnlyProperty)
            If Not value Is DependencyProperty.UnsetValue Then
                DependencyPropertyVisuals.Add(v)
            End If
            GetVisualChildsWithGroupReadOnlyProperty(v, DependencyPropertyVisuals)
        Next
        Return DependencyPropertyVisuals
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetVisualChild(Of T As Visual)(parent As Visual, index As Integer) As T

        Dim child As T = Nothing

        Dim ControlIndex As Integer = 0

        Dim q As New Queue(Of Visual)
        q.Enqueue(parent)
        While q.Count > 0
            Dim v As Visual = q.Dequeue()
            child = TryCast(v, T)

            If child IsNot Nothing Then
                If ControlIndex = index Then
                    Exit While
                Else
                    ControlIndex += 1
                    ' Not the one asked for, so a search that runs out returns Nothing.
                    child = Nothing
                End If
            Else
                Dim numVisuals As Integer = VisualTreeHelper.GetChildrenCount(v)

                For i As Integer = 0 To numVisuals - 1
                    q.Enqueue(DirectCast(VisualTreeHelper.GetChild(v, i), Visual))
                Next
            End If

        End While

        Return child
    End Function
    ''' <summary>
    ''' Searches for the specified visual comonent to see if it exists within the parent
    ''' </summary>
    ''' <param name="parent">The Parent control to search in</param>
    ''' <param name="visualToFind">The componment to find</param>
    ''' <returns>true if it exists else false</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function VisualChildExists(parent As Visual, visualToFind As DependencyObject) As Boolean

        ' Breadth-first over the whole subtree with the parent included, so a parent equal to
        ' visualToFind gives True.
        Dim q As New Queue(Of Visual)
        q.Enqueue(parent)
        While q.Count > 0
            Dim v As Visual = q.Dequeue()
            Dim child = TryCast(v, DependencyObject)

            If child Is visualToFind Then
                Return True
            End If

            Dim numVisuals As Integer = VisualTreeHelper.GetChildrenCount(v)

            For i As Integer = 0 To numVisuals - 1
                q.Enqueue(DirectCast(VisualTreeHelper.GetChild(v, i), Visual))
            Next

        End While

        Return False
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Sub MeasureMax([Me] As UIElement)
        ' With no practical limit on the constraint, DesiredSize afterwards is the size the
        ' element asks for.
        [Me].Measure(New Size(Double.MaxValue, Double.MaxValue))
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Sub MeasureMin(Element As UIElement)
        Element.Measure(New Size(0, 0))
    End Sub

    Private Property EmptyDelegate As New Action(Sub()

                                                 End Sub)

    ''' <summary>
    ''' Direct children only, filtered to T.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetVisualChildren(Of T As DependencyObject)(ByVal Source As DependencyObject) As IList(Of T)
        Dim Counter As Integer = Nothing
        Dim VisualChildren As IList = New List(Of DependencyObject)

        Dim IVisualChildrenBound As Integer = VisualTreeHelper.GetChildrenCount(Source)
        ' Nothing compares as 0 here, so an element with no children gives an empty list.
        If IVisualChildrenBound = Nothing Then
            Return New List(Of T)
        End If

        For Counter = 0 To VisualTreeHelper.GetChildrenCount(Source) - 1
            VisualChildren.Add(VisualTreeHelper.GetChild(Source, Counter))
        Next

        Dim VisualChildren2 As IEnumerable(Of T) = VisualChildren.OfType(Of T).ToList

        Return VisualChildren2
    End Function
    ''' <summary>
    ''' Only children of type T are searched into, so a T below a child of another type is not
    ''' found. The order is depth-first, with each match followed by its own matches.
    ''' </summary>
    Public Function GetAllVisualChildren(Of T As DependencyObject)(ByVal Source As DependencyObject) As IList(Of T)
        Dim Counter As Integer = Nothing

        Dim VisualChildren As IList(Of T) = New List(Of T)

        Dim IVisualChildrenBound As Integer = VisualTreeHelper.GetChildrenCount(Source)
        If IVisualChildrenBound = Nothing Then
            Return VisualChildren
        End If
        For Counter = 0 To VisualTreeHelper.GetChildrenCount(Source) - 1
            Dim Child As DependencyObject = VisualTreeHelper.GetChild(Source, Counter)
            If TypeOf Child Is T Then
                VisualChildren.Add(CType(Child, T))
                VisualChildren = VisualChildren.Concat(GetAllVisualChildren(Of T)(Child)).ToList
            End If

        Next

        Return VisualChildren
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub RaiseRoutedEvent(Source As UIElement, RoutedEventToBeRaised As RoutedEvent)

        Source.RaiseEvent(New RoutedEventArgs(RoutedEventToBeRaised, Source))

    End Sub
    <Runtime.CompilerServices.Extension()>
    Public Function GetNamedChild(Of T As FrameworkElement)(parent As Visual, Name As String) As T
        If parent Is Nothing Then Return Nothing

        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
            Dim v As Visual = TryCast(VisualTreeHelper.GetChild(parent, i), Visual)
            Dim child As T = TryCast(v, T)
            If child IsNot Nothing AndAlso child.Name = Name Then Return child
            child = GetNamedChild(Of T)(v, Name)
            If child IsNot Nothing Then Return child
        Next

        Return Nothing
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function GetVisibleArea(ByVal visualElement As FrameworkElement) As Rect

        ' The result is in the coordinates of the window's root visual. The element's bounds are
        ' cut down by the bounds of each FrameworkElement ancestor, and clip geometry and
        ' overlapping siblings are not considered. Example: a 200 x 100 element at the origin
        ' inside a 150-wide ScrollViewer gives (0, 0, 150, 100). An element lying wholly outside
        ' an ancestor gives Rect.Empty.
        Dim presentationSource As PresentationSource = PresentationSource.FromVisual(visualElement)
        If presentationSource IsNot Nothing Then
            Dim rootVisual As Visual = presentationSource.RootVisual
            Dim selfTransform As GeneralTransform = visualElement.TransformToAncestor(rootVisual)
            Dim visibleArea As New Rect(selfTransform.Transform(New Point(0, 0)), selfTransform.Transform(New Point(visualElement.ActualWidth, visualElement.ActualHeight)))
            Dim ancestor As DependencyObject = VisualTreeHelper.GetParent(visualElement)
            While ancestor IsNot Nothing
                Dim ancestorVisual As Visual = TryCast(ancestor, Visual)
                Dim ancestorElement As FrameworkElement = TryCast(ancestor, FrameworkElement)
                If ancestorVisual IsNot Nothing AndAlso ancestorElement IsNot Nothing Then
                    Dim ancestorTransform As GeneralTransform = ancestorVisual.TransformToAncestor(rootVisual)
                    Dim ancestorVisibleArea As New Rect(ancestorTransform.Transform(New Point(0, 0)), ancestorTransform.Transform(New Point(ancestorElement.ActualWidth, ancestorElement.ActualHeight)))
                    visibleArea.Intersect(ancestorVisibleArea)
                End If
                ancestor = VisualTreeHelper.GetParent(ancestor)
            End While
            Return visibleArea
        Else
            ' When the element is not connected to a window, the result is its own size at (0, 0).
            Return New Rect(0, 0, visualElement.ActualWidth, visualElement.ActualHeight)
        End If

    End Function

    ''' <summary>
    ''' returns the height of the top and bottom margins of an element
    ''' </summary>
    ''' <param name="Element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function GetVerticalMargins(Element As FrameworkElement) As Double
        Return Element.Margin.Top + Element.Margin.Bottom
    End Function
    ''' <summary>
    ''' returns the width of the left and right margins of an element
    ''' </summary>
    ''' <param name="Element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function GetHorizontalMargins(Element As FrameworkElement) As Double
        Return Element.Margin.Left + Element.Margin.Right
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function DataContextPropertyExist([Me] As FrameworkElement, PropertyName As String) As Boolean
        ' DataContext must not be Nothing. Only public properties of its runtime type are found,
        ' and GetProperty throws AmbiguousMatchException when more than one property has that
        ' name.
        Dim t As Type = [Me].DataContext.GetType
        Dim pi As PropertyInfo = t.GetProperty(PropertyName)
        If pi Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function GetInteractionBehavior(Of T As System.Windows.Interactivity.Behavior)(d As DependencyObject) As T

        Dim behaviorCollection As System.Windows.Interactivity.BehaviorCollection = System.Windows.Interactivity.Interaction.GetBehaviors(d)

        ' Gives Nothing when no behavior of type T, or of a type derived from it, is attached.
        Return CType(behaviorCollection.Where(Function(Behaviors) TypeOf Behaviors Is T).FirstOrDefault(), T)
    End Function
    <Runtime.CompilerServices.Extension()> _
    Public Function GetInteractionBehaviors(Of T As System.Windows.Interactivity.Behavior)(d As DependencyObject) As IEnumerable(Of T)

        Dim behaviorCollection As System.Windows.Interactivity.BehaviorCollection = System.Windows.Interactivity.Interaction.GetBehaviors(d)

        Return behaviorCollection.Where(Function(Behaviors) TypeOf Behaviors Is T).Cast(Of T)()
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Sub AddAutoRow(ByRef SourceGrid As Grid, Optional Multiplier As Double = 1)
        SourceGrid.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(Multiplier, GridUnitType.Auto)})
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Sub AddStarRow(ByRef SourceGrid As Grid, Optional Multiplier As Double = 1)
        ' Multiplier is the star weight: rows added with 2 and 1 share the remaining height as 2/3
        ' and 1/3.
        SourceGrid.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(Multiplier, GridUnitType.Star)})
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub AddAutoColumn(ByRef SourceGrid As Grid, Optional Multiplier As Double = 1)
        SourceGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(Multiplier, GridUnitType.Auto)})
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Sub AddStarColumn(ByRef SourceGrid As Grid, Optional Multiplier As Double = 1)
        SourceGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(Multiplier, GridUnitType.Star)})
    End Sub

    ''' <summary>
    ''' Ensure that the width and height properties have positive real values
    ''' </summary>
    ''' <param name="Value">Size</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ArePositiveRealValues(Value As Size) As Boolean
        Return Value.Height.IsPositiveRealNumber AndAlso Value.Width.IsPositiveRealNumber
    End Function

    ''' <summary>
    ''' find the width of the thickness
    ''' </summary>
    ''' <param name="Value">Thickness</param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function Width(Value As Thickness) As Double
        Return Value.Left + Value.Right
    End Function
    ''' <summary>
    ''' find the height of the thickness
    ''' </summary>
    ''' <param name="Value">Thickness</param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function Height(Value As Thickness) As Double
        Return Value.Top + Value.Bottom
    End Function
    ''' <summary>
    ''' Returns the total minutes in the day, based on the time portion of the date time
    ''' </summary>
    ''' <param name="Value">DateTime (time only)</param>
    ''' <returns>Integer ie: 01:23:45 = 84</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function TotalMinutes(Value As DateTime) As Integer
        ' TimeOfDay.TotalMinutes is a Double, and the Integer conversion rounds to the nearest
        ' minute with halves going to even. 01:23:45 is 83.75 and gives 84, while 00:00:30 is 0.5
        ' and gives 0.
        Return Value.TimeOfDay.TotalMinutes
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetDaySubscript(value As DateTime) As String
        Return GetDaySubscriptDay(value.Day)
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function GetDaySubscriptDateTime(value As DateTime) As String
        Return GetDaySubscriptDay(value.Day)
    End Function

    ''' <summary>
    ''' Days 11, 12 and 13 are not listed, so they get "th". Any value outside 1..31 also gets "th".
    ''' </summary>
    Private Function GetDaySubscriptDay(Value As Integer) As String
        Dim Result As String = ""
        Select Case Value
            Case 1, 21, 31
                Result = "st"
            Case 2, 22
                Result = "nd"
            Case 3, 23
                Result = "rd"
            Case Else
                Result = "th"
        End Select
        Return Result
    End Function

    ''' <summary>
    ''' Converts double [0-1] to TimeSpan [00:00:00- <= 24:00:00]
    ''' </summary>
    ''' <param name="Value">double [0-1]</param>
    ''' <returns>TimeSpan [00:00:00- <= 24:00:00]</returns>
    ''' <remarks>value is rounded up to the next minute</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function ToTimeSpanByOffset(ByVal Length As Double, ByVal Offset As Double) As TimeSpan
        ' The offset as a fraction of Length: an offset of 180 in a length of 720 is 0.25, giving
        ' 06:00. Length must not be zero.
        Return ToTimeSpan(Offset / Length)
    End Function

    <Runtime.CompilerServices.Extension()> _
    Public Function ToTimeSpan(ByVal Value As Double) As TimeSpan
        ' Turns a fraction of a day into whole minutes, rounded up and clamped to 0..1440. 0.25
        ' gives 360 minutes (06:00). 0.2501 gives 360.144, which rounds up to 06:01. -0.1 gives
        ' 00:00. 1.0 or more gives 1440, a TimeSpan of one whole day rather than a time of day.
        Dim Minutes As Integer = Math.Min(Math.Max(Math.Ceiling(1440 * Value), 0), 1440)
        Return New TimeSpan(0, Minutes, 0)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub UpdateSourceForAllFocusTriggeredDependencyProperties(d As System.Windows.DependencyObject)

        ' Only dependency properties exposed as public static fields on d's type are found.
        Dim iAllBoundDependencyProperties As IList(Of DependencyProperty) = d.GetAllBoundDependencyProperties
        If iAllBoundDependencyProperties.Count = 0 Then Exit Sub

        For Each DP As DependencyProperty In iAllBoundDependencyProperties
            Dim BindingExpression As BindingExpression = BindingOperations.GetBindingExpression(d, DP)
            If BindingExpression IsNot Nothing Then
                ' GetBindingExpression returns Nothing for MultiBinding and PriorityBinding, so
                ' only plain Binding targets reach this point. Default is handled like LostFocus,
                ' which covers properties such as TextBox.Text whose default trigger is LostFocus.
                Dim Binding As Binding = BindingExpression.ParentBinding
                ' if the update trigger is lost focus
                If Binding.UpdateSourceTrigger = UpdateSourceTrigger.LostFocus _
                OrElse Binding.UpdateSourceTrigger = UpdateSourceTrigger.Default Then
                    ' but the bound property value has not been updated
                    If BindingExpression.IsDirty _
                    AndAlso Not BindingExpression.Status = BindingStatus.Inactive Then
                        ' update it
                        BindingExpression.UpdateSource()
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Binds 2 Objects together where one object has a value that is a property of the other object.
    ''' </summary>
    ''' <param name="DependantObject">Object to be bound to Source Object</param>
    ''' <param name="Source">Source Object that the Dependent Object Binds to.</param>
    ''' <param name="AttachedProp">Property on Source Object to bind to the Dependant Object Target property</param>
    ''' <param name="PropertyType">Target Dependant Property on Encapsulator</param>
    ''' <param name="Trigger"> UpdateSourceTrigger OPTIONAL DEFAULT ===> UpdateSourceTrigger.Default </param>
    ''' <param name="BindingMode"> BindingMode To Be Utilised For Binding OPTIONAL DEFAULT ===> BindingMode.Default </param>
    ''' <param name="Converter"> Value Converter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <param name="ConverterParameter"> Converter Parameter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <remarks>The Types T and T1 Can Be anything as long as the PropertyTypes Exist On The Dependant Object</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub AddBindingDP(Of T As DependencyObject, T1 As DependencyObject)(ByRef DependantObject As T,
                                                                                            ByRef Source As T1,
                                                                                            AttachedProp As DependencyProperty,
                                                                                            PropertyType As DependencyProperty,
                                                                                            Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                                                            Optional Converter As IValueConverter = Nothing,
                                                                                            Optional ConverterParameter As Object = Nothing,
                                                                                            Optional BindingMode As BindingMode = BindingMode.Default,
                                                                                            Optional StringFormat As String = Nothing)

        'Create New Binding Item To Be Configured And Added TO Dependant Object
        Dim _Binding As New Binding

        'Set Triggers - If Nothing Issued Then Set Default
        _Binding.UpdateSourceTrigger = Trigger
        'Set Converter If Present
        If Converter IsNot Nothing Then
            ' ConverterParameter is applied only together with a converter.
            _Binding.Converter = Converter
            _Binding.ConverterParameter = ConverterParameter
        End If
        'Set BindingMode from input parameter
        _Binding.Mode = BindingMode
        'Set Source To Be Bound To
        _Binding.Source = Source

        'Set Path <PropertyPath>
        _Binding.Path = New PropertyPath(AttachedProp)

        ' StringFormat has an effect only when the target property is a String.
        If Not String.IsNullOrEmpty(StringFormat) Then
            _Binding.StringFormat = StringFormat
        End If

        'Add Configured Binding Into DependantObject
        BindingOperations.SetBinding(DependantObject, PropertyType, _Binding)
    End Sub
    ''' <summary>
    ''' Binds 2 Objects together where proprty of one object has a value that is a property of the other object.
    ''' </summary>
    ''' <param name="DependantObject">Source Property</param>
    ''' <param name="AttachedProp">Property on Source Object to bind to the Dependant Object Target property</param>
    ''' <param name="PropertyType">Target Dependant Property on Encapsulator</param>
    ''' <param name="Trigger"> UpdateSourceTrigger OPTIONAL DEFAULT ===> UpdateSourceTrigger.Default </param>
    ''' <param name="BindingMode"> BindingMode To Be Utilised For Binding OPTIONAL DEFAULT ===> BindingMode.Default </param>
    ''' <param name="Converter"> Value Converter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <param name="ConverterParameter"> Converter Parameter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <remarks>The Types T and T1 Can Be anything as long as the PropertyTypes Exist On The Dependant Object</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub AddBindingSelf(Of T As DependencyObject)(ByRef DependantObject As T,
                                                                                            AttachedProp As DependencyProperty,
                                                                                            PropertyType As DependencyProperty,
                                                                                            Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                                                            Optional Converter As IValueConverter = Nothing,
                                                                                            Optional ConverterParameter As Object = Nothing,
                                                                                            Optional BindingMode As BindingMode = BindingMode.Default)

        'Create New Binding Item To Be Configured And Added TO Dependant Object
        Dim _Binding As New Binding

        'Set Triggers - If Nothing Issued Then Set Default
        _Binding.UpdateSourceTrigger = Trigger
        'Set Converter If Present
        If Converter IsNot Nothing Then
            _Binding.Converter = Converter
            _Binding.ConverterParameter = ConverterParameter
        End If
        'Set BindingMode from input parameter
        _Binding.Mode = BindingMode

        ' Binds one property of the object to another property of the same object.
        _Binding.RelativeSource = New RelativeSource(RelativeSourceMode.Self)

        'Set Path <PropertyPath>
        _Binding.Path = New PropertyPath(AttachedProp)

        'Add Configured Binding Into DependantObject
        BindingOperations.SetBinding(DependantObject, PropertyType, _Binding)
    End Sub

    ''' <summary>
    ''' Binds 2 Objects together where one object has a value that is a property of the other object.
    ''' </summary>
    ''' <param name="DependantObject">Object to be bound to Source Object</param>
    ''' <param name="Source">Source Object that the Dependent Object Binds to.</param>
    ''' <param name="Path">Path to a Dependency Property on the Source Object</param>
    ''' <param name="PropertyType">Target Dependant Property on Encapsulator</param>
    ''' <param name="Trigger"> UpdateSourceTrigger OPTIONAL DEFAULT ===> UpdateSourceTrigger.Default </param>
    ''' <param name="BindingMode"> BindingMode To Be Utilised For Binding OPTIONAL DEFAULT ===> BindingMode.Default </param>
    ''' <param name="Converter"> Value Converter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <param name="ConverterParameter"> Converter Parameter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <remarks>The Types T and T1 Can Be anything as long as The PropertyType Exists On The Dependant Object and T1 must implement INotifyPropertyChanged</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub AddBindingINotify(Of T As DependencyObject, T1 As INotifyPropertyChanged)(ByRef DependantObject As T,
                                                 ByRef Source As T1,
                                                 Path As String,
                                                 PropertyType As DependencyProperty,
                                                 Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                 Optional Converter As IValueConverter = Nothing,
                                                 Optional ConverterParameter As Object = Nothing,
                                                 Optional BindingMode As BindingMode = BindingMode.Default)
        'Create New Binding Item To Be Configured And Added TO Dependant Object
        Dim _Binding As New Binding

        'Set Triggers - If Nothing Issued Then Set Default
        _Binding.UpdateSourceTrigger = Trigger
        'Set Converter If Present
        If Converter IsNot Nothing Then
            _Binding.Converter = Converter
            _Binding.ConverterParameter = ConverterParameter
        End If
        'Set BindingMode from input parameter
        _Binding.Mode = BindingMode
        'Set Source To Be Bound To
        _Binding.Source = Source

        'Set Path <PropertyPath>
        If Not String.IsNullOrEmpty(Path) Then
            ' Left unset for an empty Path, so the bound value is Source itself.
            _Binding.Path = New PropertyPath(Path)
        End If

        'Add Configured Binding Into DependantObject
        BindingOperations.SetBinding(DependantObject, PropertyType, _Binding)
    End Sub


    ''' <summary>
    ''' Binds 2 Objects together where one object has a value that is a property of the other object.
    ''' </summary>
    ''' <param name="DependantObject">Object to be bound to Source Object</param>
    ''' <param name="Source">Source Object that the Dependent Object Binds to.</param>
    ''' <param name="Path">Path to a Dependency Property on the Source Object</param>
    ''' <param name="PropertyType">Target Dependant Property on Encapsulator</param>
    ''' <param name="Trigger"> UpdateSourceTrigger OPTIONAL DEFAULT ===> UpdateSourceTrigger.Default </param>
    ''' <param name="BindingMode"> BindingMode To Be Utilised For Binding OPTIONAL DEFAULT ===> BindingMode.Default </param>
    ''' <param name="Converter"> Value Converter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <param name="ConverterParameter"> Converter Parameter OPTIONAL DEFAULT ===> Nothing </param>
    ''' <remarks>The Types T and T1 Can Be anything as long as The PropertyType Exists On The Dependant Object</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub AddBinding(Of T As DependencyObject, T1 As DependencyObject)(ByRef DependantObject As T,
                                                                                            ByRef Source As T1,
                                                                                            Path As String,
                                                                                            PropertyType As DependencyProperty,
                                                                                            Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                                                            Optional Converter As IValueConverter = Nothing,
                                                                                            Optional ConverterParameter As Object = Nothing,
                                                                                            Optional BindingMode As BindingMode = BindingMode.Default)
        'Create New Binding Item To Be Configured And Added TO Dependant Object
        Dim _Binding As New Binding

        'Set Triggers - If Nothing Issued Then Set Default
        _Binding.UpdateSourceTrigger = Trigger
        'Set Converter If Present
        If Converter IsNot Nothing Then
            _Binding.Converter = Converter
            _Binding.ConverterParameter = ConverterParameter
        End If
        'Set BindingMode from input parameter
        _Binding.Mode = BindingMode
        'Set Source To Be Bound To
        _Binding.Source = Source

        'Set Path <PropertyPath>
        If Not String.IsNullOrEmpty(Path) Then
            _Binding.Path = New PropertyPath(Path)
        End If

        'Add Configured Binding Into DependantObject
        BindingOperations.SetBinding(DependantObject, PropertyType, _Binding)
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub AddBindingDirectlyToSource(Of T As DependencyObject, T1 As DependencyObject)(ByRef DependantObject As T,
                                                                                            ByRef Source As T1,
                                                                                            Path As String,
                                                                                            PropertyType As DependencyProperty)
        'Create New Binding Item To Be Configured And Added TO Dependant Object
        Dim _Binding As New Binding

        'Set Source To Be Bound To
        _Binding.Source = Source

        'Set Path <PropertyPath>
        If Not String.IsNullOrEmpty(Path) Then
            _Binding.Path = New PropertyPath(Path)
        End If

        ' The path then applies to the Source object itself rather than to the data it provides,
        ' which matters when Source is a DataSourceProvider such as ObjectDataProvider.
        _Binding.BindsDirectlyToSource = True
        'Add Configured Binding Into DependantObject
        BindingOperations.SetBinding(DependantObject, PropertyType, _Binding)
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub AddBinding(Of T As MultiBinding, T1 As DependencyObject)(ByRef MultiBindingObject As T,
                                                                                            ByRef Source As T1,
                                                                                            AttachedProp As DependencyProperty,
                                                                                            Optional Converter As IValueConverter = Nothing,
                                                                                            Optional ConverterParameter As Object = Nothing,
                                                                                            Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                                                            Optional BindingMode As BindingMode = BindingMode.Default)

        Dim _Binding As New Binding

        _Binding.UpdateSourceTrigger = Trigger
        _Binding.Mode = BindingMode
        If Converter IsNot Nothing Then
            _Binding.Converter = Converter
            _Binding.ConverterParameter = ConverterParameter
        End If

        _Binding.Source = Source
        _Binding.Path = New PropertyPath(AttachedProp)

        ' A MultiBinding cannot be changed once it is in use, so child bindings must be added
        ' before it is set on a target.
        MultiBindingObject.Bindings.Add(_Binding)
    End Sub
    <Runtime.CompilerServices.Extension()> _
    Public Sub AddBindingsINotify(Of T As MultiBinding, T1 As INotifyPropertyChanged)(ByRef MultiBindingObject As T,
                                                                             ByRef Source As T1,
                                                                             Target As String,
                                                                             Optional Trigger As UpdateSourceTrigger = UpdateSourceTrigger.Default,
                                                                             Optional BindingMode As BindingMode = BindingMode.Default)


        Dim binding As New Binding()
        binding.UpdateSourceTrigger = Trigger
        binding.Mode = BindingMode
        binding.Source = Source
        binding.Path = New PropertyPath(Target)

        MultiBindingObject.Bindings.Add(binding)
    End Sub
    ''' <summary>
    ''' Given an IDuration, and a logicalInterval return what tick number (starting at 0) the given Duration begins in.
    ''' </summary>
    ''' <param name="Value">IDuration</param>
    ''' <returns>Integer</returns>
    ''' <remarks>Since this function is independant of the view or the parent window, it's being used in the viewModels to calculate AbsoluteMaxOffset</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function GetLogicalIndex(Value As IDuration, LogicalInterval As TimeSpan) As Integer
        ' The start minute divided by the interval, rounded down: a 09:40 start (580 minutes) with
        ' a 15-minute interval is index 38, since 580 / 15 = 38.67. The start is first rounded to
        ' whole minutes by TotalMinutes, and the interval must be greater than zero.
        Return Math.Floor(Value.StartTime.TotalMinutes / LogicalInterval.TotalMinutes)
    End Function

    ''' <summary>
    ''' Given an IDuration, return the timespan of the duration (start-end time of the duration)
    ''' </summary>
    ''' <param name="Value">IDuration</param>
    ''' <returns>TimeSpan</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function Length(Value As IDuration) As TimeSpan
        ' Only the times of day are used, so both ends are taken as falling on the same day. 09:15
        ' to 10:45 gives 01:30, while 23:00 to 01:00 gives minus 22 hours.
        Return Value.EndTime.TimeOfDay.Add(-Value.StartTime.TimeOfDay)
    End Function
    ''' <summary>
    ''' Same as Length, but returning a total minutes value
    ''' </summary>
    ''' <param name="Value">IDuration</param>
    ''' <returns>integer</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function LengthInMinutes(Value As IDuration) As Integer
        ' Rounded to whole minutes by the Integer conversion.
        Return Value.Length.TotalMinutes
    End Function

    ''' <summary>
    ''' Given an IDuration and a timespan intervale (From logicalInterval)
    ''' Returns the number of multiples of the intervel (ceiling) minus the GetLogicalIndex (this is the logical start) 
    ''' </summary>
    ''' <param name="Value">IDuration</param>
    ''' <param name="Interval">Timespan interval</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function IntervalSpan(Value As IDuration, Interval As TimeSpan) As Integer
        ' find the correct end time, taking a rollover into the following days into account

        Dim IdurationEndMinutes As Integer = Value.EndTime.TotalMinutes + 1440 * (DateAndTime.DateDiff(DateInterval.Day, Value.StartTime.AddMinutes(-Value.StartTime.TotalMinutes), Value.EndTime))

        ' The end is rounded up and the start rounded down, so a partly covered interval at either
        ' end counts whole. 22:30 to 01:15 gives ceiling(1515 / 30) = 51 minus 1350 / 30 = 45,
        ' which is 6. 09:10 to 09:50 gives 20 - 18 = 2.
        Dim result = Math.Ceiling(IdurationEndMinutes / Interval.TotalMinutes) - Value.GetLogicalIndex(Interval)
        Return result
    End Function

    ''' <summary>
    ''' Use to find all dependency properties that are also bound (In any way).  
    ''' </summary>
    ''' <typeparam name="T">Type of DependancyObject</typeparam>
    ''' <param name="d">DependancyObject</param>
    ''' <returns>List(Of DependencyProperty)</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function GetAllBoundDependencyProperties(Of T As DependencyObject)(d As T) As IList(Of DependencyProperty)
        If d Is Nothing Then Return New List(Of DependencyProperty)

        Dim objectType As Type = d.GetType()
        Dim dps As IList(Of DependencyProperty) = New List(Of DependencyProperty)()
        ' Reads public static DependencyProperty fields, including inherited ones through
        ' FlattenHierarchy. Attached properties owned by other classes are not found.
        Dim fields As List(Of FieldInfo) = objectType.GetFields(BindingFlags.FlattenHierarchy Or BindingFlags.[Public] Or BindingFlags.Static Or BindingFlags.Instance).Where(Function(Field) Field.FieldType Is GetType(DependencyProperty)).ToList()
        For Each Field As FieldInfo In fields
            dps.Add(TryCast(Field.GetValue(Nothing), DependencyProperty))
        Next

        ' IsDataBound is True for any binding kind, MultiBinding included.
        dps = dps.Where(Function(dp) BindingOperations.IsDataBound(d, dp)).ToList()

        If dps.Count = 0 Then
            Return New List(Of DependencyProperty)
        End If

        Return dps
    End Function


    <Runtime.CompilerServices.Extension()>
    Public Function GetPropertyFromPath(Of T)(Source As Object, PropertyPath As String) As T
        Return GetPropertyFromPath(Source, PropertyPath, New List(Of String))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetPropertyFromPath(Of T)(Source As Object, PropertyPath As String, Namespaces As IList(Of String)) As T
        Return GetPropertyFromPath(Source, PropertyPath, Namespaces)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetPropertyFromPath(Source As Object, PropertyPath As String) As Object
        Return GetPropertyFromPath(Source, PropertyPath, New List(Of String))
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetPropertyFromPath(Source As Object, PropertyPath As String, Namespaces As IList(Of String)) As Object
        Dim ReturnProp As Object = Source
        'Splits the path by the "." in the path
        'Reads each section as a property and keeps digging down until it find the last property and returns its value.

        Dim Path() As String = PropertyPath.Split(New Char() {"."c})
        Dim FullPath As New List(Of String)
        Dim ownerTypeName As String = String.Empty
        Dim Nspace As String = String.Empty
        ' Namespace-prefixed segments rewrite the path. With Namespaces holding "ns=My.Types", the
        ' path "Child.ns:Owner.Flag" becomes Child and My.Types.Owner.FlagProperty. A prefixed
        ' segment that comes last in the path adds nothing.
        For Each item In Path
            If item.Contains(":") Then
                Dim NSItems() As String = item.Split(New Char() {":"c})
                If NSItems.Count > 1 Then
                    ownerTypeName = NSItems(1)
                    ' Every prefix used in the path must appear in Namespaces as
                    ' "prefix=namespace". FirstOrDefault gives Nothing for an unknown prefix, and
                    ' the Replace below then throws NullReferenceException.
                    Nspace = Namespaces.Where(Function(NSItem) NSItem.Contains(NSItems(0) & "=")).FirstOrDefault
                    Nspace = Nspace.Replace(NSItems(0) & "=", "")
                    If Nspace IsNot String.Empty OrElse Nspace.Count <> 0 Then
                        Nspace += "."
                    End If
                End If
            ElseIf ownerTypeName IsNot String.Empty Then
                FullPath.Add(Nspace & ownerTypeName & "." & item & "Property")
                ownerTypeName = String.Empty
                Nspace = String.Empty
            Else
                FullPath.Add(item)
            End If
        Next
        Path = FullPath.ToArray

        For Each item In Path
            ' Splitting "Items[2]" gives Items, 2 and an empty string, so ItemParts(1) is the
            ' index and must parse as an Integer.
            Dim ItemParts() As String = item.Split(New Char() {"["c, "]"c})

            ' Any segment ending in "Property" on a DependencyObject takes this branch and is read
            ' as an attached property through its owner's static getter.
            If TypeOf (ReturnProp) Is DependencyObject AndAlso item.EndsWith("Property") Then
                'Added code to Extract Type from DP
                'Attempt to resolve Propname from DP Name
                Dim DPPath() As String = item.Split(New Char() {"."c})

                ' Removing the last dotted part leaves the owner type name. Type.GetType with a
                ' name that has no assembly qualifier searches only this assembly and mscorlib, so
                ' the owner type must be found there.
                Dim FullTypeName As String = item.Replace("." & DPPath(DPPath.Count - 1), "")

                'Attempt to Get the type from its name.
                Dim TypeofDP As Type = Type.GetType(FullTypeName)

                'Check For Attached Property Getter On Dependency Property Owner
                Dim GetMethod As MethodInfo = FindMethods(TypeofDP).Where(Function(_MethodItem) _MethodItem.Name = "Get" & DPPath(DPPath.Count - 1).Replace("Property", "")).FirstOrDefault

                'Invoke The MEthod Statically and Get the Value.
                ReturnProp = GetMethod.Invoke(TypeofDP, New Object() {ReturnProp})

                'When found attempt to get the value
                If ItemParts.Length > 1 Then
                    ' An indexed attached property value must implement IList.
                    ReturnProp = CType(ReturnProp, IList)(CInt(ItemParts(1)))
                End If
            Else
                If ItemParts.Length > 1 Then
                    ReturnProp = GetPropertyValue(Of Object)(ReturnProp, ItemParts(0), CInt(ItemParts(1)))
                Else
                    ReturnProp = GetPropertyValue(Of Object)(ReturnProp, ItemParts(0))
                End If
            End If

        Next
        'ReturnProp is now the resolved Last item in path
        Return ReturnProp
    End Function

    ''' <summary>
    ''' Returns a DataGridCell based on the current cell of the DataGrid. If there is no current cell, Nothing is returned.
    ''' </summary>
    ''' <param name="SelectedDataGrid"></param>
    ''' <returns></returns>
    ''' <remarks>This would work only in data grids where rows have been made</remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetCurrentCell(ByVal SelectedDataGrid As DataGrid) As DataGridCell
        Dim CurrentCell As DataGridCell = GetCellFromCellInfo(SelectedDataGrid, SelectedDataGrid.CurrentCell)
        Return CurrentCell
    End Function

    Public Function GetCellFromCellInfo(ByVal SelectedDataGrid As DataGrid,
                                        ByVal CellInfo As DataGridCellInfo) As DataGridCell
        Dim dataGridCell As DataGridCell = Nothing
        ' ContainerFromItem gives Nothing when the row has not been generated, for example when it
        ' is virtualized out of view, and the result is then Nothing. With no current cell, Item
        ' is Nothing and the same happens.
        Dim selectedRow = CType(SelectedDataGrid.ItemContainerGenerator.ContainerFromItem(CellInfo.Item), DataGridRow)
        If selectedRow IsNot Nothing Then
            ' This is the index in the Columns collection, not the DisplayIndex.
            Dim columnIndex As Integer = SelectedDataGrid.Columns.IndexOf(CellInfo.Column)

            If columnIndex > -1 Then
                ' The row must already have its template applied, or no presenter is found and
                ' the result is Nothing.
                Dim presenter = GetVisualChild(Of DataGridCellsPresenter)(selectedRow)
                If presenter Is Nothing Then Return Nothing
                ' Cells are generated in Columns order, so the Columns index applies here. A cell
                ' that has not been generated gives Nothing.
                Dim c As DependencyObject = presenter.ItemContainerGenerator.ContainerFromIndex(columnIndex)
                If c Is Nothing Then Return Nothing
                dataGridCell = TryCast(c, DataGridCell)
            End If
        End If
        Return dataGridCell
    End Function


    ''' <summary>
    ''' Selects/Highlights the Drid Row containing the Cell That is passed in as an argument
    ''' </summary>
    ''' <typeparam name="T"> DataGridCell </typeparam>
    ''' <param name="Cell"> DataGridCell </param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub SelectCellsRow(Of T As DataGridCell)(ByRef Cell As T)

        If Cell Is Nothing Then
            Exit Sub
        End If

        If Cell.IsEditing OrElse Cell.IsReadOnly Then
            Exit Sub
        End If

        ' Uses GroupReadOnlyProperty, which is a different property from the
        ' IsGroupReadOnlyProperty read by GetVisualChildsWithGroupReadOnlyProperty.
        If CBool(Cell.GetValue(SecurityBehaviors.GroupReadOnlyProperty)) = True Then
            Exit Sub
        End If

        Dim _DataGrid As DataGrid = GetVisualParent(Of DataGrid)(Cell)

        If _DataGrid Is Nothing Then
            Exit Sub
        End If

        ' FullRow selects the containing row, while the other selection units select only the
        ' cell.
        Select Case _DataGrid.SelectionUnit
            Case DataGridSelectionUnit.FullRow
                Dim _DataGridRow As DataGridRow = GetVisualParent(Of DataGridRow)(Cell)

                If _DataGridRow IsNot Nothing AndAlso _DataGridRow.IsSelected = False Then
                    _DataGridRow.IsSelected = True
                End If

            Case Else
                If Cell.IsSelected = False Then
                    Cell.IsSelected = True
                End If

        End Select
    End Sub


    ''' <summary>
    ''' Selects/Highlights the record on the datagrid that is currently being pointed to by the DataGrid.CurrentItem pointer
    ''' </summary>
    ''' <param name="SelectedDataGrid"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub SelectCurrentItem(SelectedDataGrid As DataGrid)

        Dim Cell As DataGridCell = GetCurrentCell(SelectedDataGrid)

        If Cell IsNot Nothing Then
            SelectCellsRow(Of DataGridCell)(Cell)
        End If

    End Sub

    ''' <summary>
    ''' Returns a DataGridRow based on the DataItem based on a given DataGrid
    ''' </summary>
    ''' <param name="SourceDataGrid"></param>
    ''' <param name="DataItem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRow(ByVal SourceDataGrid As DataGrid,
                            ByVal DataItem As Object) As DataGridRow

        ' Gives Nothing for an item that is not in the grid or whose row has not been generated.
        Dim DependancyObject As DependencyObject = SourceDataGrid.ItemContainerGenerator.ContainerFromItem(DataItem)
        If TypeOf DependancyObject Is DataGridRow Then
            Return DependancyObject
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' This is required in order to access the CommitNew() and the CanAddNew properity as the IEditableCollectionView interface isnt often implissitly implimented
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension> _
    Public Function AsIEditableCollectionView(Of T As IEditableCollectionView)(ByVal Source As T) As IEditableCollectionView
        Return Source
    End Function
    ''' <summary>
    ''' This is required in order to access the CommitNew() and the CanAddNew properity as the IEditableCollectionView interface isnt often implissitly implimented
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension> _
    Public Function AsIEditableCollectionViewAddNewItem(Of T As IEditableCollectionView)(ByVal source As T) As IEditableCollectionViewAddNewItem
        ' The constraint only guarantees IEditableCollectionView. Source must also implement
        ' IEditableCollectionViewAddNewItem, or the conversion throws InvalidCastException.
        Return source
    End Function


    ''' <summary>
    ''' Wrapper to return the ICollectionView of an IEnumerable. The object must be an IEnumerable for this to work
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetView(Of T As ICollectionView)(ByVal Source As IEnumerable) As T
        ' The default view is shared by every binding to the same collection, so sorting,
        ' filtering or moving its current item affects all of them. For a List(Of X) it is a
        ' ListCollectionView, and T must match the view's actual type or the conversion throws.
        Return CollectionViewSource.GetDefaultView(Source)
    End Function

    ''' <summary>
    ''' This is requried in order to access the Collection Changed event as the INotifyCollectionChanged interface isnt often implissitly implimented
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension> _
    Public Function AsINotifyPropertyChanged(Of T As IEnumerable)(ByVal Source As T) As INotifyCollectionChanged
        ' Source must implement INotifyCollectionChanged, as ObservableCollection does, or the
        ' conversion throws InvalidCastException.
        Return Source
    End Function

    Public Function CreateNewGeneric(Of S As Class, T As Type)(ByVal TypeSignature As S, ByVal Type As Type) As Object
        Return Activator.CreateInstance(
               GetType(S).GetGenericTypeDefinition().MakeGenericType(New System.Type() {Type}))
    End Function
    Public Function CreateNewGeneric(Of S As Class, T As Type, T1 As Type)(ByVal TypeSignature As S,
                                                                          ByVal Type As Type, Type1 As T1) As Object
        Return Activator.CreateInstance(
               GetType(S).GetGenericTypeDefinition().MakeGenericType(New System.Type() {Type, Type1}))
    End Function
    Public Function CreateNewGeneric(Of S As Class, T As Type, T1 As Type, _
                                                        T2 As Type)(ByVal TypeSignature As S,
                                                                          ByVal Type As Type, Type1 As T1, Type2 As T2) As Object
        Return Activator.CreateInstance(
               GetType(S).GetGenericTypeDefinition().MakeGenericType(New System.Type() {Type, Type1, Type2}))
    End Function
End Module
