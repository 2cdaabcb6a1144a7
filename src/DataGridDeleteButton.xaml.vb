' Lets a button inside a DataGrid row delete that row. Clicking the button runs its command, which
' raises the bubbling DeleteRow routed event; DataGridDeleteRowBehavior, attached to the grid,
' catches it and runs a ConfirmDeleteCommand with the button's data item. That command selects the
' row that holds the button and then executes ApplicationCommands.Delete from the button, so the
' grid's own Delete handling acts on that row. MethodArgument holds one bindable value as a
' Freezable.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports System.Windows.Media
Imports Tormevo.Framework

Public Class DataGridDeleteButton
    Inherits Button

    ''' <summary>
    ''' Delete and CanDelete are handed to a PassthroughCommand as its callbacks, so a click raises
    ''' DeleteRow instead of deleting anything directly.
    ''' </summary>
    Public Sub New()
        Dim aPassThroughCommand As New PassthroughCommand
        aPassThroughCommand.ExecutionCallback = AddressOf Delete
        aPassThroughCommand.CanExecutePredicate = AddressOf CanDelete
        Command = aPassThroughCommand
        AddHandler Me.DataContextChanged, AddressOf onDataContextChanged
    End Sub

    Public Custom Event DeleteRow As RoutedEventHandler
        AddHandler(ByVal value As RoutedEventHandler)
            Me.AddHandler(DeleteRowEvent, value)
        End AddHandler
        RemoveHandler(ByVal value As RoutedEventHandler)
            Me.RemoveHandler(DeleteRowEvent, value)
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, _
            ByVal e As RoutedEventArgs)
            Me.RaiseEvent(e)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' The event bubbles, so it climbs from the button through its row to the DataGrid, where the
    ''' behavior listens.
    ''' </summary>
    Public Shared ReadOnly DeleteRowEvent As RoutedEvent = _
        EventManager.RegisterRoutedEvent("DeleteRow", RoutingStrategy.Bubble, _
        GetType(RoutedEventHandler), GetType(DataGridDeleteButton))

    ''' <summary>
    ''' Keeps CommandParameter equal to the row's data item whenever the DataContext changes, so the
    ''' command receives the item the button belongs to.
    ''' </summary>
    Private Sub onDataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
        CommandParameter = DataContext
    End Sub

    Public Sub Delete(ByVal value As Object)
        Me.RaiseEvent(New RoutedEventArgs(DeleteRowEvent, Me))
    End Sub

    ''' <summary>
    ''' The button is enabled only while ApplicationCommands.Delete can execute with the button as
    ''' target, a query that routes up through the row and the grid.
    ''' </summary>
    Public Function CanDelete(ByVal value As Object) As Boolean
        Return ApplicationCommands.Delete.CanExecute(value, Me)
    End Function
End Class

Public Class DataGridDeleteRowBehavior
    Inherits Behavior(Of DataGrid)

    Public Shared ReadOnly DeleteCommandProperty As DependencyProperty = _
DependencyProperty.Register("DeleteCommand", GetType(ICallbackCommand), _
                       GetType(DataGridDeleteRowBehavior), _
                        New PropertyMetadata(Nothing))

    Public Sub New()
        DeleteCommand = New ConfirmDeleteCommand
    End Sub
    Public Property DeleteCommand() As ICallbackCommand
        Get
            Return CType(Me.GetValue(DeleteCommandProperty), ICallbackCommand)
        End Get
        Set(ByVal value As ICallbackCommand)
            SetValue(DeleteCommandProperty, value)
        End Set
    End Property

    Public Sub OnDeleteRowEvent(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If DeleteCommand Is Nothing Then
            DeleteCommand = New ConfirmDeleteCommand
        End If
        ' The cast requires DeleteCommand to be a ConfirmDeleteCommand, which needs the button as
        ' SourceElement to find the row and to target Delete; the button's DataContext is the row
        ' item passed on.
        CType(DeleteCommand, ConfirmDeleteCommand).SourceElement = CType(e.OriginalSource, IInputElement)
        DeleteCommand.Execute(CType(e.OriginalSource, FrameworkElement).DataContext)

    End Sub

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        ' The handler sits on the grid, so DeleteRow events from a button in any row reach it;
        ' OnDetaching removes an equal delegate.
        AssociatedObject.AddHandler(DataGridDeleteButton.DeleteRowEvent, New RoutedEventHandler(AddressOf OnDeleteRowEvent))
    End Sub

    Protected Overrides Sub OnDetaching()
        AssociatedObject.RemoveHandler(DataGridDeleteButton.DeleteRowEvent, New RoutedEventHandler(AddressOf OnDeleteRowEvent))
        MyBase.OnDetaching()
    End Sub
End Class

Public Class DataGridTextCell
    Inherits DataGridCell

End Class

Public Class ConfirmDeleteCommand
    Inherits Freezable
    Implements ICallbackCommand

    Private m_Parameter As Object
    Private m_Source As IInputElement
    Public Property SourceElement() As IInputElement
        Get
            Return m_Source
        End Get
        Set(ByVal value As IInputElement)
            m_Source = value
        End Set
    End Property


    Private Property Parameter() As Object
        Get
            Return m_Parameter
        End Get
        Set(value As Object)
            m_Parameter = value
        End Set
    End Property


    Private m_DeleteExecuted As Action(Of Object)
    Public Property ExecutionCallback() As Action(Of Object) Implements ICallbackCommand.ExecutionCallback
        Get
            Return m_DeleteExecuted
        End Get
        Set(value As Action(Of Object))
            m_DeleteExecuted = value
        End Set
    End Property


    Public Shadows Event CanExecuteChanged(ByVal sender As Object, e As System.EventArgs) Implements ICallbackCommand.CanExecuteChanged

    ''' <summary>
    ''' Ignores its argument and checks the stored parameter, so Execute must store the parameter
    ''' before calling this.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICallbackCommand.CanExecute
        Return ApplicationCommands.Delete.CanExecute(m_Parameter, SourceElement)
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements ICallbackCommand.Execute
        Me.Parameter = parameter
        If CanExecute(parameter) Then
            If m_DeleteExecuted Is Nothing Then
                ConfirmationCallback(parameter)
            Else
                ExecutionCallback.Invoke(parameter)
            End If
        End If
    End Sub

    Public Sub ConfirmationCallback(ByVal value As Object) Implements ICallbackCommand.ConfirmationCallback
        ' Parameter is Nothing only when nothing was stored or Execute received Nothing. It is
        ' then replaced by value, or by a plain Object, so Delete gets a non-null parameter.
        If Parameter Is Nothing Then
            If value Is Nothing Then
                Parameter = New Object
            Else
                Parameter = value
            End If
        End If
        ' The enclosing row is selected before Delete runs, because the grid acts on its selected
        ' rows; if no DataGridRow ancestor is found, nothing is selected and Delete still runs.
        Dim aDataGridRow As Controls.DataGridRow = TryCast(SourceElement, Media.Visual).GetVisualParent(Of DataGridRow)()
        If Not aDataGridRow Is Nothing Then
            aDataGridRow.IsSelected = True
            RaiseEvent CanExecuteChanged(Parameter, EventArgs.Empty)
        End If
        ApplicationCommands.Delete.Execute(Parameter, SourceElement)
    End Sub

    ''' <summary>
    ''' Freezable needs this factory for cloning; it returns an empty instance.
    ''' </summary>
    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New ConfirmDeleteCommand
    End Function
End Class

Public Class MethodArgument
    Inherits Freezable

    ''' <summary>
    ''' A dependency property, so Value can be the target of a binding.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = _
            DependencyProperty.Register("Value", GetType(Object), GetType(MethodArgument))
    Public Property Value() As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New MethodArgument
    End Function
End Class
