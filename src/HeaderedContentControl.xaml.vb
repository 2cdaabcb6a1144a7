' Toggles the required-field icon in a HeaderedContentControl's template. OnLoaded subscribes the
' control to RequiredChanged, and each time an element beneath it raises that event,
' OnRequiredChanged shows the icon when that element's IsRequired attached value is true and
' collapses it otherwise.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class HeaderedContentControlBase
    Inherits ResourceDictionary

    Public Sub OnLoaded(sender As Object, e As EventArgs)
        Dim ThisElement As HeaderedContentControl = TryCast(sender, HeaderedContentControl)
        ThisElement.AddHandler(RequiredFieldsElement.RequiredChangedEvent, New RoutedEventHandler(AddressOf OnRequiredChanged))
    End Sub

    Public Sub OnRequiredChanged(sender As Object, e As RoutedEventArgs)
        'only display the Required Image if the raising field is required
        e.Handled = True
        Dim ThisElement As HeaderedContentControl = TryCast(sender, HeaderedContentControl)
        If ThisElement Is Nothing Then Return
        Dim RequiredIcon As Image = GetNamedChild(Of Image)(ThisElement, "Part_RequiredIcon")
        If RequiredIcon Is Nothing Then Return
        Dim RaisingElement As UIElement = TryCast(e.Source, UIElement)

        If RaisingElement Is Nothing OrElse RequiredIcon Is Nothing Then Return

        ' The icon reflects just this event's source, not a tally of every field inside.
        If CBool(RaisingElement.GetValue(RequiredFields.IsRequiredProperty)) = True Then
            RequiredIcon.Visibility = Windows.Visibility.Visible
        Else
            RequiredIcon.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

End Class
