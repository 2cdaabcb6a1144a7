Imports System.Windows.Interactivity

Namespace Tormevo.Framework.ViewModels.Behaviors

    ''' <summary>
    ''' A trigger action that runs its command with the command argument (not the event's arguments),
    ''' when the command allows it.
    ''' </summary>
    Public Class FunctionalRelayCommand
        Inherits TriggerAction(Of DependencyObject)

#Region "Dependency Properties"
        Public Shared ReadOnly CommandProperty As DependencyProperty =
            DependencyProperty.Register("Command", GetType(ICommand), GetType(FunctionalRelayCommand))

        Public Shared ReadOnly CommandArgumentProperty As DependencyProperty =
            DependencyProperty.Register("CommandArgument", GetType(Object), GetType(FunctionalRelayCommand))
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

        Public Property CommandArgument As Object
            Get
                Return GetValue(CommandArgumentProperty)
            End Get
            Set(value As Object)
                SetValue(CommandArgumentProperty, value)
            End Set
        End Property
#End Region

#Region "Methods"
        Protected Overrides Sub Invoke(parameter As Object)
            Dim toRun As ICommand = Command
            If toRun IsNot Nothing AndAlso toRun.CanExecute(CommandArgument) Then toRun.Execute(CommandArgument)
        End Sub
#End Region

    End Class

End Namespace
