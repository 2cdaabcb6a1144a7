''' <summary>
''' A rich text box that holds plain text: Text is shown in the box and what is typed comes back
''' to Text. Raises RichTextBoxLoaded and RichTextBoxTextChanged for its box.
''' </summary>
Public Class RichTextEditor
    Inherits ContentControl

#Region "Fields"
    ''' <summary>
    ''' Each editor creates one box and makes it its only content. Text, IsReadOnly and both routed
    ''' events all work through this instance.
    ''' </summary>
    Private ReadOnly m_RichTextBox As New RichTextBox()
#End Region

#Region "Dependency Properties"
    ''' <summary>
    ''' Binds two-way by default, so text typed in the box reaches the bound source through
    ''' OnRichTextBoxTextChanged without the binding naming a mode. The default is an empty string,
    ''' not Nothing.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(RichTextEditor), New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnTextChanged))
    ''' <summary>
    ''' The editor keeps no read-only state of its own: OnIsReadOnlyChanged copies each new value
    ''' onto the inner box.
    ''' </summary>
    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(RichTextEditor), New FrameworkPropertyMetadata(False, AddressOf OnIsReadOnlyChanged))
    Public Shared ReadOnly RichTextBoxLoadedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("RichTextBoxLoaded", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(RichTextEditor))
    Public Shared ReadOnly RichTextBoxTextChangedEvent As RoutedEvent = EventManager.RegisterRoutedEvent("RichTextBoxTextChanged", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(RichTextEditor))

    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property IsReadOnly As Boolean
        Get
            Return CBool(GetValue(IsReadOnlyProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Public Custom Event RichTextBoxLoaded As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](RichTextBoxLoadedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](RichTextBoxLoadedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    Public Custom Event RichTextBoxTextChanged As RoutedEventHandler
        AddHandler(value As RoutedEventHandler)
            [AddHandler](RichTextBoxTextChangedEvent, value)
        End AddHandler
        RemoveHandler(value As RoutedEventHandler)
            [RemoveHandler](RichTextBoxTextChangedEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As RoutedEventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event
#End Region

#Region "Constructors"
    Public Sub New()
        Content = m_RichTextBox
        ' The box's Loaded is raised again as a bubbling event whose source is the editor, so
        ' handlers up the tree see the editor rather than the inner box.
        AddHandler m_RichTextBox.Loaded, Sub(s, e) [RaiseEvent](New RoutedEventArgs(RichTextBoxLoadedEvent, Me))
        ' Typing in the box flows back to Text through this handler. Setting Text from outside
        ' flows into the box through OnTextChanged.
        AddHandler m_RichTextBox.TextChanged, AddressOf OnRichTextBoxTextChanged
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property RichTextBox As RichTextBox
        Get
            Return m_RichTextBox
        End Get
    End Property
#End Region

#Region "Methods"
    Private Shared Sub OnTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' A Nothing value compares as an empty string. Setting Text to Nothing while the box is
        ' empty therefore leaves the document untouched.
        Dim box As RichTextBox = CType(d, RichTextEditor).m_RichTextBox
        ' Text that came from the box is already there; putting it back would move the caret.
        If GetPlainText(box) <> If(CStr(e.NewValue), String.Empty) Then SetPlainText(box, CStr(e.NewValue))
    End Sub

    Private Shared Sub OnIsReadOnlyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, RichTextEditor).m_RichTextBox.IsReadOnly = CBool(e.NewValue)
    End Sub

    ''' <summary>
    ''' Text is set before the event is raised, so handlers of RichTextBoxTextChanged read the
    ''' updated Text. Setting Text here runs OnTextChanged, which finds the same text and leaves the
    ''' box alone.
    ''' </summary>
    Private Sub OnRichTextBoxTextChanged(sender As Object, e As TextChangedEventArgs)
        Text = GetPlainText(m_RichTextBox)
        [RaiseEvent](New RoutedEventArgs(RichTextBoxTextChangedEvent, Me))
    End Sub

    ''' <summary>The text of the box, without the line break that ends its last paragraph.</summary>
    Public Shared Function GetPlainText(box As RichTextBox) As String
        ' TrimEnd drops every trailing carriage return and line feed, not only the paragraph's
        ' own. For example, a box ending in "abc" and two typed blank lines gives "abc".
        Return New TextRange(box.Document.ContentStart, box.Document.ContentEnd).Text.TrimEnd(ControlChars.Cr, ControlChars.Lf)
    End Function

    ''' <summary>Replaces the box's content with the text.</summary>
    Public Shared Sub SetPlainText(box As RichTextBox, text As String)
        ' The whole document is replaced by one paragraph with one run, so any formatting in the
        ' box is lost. Nothing gives an empty paragraph.
        box.Document = New FlowDocument(New Paragraph(New Run(If(text, String.Empty))))
    End Sub
#End Region

End Class
