''' Stand-in for the System.Windows.Interactivity triggers and actions: TriggerBase, EventTrigger, TriggerAction,
''' InvokeCommandAction and their collections. An EventTrigger subscribes to the named event of its element and
''' invokes its actions each time the event is raised.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup

Namespace System.Windows.Interactivity

    ''' <summary>Base of triggers: holds the actions to run and attaches them with itself.</summary>
    <ContentProperty("Actions")>
    Public MustInherit Class TriggerBase
        Inherits AttachedObject

#Region "Fields"
        Private Shared ReadOnly ActionsPropertyKey As DependencyPropertyKey =
            DependencyProperty.RegisterReadOnly("Actions", GetType(TriggerActionCollection), GetType(TriggerBase), New FrameworkPropertyMetadata(Nothing))
        Public Shared ReadOnly ActionsProperty As DependencyProperty = ActionsPropertyKey.DependencyProperty
#End Region

#Region "Constructor"
        Friend Sub New()
            MyBase.New(GetType(DependencyObject))
            SetValue(ActionsPropertyKey, New TriggerActionCollection())
        End Sub
#End Region

#Region "Properties"
        ''' <summary>The actions run when the trigger fires.</summary>
        Public ReadOnly Property Actions As TriggerActionCollection
            Get
                Return DirectCast(GetValue(ActionsProperty), TriggerActionCollection)
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>Runs every action with the given parameter.</summary>
        Protected Sub InvokeActions(parameter As Object)
            For Each action As TriggerAction In Actions.ToArray()
                action.CallInvoke(parameter)
            Next
        End Sub

        Protected Overrides Sub OnAttached()
            Actions.Attach(AssociatedObject)
        End Sub

        Protected Overrides Sub OnDetaching()
            Actions.Detach()
        End Sub
#End Region

    End Class

    ''' <summary>Fires when the associated element raises the event named by EventName (routed or CLR event).</summary>
    Public Class EventTrigger
        Inherits TriggerBase

#Region "Fields"
        Public Shared ReadOnly EventNameProperty As DependencyProperty =
            DependencyProperty.Register("EventName", GetType(String), GetType(EventTrigger), New FrameworkPropertyMetadata("Loaded", AddressOf OnEventNameChanged))

        Private m_HookedEvent As EventInfo
        Private m_HookedSource As Object
        Private m_Handler As [Delegate]
#End Region

#Region "Properties"
        Public Property EventName As String
            Get
                Return DirectCast(GetValue(EventNameProperty), String)
            End Get
            Set(value As String)
                SetValue(EventNameProperty, value)
            End Set
        End Property
#End Region

#Region "Methods"
        Private Shared Sub OnEventNameChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim trigger As EventTrigger = DirectCast(d, EventTrigger)
            If trigger.AssociatedObject IsNot Nothing Then
                trigger.UnhookEvent()
                trigger.HookEvent()
            End If
        End Sub

        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()
            HookEvent()
        End Sub

        Protected Overrides Sub OnDetaching()
            UnhookEvent()
            MyBase.OnDetaching()
        End Sub

        ''' <summary>Subscribes OnEvent to the named event of the element; a handler type whose parameters derive
        ''' from (Object, EventArgs) binds to OnEvent directly.</summary>
        Private Sub HookEvent()
            Dim source As Object = AssociatedObject
            If source Is Nothing OrElse String.IsNullOrEmpty(EventName) Then Return
            Dim info As EventInfo = source.GetType().GetEvent(EventName)
            If info Is Nothing Then Throw New ArgumentException(String.Format("{0} has no event named {1}.", source.GetType().Name, EventName))
            Dim method As MethodInfo = GetType(EventTrigger).GetMethod("OnEvent", BindingFlags.Instance Or BindingFlags.NonPublic)
            m_Handler = [Delegate].CreateDelegate(info.EventHandlerType, Me, method)
            info.AddEventHandler(source, m_Handler)
            m_HookedEvent = info
            m_HookedSource = source
        End Sub

        Private Sub UnhookEvent()
            If m_HookedEvent IsNot Nothing Then m_HookedEvent.RemoveEventHandler(m_HookedSource, m_Handler)
            m_HookedEvent = Nothing
            m_HookedSource = Nothing
            m_Handler = Nothing
        End Sub

        ''' <summary>Runs the actions with the event's arguments.</summary>
        Private Sub OnEvent(sender As Object, e As EventArgs)
            InvokeActions(e)
        End Sub
#End Region

    End Class

    ''' <summary>Base of actions: run by their trigger through Invoke (attach and detach are AttachedObject's).</summary>
    Public MustInherit Class TriggerAction
        Inherits AttachedObject

        Friend Sub New(associatedType As Type)
            MyBase.New(associatedType)
        End Sub

        ''' <summary>The action's work; parameter is what the trigger passes (the event arguments for EventTrigger).</summary>
        Protected MustOverride Sub Invoke(parameter As Object)

        Friend Sub CallInvoke(parameter As Object)
            If AssociatedObject IsNot Nothing Then Invoke(parameter)
        End Sub

    End Class

    ''' <summary>An action for elements of type T.</summary>
    Public MustInherit Class TriggerAction(Of T As DependencyObject)
        Inherits TriggerAction

        Protected Sub New()
            MyBase.New(GetType(T))
        End Sub

        Protected Shadows ReadOnly Property AssociatedObject As T
            Get
                Return DirectCast(MyBase.AssociatedObject, T)
            End Get
        End Property
    End Class

    ''' <summary>Runs Command when its trigger fires, if the command can execute.</summary>
    Public NotInheritable Class InvokeCommandAction
        Inherits TriggerAction(Of DependencyObject)

#Region "Fields"
        Public Shared ReadOnly CommandProperty As DependencyProperty =
            DependencyProperty.Register("Command", GetType(ICommand), GetType(InvokeCommandAction), Nothing)
#End Region

#Region "Properties"
        Public Property Command As ICommand
            Get
                Return DirectCast(GetValue(CommandProperty), ICommand)
            End Get
            Set(value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property
#End Region

#Region "Methods"
        Protected Overrides Sub Invoke(parameter As Object)
            Dim cmd As ICommand = Command
            If cmd IsNot Nothing AndAlso cmd.CanExecute(Nothing) Then cmd.Execute(Nothing)
        End Sub
#End Region

    End Class

    ''' <summary>The triggers of one element (Interaction.GetTriggers).</summary>
    Public NotInheritable Class TriggerCollection
        Inherits AttachableCollection(Of TriggerBase)

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>The actions of one trigger.</summary>
    Public Class TriggerActionCollection
        Inherits AttachableCollection(Of TriggerAction)

        Friend Sub New()
        End Sub
    End Class

End Namespace
