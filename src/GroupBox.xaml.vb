' Shows or hides a GroupBox's required-field icon according to the fields inside it. OnLoaded
' subscribes the box to the RequiredChanged routed event so that events raised within it reach
' OnRequiredChanged, which reads the raising field's IsRequired value.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class GroupBoxBase
    Inherits ResourceDictionary

    Public Sub OnLoaded(sender As Object, e As RoutedEventArgs)
        Dim ThisElement As GroupBox = TryCast(sender, GroupBox)
        ThisElement.AddHandler(RequiredFieldsElement.RequiredChangedEvent, New RoutedEventHandler(AddressOf OnRequiredChanged))
    End Sub

    Public Sub OnRequiredChanged(sender As Object, e As RoutedEventArgs)
        'only display the Required Image if the raising field is required
        e.Handled = True
        Dim ThisElement As GroupBox = TryCast(sender, GroupBox)
        If ThisElement Is Nothing Then Return
        Dim RequiredIcon As Image = GetNamedChild(Of Image)(ThisElement, "Part_RequiredIcon")
        If RequiredIcon Is Nothing Then Return
        Dim RaisingElement As UIElement = TryCast(e.Source, UIElement)

        If RaisingElement Is Nothing OrElse RequiredIcon Is Nothing Then Return

        ' The icon follows only the field that raised the latest event, not all fields in the box.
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
