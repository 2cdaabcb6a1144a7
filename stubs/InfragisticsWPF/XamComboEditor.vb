''' Stand-in for the Infragistics XamComboEditor (Infragistics.Windows.Editors): a ComboBox with the editor's
''' properties that the views set. ValueMemberPath feeds SelectedValuePath, typed text selects the first item whose
''' display text starts with or contains it (AutoComboFilterMode), IsReadOnly blocks changes, Delete clears the
''' selection when AllowSelectionSourceClear is set, DisabledStateBorderBrush is the border while disabled and
''' TextAlignment aligns the content. DropDownStyle, DropDownButtonDisplayMode and AutoSuggestFilterMode are kept
''' for styles and templates to read.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Infragistics.Windows.Editors

    ''' <summary>How typed text is matched against the items' display text.</summary>
    Public Enum FilterMode
        StartsWith
        Contains
    End Enum

    ''' <summary>When the drop-down button is shown.</summary>
    Public Enum DropDownButtonDisplayMode
        Always
        OnMouseOverOrInFocus
        Never
    End Enum

    ''' <summary>A combo editor over ItemsSource showing DisplayMemberPath and selecting by ValueMemberPath.</summary>
    Public Class XamComboEditor
        Inherits ComboBox

#Region "Fields"
        Public Shared ReadOnly ValueMemberPathProperty As DependencyProperty =
            DependencyProperty.Register("ValueMemberPath", GetType(String), GetType(XamComboEditor), New PropertyMetadata(Nothing, AddressOf OnValueMemberPathChanged))
        Public Shared ReadOnly AllowSelectionSourceClearProperty As DependencyProperty =
            DependencyProperty.Register("AllowSelectionSourceClear", GetType(Boolean), GetType(XamComboEditor), New PropertyMetadata(True))
        Public Shared ReadOnly AutoComboFilterModeProperty As DependencyProperty =
            DependencyProperty.Register("AutoComboFilterMode", GetType(FilterMode), GetType(XamComboEditor), New PropertyMetadata(FilterMode.StartsWith))
        Public Shared ReadOnly AutoSuggestFilterModeProperty As DependencyProperty =
            DependencyProperty.Register("AutoSuggestFilterMode", GetType(FilterMode), GetType(XamComboEditor), New PropertyMetadata(FilterMode.StartsWith))
        Public Shared ReadOnly DisabledStateBorderBrushProperty As DependencyProperty =
            DependencyProperty.Register("DisabledStateBorderBrush", GetType(Brush), GetType(XamComboEditor), New PropertyMetadata(Nothing))
        ''' <summary>
        ''' This stub only stores the mode, and nothing here shows or hides a button by it, unlike
        ''' the Infragistics editor, which uses it to decide when its drop-down button appears.
        ''' </summary>
        Public Shared ReadOnly DropDownButtonDisplayModeProperty As DependencyProperty =
            DependencyProperty.Register("DropDownButtonDisplayMode", GetType(DropDownButtonDisplayMode), GetType(XamComboEditor), New PropertyMetadata(DropDownButtonDisplayMode.Always))
        Public Shared ReadOnly DropDownStyleProperty As DependencyProperty =
            DependencyProperty.Register("DropDownStyle", GetType(Style), GetType(XamComboEditor), New PropertyMetadata(Nothing))
        Public Shared ReadOnly TextAlignmentProperty As DependencyProperty =
            DependencyProperty.Register("TextAlignment", GetType(TextAlignment), GetType(XamComboEditor), New PropertyMetadata(TextAlignment.Left, AddressOf OnTextAlignmentChanged))

        ''' <summary>Text typed within a second, for the search.</summary>
        Private m_SearchText As String = ""
        Private m_LastInput As DateTime
        ''' <summary>The border brush to put back when the editor is enabled again.</summary>
        Private m_EnabledBorderBrush As Brush
#End Region

#Region "Constructor"
        Public Sub New()
            AddHandler IsEnabledChanged, AddressOf OnIsEnabledChanged
        End Sub
#End Region

#Region "Properties"
        Public Property ValueMemberPath As String
            Get
                Return DirectCast(GetValue(ValueMemberPathProperty), String)
            End Get
            Set(value As String)
                SetValue(ValueMemberPathProperty, value)
            End Set
        End Property

        Public Property AllowSelectionSourceClear As Boolean
            Get
                Return CBool(GetValue(AllowSelectionSourceClearProperty))
            End Get
            Set(value As Boolean)
                SetValue(AllowSelectionSourceClearProperty, value)
            End Set
        End Property

        Public Property AutoComboFilterMode As FilterMode
            Get
                Return DirectCast(GetValue(AutoComboFilterModeProperty), FilterMode)
            End Get
            Set(value As FilterMode)
                SetValue(AutoComboFilterModeProperty, value)
            End Set
        End Property

        Public Property AutoSuggestFilterMode As FilterMode
            Get
                Return DirectCast(GetValue(AutoSuggestFilterModeProperty), FilterMode)
            End Get
            Set(value As FilterMode)
                SetValue(AutoSuggestFilterModeProperty, value)
            End Set
        End Property

        Public Property DisabledStateBorderBrush As Brush
            Get
                Return DirectCast(GetValue(DisabledStateBorderBrushProperty), Brush)
            End Get
            Set(value As Brush)
                SetValue(DisabledStateBorderBrushProperty, value)
            End Set
        End Property

        Public Property DropDownButtonDisplayMode As DropDownButtonDisplayMode
            Get
                Return DirectCast(GetValue(DropDownButtonDisplayModeProperty), DropDownButtonDisplayMode)
            End Get
            Set(value As DropDownButtonDisplayMode)
                SetValue(DropDownButtonDisplayModeProperty, value)
            End Set
        End Property

        Public Property DropDownStyle As Style
            Get
                Return DirectCast(GetValue(DropDownStyleProperty), Style)
            End Get
            Set(value As Style)
                SetValue(DropDownStyleProperty, value)
            End Set
        End Property

        Public Property TextAlignment As TextAlignment
            Get
                Return DirectCast(GetValue(TextAlignmentProperty), TextAlignment)
            End Get
            Set(value As TextAlignment)
                SetValue(TextAlignmentProperty, value)
            End Set
        End Property
#End Region

#Region "Property callbacks"
        Private Shared Sub OnValueMemberPathChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            DirectCast(d, XamComboEditor).SelectedValuePath = DirectCast(e.NewValue, String)
        End Sub

        Private Shared Sub OnTextAlignmentChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim alignment As HorizontalAlignment
            Select Case DirectCast(e.NewValue, TextAlignment)
                Case TextAlignment.Right : alignment = HorizontalAlignment.Right
                Case TextAlignment.Center : alignment = HorizontalAlignment.Center
                Case TextAlignment.Justify : alignment = HorizontalAlignment.Stretch
                Case Else : alignment = HorizontalAlignment.Left
            End Select
            DirectCast(d, XamComboEditor).HorizontalContentAlignment = alignment
        End Sub

        Private Sub OnIsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            If DisabledStateBorderBrush Is Nothing Then Return
            If IsEnabled Then
                SetCurrentValue(BorderBrushProperty, m_EnabledBorderBrush)
            Else
                m_EnabledBorderBrush = BorderBrush
                SetCurrentValue(BorderBrushProperty, DisabledStateBorderBrush)
            End If
        End Sub
#End Region

#Region "Input"
        ''' <summary>A read-only editor does not open or change its selection.</summary>
        Protected Overrides Sub OnPreviewMouseDown(e As MouseButtonEventArgs)
            If IsReadOnly Then
                Focus()
                e.Handled = True
                Return
            End If
            MyBase.OnPreviewMouseDown(e)
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            If IsReadOnly AndAlso e.Key <> Key.Tab Then
                e.Handled = True
                Return
            End If
            If AllowSelectionSourceClear AndAlso (e.Key = Key.Delete OrElse e.Key = Key.Back) AndAlso Not IsEditable Then
                SelectedIndex = -1
                e.Handled = True
                Return
            End If
            MyBase.OnPreviewKeyDown(e)
        End Sub

        ''' <summary>Selects the first item whose display text matches the text typed so far.</summary>
        Protected Overrides Sub OnTextInput(e As TextCompositionEventArgs)
            If IsReadOnly OrElse IsEditable OrElse String.IsNullOrEmpty(e.Text) Then
                MyBase.OnTextInput(e)
                Return
            End If
            If (DateTime.Now - m_LastInput).TotalSeconds > 1 Then m_SearchText = ""
            m_LastInput = DateTime.Now
            m_SearchText &= e.Text
            For Each item As Object In Items
                Dim text As String = DisplayText(item)
                Dim found As Boolean = If(AutoComboFilterMode = FilterMode.Contains,
                                          text.IndexOf(m_SearchText, StringComparison.CurrentCultureIgnoreCase) >= 0,
                                          text.StartsWith(m_SearchText, StringComparison.CurrentCultureIgnoreCase))
                If found Then
                    SelectedItem = item
                    Exit For
                End If
            Next
            e.Handled = True
        End Sub

        ''' <summary>The item's DisplayMemberPath value as text (the item itself when no path is set).</summary>
        Private Function DisplayText(item As Object) As String
            If item Is Nothing Then Return ""
            If Not String.IsNullOrEmpty(DisplayMemberPath) Then
                Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(item).Find(DisplayMemberPath, True)
                If prop IsNot Nothing Then Return Convert.ToString(prop.GetValue(item))
            End If
            Return item.ToString()
        End Function
#End Region

    End Class

End Namespace
