Imports System.Reflection
Imports System.Windows.Controls.Primitives

Namespace Tormevo.Framework.View.Behaviors

    ''' <summary>
    ''' A section of a view whose user changes reach its data context: when a value inside the
    ''' content changes (text, selection, check box), the method named by MethodName is called on
    ''' the DataContext, with the new value when the method takes one parameter. EventName names the
    ''' routed event to receive when a routed event of that name exists (TextChanged,
    ''' SelectionChanged, Checked...); otherwise every value change inside is received.
    ''' </summary>
    Public Class Receptor
        Inherits ContentControl

#Region "Dependency properties"
        Public Shared ReadOnly EventNameProperty As DependencyProperty = DependencyProperty.Register("EventName", GetType(String), GetType(Receptor))
        Public Shared ReadOnly MethodNameProperty As DependencyProperty = DependencyProperty.Register("MethodName", GetType(String), GetType(Receptor))

        Public Property EventName As String
            Get
                Return CStr(GetValue(EventNameProperty))
            End Get
            Set(value As String)
                SetValue(EventNameProperty, value)
            End Set
        End Property

        Public Property MethodName As String
            Get
                Return CStr(GetValue(MethodNameProperty))
            End Get
            Set(value As String)
                SetValue(MethodNameProperty, value)
            End Set
        End Property
#End Region

        Private Shared ReadOnly s_ChangeEvents As RoutedEvent() = {TextBoxBase.TextChangedEvent, Selector.SelectionChangedEvent, ToggleButton.CheckedEvent, ToggleButton.UncheckedEvent}

        Public Sub New()
            For Each changeEvent As RoutedEvent In s_ChangeEvents
                [AddHandler](changeEvent, New RoutedEventHandler(AddressOf OnContentChanged), True)
            Next
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Passes a change made inside the loaded section to the data context's method.
        ''' </summary>
        Private Sub OnContentChanged(sender As Object, e As RoutedEventArgs)
            If Not IsLoaded OrElse DataContext Is Nothing OrElse String.IsNullOrEmpty(MethodName) Then Return
            Dim named As RoutedEvent() = EventManager.GetRoutedEvents().Where(Function(r) r.Name = EventName).ToArray()
            If named.Length > 0 AndAlso Not named.Contains(e.RoutedEvent) Then Return
            Dim method As MethodInfo = DataContext.GetType().GetMethods().FirstOrDefault(Function(m) m.Name = MethodName AndAlso m.GetParameters().Length <= 1)
            If method Is Nothing Then Return
            ' A TextBox passes its text on at lost focus; the method must see what was typed.
            Dim typed As BindingExpression = If(TypeOf e.OriginalSource Is TextBox, DirectCast(e.OriginalSource, TextBox).GetBindingExpression(TextBox.TextProperty), Nothing)
            If typed IsNot Nothing Then typed.UpdateSource()
            If method.GetParameters().Length = 0 Then
                method.Invoke(DataContext, Nothing)
            Else
                method.Invoke(DataContext, {ChangedValue(e.OriginalSource)})
            End If
        End Sub

        ''' <summary>The value the user changed: selected value, text or check state.</summary>
        Private Shared Function ChangedValue(source As Object) As Object
            If TypeOf source Is Selector Then Return DirectCast(source, Selector).SelectedValue
            If TypeOf source Is TextBox Then Return DirectCast(source, TextBox).Text
            If TypeOf source Is ToggleButton Then Return DirectCast(source, ToggleButton).IsChecked
            Return Nothing
        End Function
#End Region

    End Class

End Namespace
