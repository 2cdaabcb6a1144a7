' Provides two attached properties that report a RichTextBox's live caret. The getters ignore
' stored values and return either CaretPosition itself or its symbol offset from the document
' start. Setting either property on a box that is not yet loaded hooks Loaded. Loaded in turn
' hooks TextChanged, and each text change writes the current caret back into TextCaretPosition.
' Every subscription is removed before it is added, so repeated changes or reloads leave one
' handler each.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class RichTextBoxBehaviors

    Public Shared ReadOnly TextCaretOffsetProperty As DependencyProperty = _
    DependencyProperty.RegisterAttached( _
        "TextCaretOffset", _
        GetType(Integer), _
        GetType(RichTextBoxBehaviors), _
        New FrameworkPropertyMetadata( _
            0, _
            AddressOf OnTextCaretOffsetChanged))

    Public Shared ReadOnly TextCaretPositionProperty As DependencyProperty = _
    DependencyProperty.RegisterAttached( _
        "TextCaretPosition", _
        GetType(System.Windows.Documents.TextPointer), _
        GetType(RichTextBoxBehaviors), _
        New FrameworkPropertyMetadata( _
            Nothing, _
            AddressOf OnTextCaretPostionChanged))

    ''' <summary>
    ''' One shared delegate instance serves both RemoveHandler and AddHandler on TextChanged, so
    ''' each removal matches an earlier addition.
    ''' </summary>
    Private Shared ReadOnly CaretTextChangedHandler As TextChangedEventHandler = _
        AddressOf OnCaretRichTextboxTextChanged

    'Getters Setters
    Public Shared Function GetTextCaretPosition( _
    ByVal element As DependencyObject) As TextPointer
        Dim rtb As RichTextBox = TryCast(element, RichTextBox)

        If rtb Is Nothing Then
            Return Nothing
        Else
            ' The stored value is ignored. The result is the current caret position.
            Return rtb.CaretPosition
        End If

    End Function

    Public Shared Function GetTextCaretOffset( _
    ByVal element As DependencyObject) As Integer
        Dim rtb As RichTextBox = TryCast(element, RichTextBox)

        If rtb Is Nothing Then
            Return 0
        Else
            ' Measured forward from ContentStart to the caret.
            Return rtb.Document.ContentStart.GetOffsetToPosition( _
                rtb.CaretPosition)
        End If

    End Function

    Public Shared Sub SetTextCaretOffset( _
    ByVal element As DependencyObject, _
    ByVal value As Integer)
        element.SetValue(TextCaretOffsetProperty, value)
    End Sub

    Public Shared Sub SetTextCaretPosition( _
    ByVal element As DependencyObject, _
    ByVal value As TextPointer)
        element.SetValue(TextCaretPositionProperty, value)
    End Sub

    'Property Change Event Handlers
    Public Shared Sub OnTextCaretPostionChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim rtb As RichTextBox = TryCast(d, RichTextBox)

        If rtb Is Nothing Then
            Return
        End If
        ' Only an unloaded box gets hooked. When the property is first set after the box has
        ' loaded, neither Loaded nor TextChanged gets a handler from here.
        If rtb.IsLoaded = False Then
            ' Removing first stops a box whose properties change several times before loading from
            ' collecting duplicate Loaded handlers.
            RemoveHandler rtb.Loaded, New RoutedEventHandler( _
                AddressOf OnCaretRichTextboxLoaded)
            AddHandler rtb.Loaded, New RoutedEventHandler( _
                AddressOf OnCaretRichTextboxLoaded)
        End If

    End Sub

    Public Shared Sub OnTextCaretOffsetChanged( _
        ByVal d As System.Windows.DependencyObject, _
        ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        Dim rtb As RichTextBox = TryCast(d, RichTextBox)

        If rtb Is Nothing Then
            Return
        End If


        If rtb.IsLoaded = False Then
            RemoveHandler rtb.Loaded, New RoutedEventHandler( _
                AddressOf OnCaretRichTextboxLoaded)
            AddHandler rtb.Loaded, New RoutedEventHandler( _
                AddressOf OnCaretRichTextboxLoaded)
        End If


    End Sub

    'Event Handlers
    Public Shared Sub OnCaretRichTextboxLoaded( _
    ByVal sender As Object, _
    ByVal e As System.Windows.RoutedEventArgs)
        Dim rtb As RichTextBox = TryCast(sender, RichTextBox)

        If rtb Is Nothing Then
            Return
        End If

        ' This runs on each Loaded, including a reload after the box leaves and re-enters the
        ' tree. The remove-then-add pair keeps exactly one TextChanged handler.
        RemoveHandler rtb.TextChanged, CaretTextChangedHandler
        AddHandler rtb.TextChanged, CaretTextChangedHandler

    End Sub


    Public Shared Sub OnCaretRichTextboxTextChanged( _
    ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim rtb As RichTextBox = TryCast(sender, RichTextBox)

        If rtb Is Nothing Then
            Return
        End If

        ' Writing the position raises OnTextCaretPostionChanged, which does nothing further once
        ' the box is loaded, so this update does not loop.
        RichTextBoxBehaviors.SetTextCaretPosition(rtb, rtb.CaretPosition)
    End Sub
End Class
