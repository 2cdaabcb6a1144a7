' Shows a GenericAdorner hint over a control while it is empty and removes it once content
' appears. Setting the attached value hooks Loaded on every control, and focus events on combo
' boxes, text boxes and date pickers. Other items controls go into a shared dictionary keyed by
' their item container generator. Their generator's ItemsChanged and their ItemsSource changes
' then toggle the hint. Unloaded drops the tracking and Loaded restores it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Collections.Generic
Imports System.Windows.Media
Imports System.ComponentModel

Public NotInheritable Class GenericWatermarkBehavior
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each change of the value runs WatermarkPropertyChanged, which attaches the handlers. The
    ''' value itself becomes the adorner's content.
    ''' </summary>
    Public Shared ReadOnly WatermarkProperty As DependencyProperty = _
                           DependencyProperty.RegisterAttached("Watermark", _
                           GetType(Object), GetType(GenericWatermarkBehavior), New FrameworkPropertyMetadata("", AddressOf WatermarkPropertyChanged))

    ''' <summary>
    ''' Keyed by generator because ItemsChanged reports the generator, not the control, as its
    ''' sender.
    ''' </summary>
    Private Shared ReadOnly itemsControls As Dictionary(Of Object, ItemsControl) = New Dictionary(Of Object, ItemsControl)()

    Public Shared Function GetWatermark(ByVal control As Control) As Object
        Return control.GetValue(WatermarkProperty)
    End Function

    Public Shared Sub SetWatermark(ByVal control As Control, ByVal value As Object)
        control.SetValue(WatermarkProperty, value)
    End Sub

    Private Shared Sub WatermarkPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim control As Control = DirectCast(d, Control)
        ' The hint can only be added once the control has an adorner layer, so the first check
        ' waits for Loaded.
        AddHandler control.Loaded, AddressOf control_Loaded


        If TypeOf d Is ComboBox OrElse TypeOf d Is TextBox Then
            AddHandler control.GotFocus, AddressOf control_GotFocus
            ' LostFocus reuses the load check, so an empty control shows its hint again when the
            ' user leaves it.
            AddHandler control.LostFocus, AddressOf control_Loaded
        End If

        If TypeOf d Is DatePicker Then
            AddHandler control.GotFocus, AddressOf control_GotFocus
            AddHandler control.LostFocus, AddressOf control_Loaded
        End If

        ' Combo boxes are items controls too, but they follow the text path above instead of item
        ' counts.
        If TypeOf d Is ItemsControl AndAlso Not (TypeOf d Is ComboBox) Then
            Dim itemsControl As ItemsControl = DirectCast(d, ItemsControl)
            AddHandler itemsControl.ItemContainerGenerator.ItemsChanged, AddressOf ItemsChanged
            itemsControls.Add(itemsControl.ItemContainerGenerator, itemsControl)
            Dim dpd As DependencyPropertyDescriptor = DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, itemsControl.GetType())
            ' ItemsSource raises no change event of its own, so a property descriptor supplies
            ' change notification.
            dpd.AddValueChanged(itemsControl, AddressOf ItemsSourceChanged)
            AddHandler itemsControl.Unloaded, AddressOf ItemsControl_Unloaded
            AddHandler itemsControl.Loaded, AddressOf ItemsControl_Loaded
        End If
    End Sub

    Private Shared Sub ItemsControl_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim ic As ItemsControl = DirectCast(sender, ItemsControl)
        ' Remove returns True only for a tracked generator, so the handlers are detached at most
        ' once per tracking.
        If itemsControls.Remove(ic.ItemContainerGenerator) Then
            RemoveHandler ic.ItemContainerGenerator.ItemsChanged, AddressOf ItemsChanged
            DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, ic.GetType()).RemoveValueChanged(ic, AddressOf ItemsSourceChanged)
        End If
    End Sub

    Private Shared Sub ItemsControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim ic As ItemsControl = DirectCast(sender, ItemsControl)
        ' On the first load the control is already tracked from the property change, so this adds
        ' tracking back only after an Unloaded.
        If Not itemsControls.ContainsKey(ic.ItemContainerGenerator) Then
            AddHandler ic.ItemContainerGenerator.ItemsChanged, AddressOf ItemsChanged
            itemsControls.Add(ic.ItemContainerGenerator, ic)
            DependencyPropertyDescriptor.FromProperty(ItemsControl.ItemsSourceProperty, ic.GetType()).AddValueChanged(ic, AddressOf ItemsSourceChanged)
        End If
    End Sub

    Private Shared Sub ItemsSourceChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim control As ItemsControl = DirectCast(sender, ItemsControl)
        ' Any non-null ItemsSource hides the hint, even one with no items.
        If control.ItemsSource IsNot Nothing Then
            RemoveWatermark(control)
        Else
            ShowWatermark(control)
        End If
    End Sub

    Private Shared Sub ItemsChanged(ByVal sender As Object, ByVal e As Primitives.ItemsChangedEventArgs)
        Dim itemsControl As ItemsControl = Nothing
        ' Generators that are not tracked are ignored.
        If itemsControls.TryGetValue(sender, itemsControl) Then
            If itemsControl.Items.Count > 0 Then
                RemoveWatermark(itemsControl)
            Else
                ShowWatermark(itemsControl)
            End If
        End If
    End Sub

    Private Shared Sub control_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim c As Control = DirectCast(sender, Control)
        ' The hint is only present when the text is empty, so only then is there anything to
        ' remove.
        If ShouldShowWatermark(c) Then
            RemoveWatermark(c)
        End If
    End Sub

    Private Shared Sub control_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim c As Control = DirectCast(sender, Control)
        If ShouldShowWatermark(c) Then
            ShowWatermark(c)
        End If
    End Sub

    Private Shared Sub RemoveWatermark(ByVal control As UIElement)
        ' Takes a UIElement so it can be called with any tracked items control.
        Dim layer As AdornerLayer = AdornerLayer.GetAdornerLayer(control)
        ' layer could be null if control is no longer in the visual tree 
        If layer Is Nothing Then
            Return
        End If
        ' Sanity check just in case this is called more than expected. 
        Dim adorners As Adorner() = layer.GetAdorners(control)
        If adorners Is Nothing Then
            Return
        End If

        ' Every GenericAdorner on the control is removed, not just the first one found.
        For Each adorner As Adorner In adorners
            If TypeOf adorner Is GenericAdorner Then
                adorner.Visibility = Visibility.Hidden
                layer.Remove(adorner)
            End If
        Next
    End Sub

    Private Shared Sub ShowWatermark(ByVal control As Control)
        Dim layer As AdornerLayer = AdornerLayer.GetAdornerLayer(control)
        ' layer could be null if control is no longer in the visual tree 
        If layer IsNot Nothing Then
            ' Any earlier hint adorner is cleared first, so only one is shown at a time.
            RemoveWatermark(control)
            ' Each show creates a new adorner from the current watermark value.
            layer.Add(New GenericAdorner(control, GetWatermark(control)))
        End If
    End Sub

    Private Shared Function ShouldShowWatermark(ByVal c As Control) As Boolean
        ' Controls without a known text property always count as empty.
        Dim dp As DependencyProperty = GetDependencyProperty(c)
        If dp Is Nothing Then
            ' Text is not supported at this time. 
            Return True
        Else
            Dim obj As Object = c.GetValue(dp)
            ' Shows the hint only when the text equals an empty string. For example, a TextBox
            ' holding "abc" returns False.
            Return obj.Equals("")
        End If
    End Function
    Private Shared Function GetDependencyProperty(ByVal control As Control) As DependencyProperty
        If TypeOf control Is System.Windows.Controls.ComboBox Then
            Return ComboBox.TextProperty
        End If

        ' Any TextBoxBase matches here, and its text is read through TextBox.TextProperty.
        If TypeOf control Is System.Windows.Controls.Primitives.TextBoxBase Then
            Return TextBox.TextProperty
        End If

        If TypeOf control Is System.Windows.Controls.DatePicker Then
            Return DatePicker.TextProperty
        End If

        Return Nothing

    End Function
End Class
