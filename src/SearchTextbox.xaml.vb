Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Represent a text box with Ligthing Icon, a waterMark and a reset button.
''' </summary>
Public Class SearchTextBox
    Inherits TextBox
    Public Shared ReadOnly WaterMarkProperty As DependencyProperty = DependencyProperty.Register("WaterMark", GetType(String), GetType(SearchTextBox), New PropertyMetadata(String.Empty))
    Public Shared ReadOnly SearchImageSourceProperty As DependencyProperty = DependencyProperty.Register("SearchImageSource", GetType(String), GetType(SearchTextBox), New PropertyMetadata(String.Empty))
    Public Shared ReadOnly SearchCommandProperty As DependencyProperty = DependencyProperty.Register("SearchCommand", GetType(ICommand), GetType(SearchTextBox), New PropertyMetadata(New RoutedCommand))


    '''Return or set the WaterMark text between brackets.
    Public Property WaterMark() As String
        Get
            Return GetValue(WaterMarkProperty)
        End Get
        Set(ByVal value As String)
            SetValue(WaterMarkProperty, value)
        End Set
    End Property

    Public Property SearchImageSource() As String
        Get
            Return GetValue(SearchImageSourceProperty)
        End Get
        Set(ByVal value As String)
            SetValue(SearchImageSourceProperty, value)
        End Set
    End Property

    '''Return or set the command to execute when the Search Button is click
    Public Property SearchCommand() As ICommand
        Get
            Return GetValue(SearchCommandProperty)
        End Get
        Set(ByVal value As ICommand)
            SetValue(SearchCommandProperty, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' TextBox pushes its Text binding on LostFocus by default, so the source is updated here.
    ''' Otherwise the command would run against the previous text.
    ''' </summary>
    Private Sub SearchTextBox_OnKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Return OrElse e.Key = Key.Return Then
            '' Force the source data and run our command
            Me.GetBindingExpression(TextProperty)?.UpdateSource()

            ' No parameter is passed; the command reads the search text from the bound source
            ' that was just updated.
            SearchCommand.Execute(Nothing)
            ' Marks Enter handled so no later handler on the route acts on it.
            e.Handled = True
        End If
    End Sub
End Class
