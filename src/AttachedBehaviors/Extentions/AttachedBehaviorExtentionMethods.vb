Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports Tormevo.Clinic.View.AttachedBehaviors.Extentions

Namespace AttachedBehaviors.Extentions
Friend Module AttachedBehaviorExtentionMethods

    ''' <summary>
    ''' Shows Value as a HotkeyInputControl at the element's top-left corner. The label and adorner are
    ''' built first, so they are thrown away when no adorner layer is found.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub AttachHotkeyDispayAdorner(ByVal Element As UIElement, ByVal Value As String)
        'Create the Adorner Label

        Dim HotkeyHelpLabel = New HotkeyInputControl
        HotkeyHelpLabel.Text = Value

        'Create the Adorner
        Dim Hotkey = New AdornerHelper(Element, HotkeyHelpLabel)
        Hotkey.ContentVerticalAlignment = System.Windows.VerticalAlignment.Top
        Hotkey.ContentHorizontalAlignment = System.Windows.HorizontalAlignment.Left
        AddHandler Hotkey.Loaded, AddressOf KeyBindingHelper.OnAdornerLoad

        'Attach the Adorner
        Dim AdornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(Element)
        ' GetAdornerLayer returns Nothing when no AdornerDecorator exists above the element, so no
        ' hint is shown in that case.
        If AdornerLayer Is Nothing Then Exit Sub
        AdornerLayer.Add(Hotkey)
    End Sub

    'Removes the adorners whose content is of type T from the Element
    <System.Runtime.CompilerServices.Extension()>
    Public Sub RemoveAdornerFromElementWithContentType(Of T)(ByVal Element As UIElement)
        'Get the Adorner Layer
        Dim AdornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(Element)
        If AdornerLayer Is Nothing Then Exit Sub

        'Get the Element's Current Adorned Children
        Dim AdornerArray = AdornerLayer.GetAdorners(Element)

        ' GetAdorners returns Nothing when the element has no adorners.
        If AdornerArray Is Nothing Then Exit Sub

        If AdornerArray IsNot Nothing Then
            'Loop over the Adorner children to find the relevant AdornerHelper and verify it has the relevant content associated with it
            For Each Adorner In AdornerArray
                If TypeOf Adorner Is AdornerHelper Then
                    Dim Helper = TryCast(Adorner, AdornerHelper)
                    ' This matches on the helper's content type, not the adorner's own type. Every
                    ' matching helper on the element is handled, not just the first.
                    If TypeOf Helper.Content Is T Then
                        Helper.DisposeMe(True)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' This matches on the adorner's own type, not its content. Matching adorners that do not
    ''' implement IDisposable are skipped.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub RemoveAdornerFromElementThatCastsTo(Of T)(ByVal Element As UIElement)
        'Get the Adorner Layer
        Dim AdornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(Element)
        If AdornerLayer Is Nothing Then Exit Sub

        'Get the Element's Current Adorned Children
        Dim AdornerArray = AdornerLayer.GetAdorners(Element)

        If AdornerArray Is Nothing Then Exit Sub

        If AdornerArray IsNot Nothing Then
            'Loop over the Adorner children to find the relevant AdornerHelper and verify it has the relevant content associated with it
            For Each Adorner In AdornerArray
                If TypeOf Adorner Is T Then
                    Dim IDisposableAdorner = TryCast(Adorner, IDisposable)
                    If IDisposableAdorner IsNot Nothing Then
                        IDisposableAdorner.Dispose()
                    End If
                End If
            Next
        End If

    End Sub

End Module
End Namespace
