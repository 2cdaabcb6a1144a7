' Gives keyboard focus to a clicked radio button through OnClick; senders that are not framework
' elements are ignored.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls

Partial Public Class RadioButtonBase
    Inherits ResourceDictionary

    Public Sub OnClick(ByVal Sender As Object, ByVal e As RoutedEventArgs)

        Dim ThisElement As FrameworkElement = TryCast(Sender, FrameworkElement)

        If ThisElement Is Nothing Then Return

        Keyboard.Focus(ThisElement)

    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

End Class
