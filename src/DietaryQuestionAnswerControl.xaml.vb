Imports System.Windows

''' <summary>
''' Lists to and through answers, and allows for choice and free form entry
''' </summary>
Partial Public Class DietaryQuestionAnswerView
    ''' <summary>
    ''' Checked once on Loaded; nothing here shows the inputs again if a DataContext arrives
    ''' later.
    ''' </summary>
    Private Sub DietaryQuestionAnswerControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Me.DataContext Is Nothing Then
            'This hack is to make sure that all questions are hidden if they don't have a datacontext (favorites)
            Me.MultipleSelectionListBox.Visibility = Windows.Visibility.Hidden
            Me.SingleSelectionListBox.Visibility = Windows.Visibility.Hidden
            Me.FreeFromTextBox.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    ''' <summary>
    ''' InitializeComponent creates the named controls that Loaded uses.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
