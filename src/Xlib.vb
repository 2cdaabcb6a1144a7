Imports System.ComponentModel
Imports System.Windows.Automation
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

Namespace Global.Xlib

    ''' <summary>
    ''' Markup for a ContentTemplateSelector that takes the DataTemplate held by the property named
    ''' TemplateBindingName on the templated parent of the content (for example a Button's
    ''' ContentTemplate), or Default when that property holds none.
    ''' </summary>
    Public Class SwitchTemplateSelector
        Inherits MarkupExtension

        ''' <summary>
        ''' This is the name of a dependency property looked up on the templated parent each time a
        ''' template is selected. When it is Nothing or empty, the selector always returns Default.
        ''' </summary>
        Public Property TemplateBindingName As String
        Public Property [Default] As DataTemplate

        ''' <summary>
        ''' Each use in markup gets its own selector. The selector keeps a reference to this
        ''' extension and reads TemplateBindingName and Default when it selects, not when it is
        ''' created.
        ''' </summary>
        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return New Selector(Me)
        End Function

        ''' <summary>
        ''' This is the template selector that ProvideValue hands out. Its only state is the
        ''' extension that created it.
        ''' </summary>
        Private Class Selector
            Inherits DataTemplateSelector

            Private ReadOnly m_Markup As SwitchTemplateSelector

            Public Sub New(markup As SwitchTemplateSelector)
                m_Markup = markup
            End Sub

            Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
                ' For content shown through a control's template, the container's templated parent
                ' is that control, such as the Button. A container that isn't a FrameworkElement,
                ' or has no templated parent, leaves owner as Nothing, and Default is used.
                Dim owner As FrameworkElement = TryCast(TryCast(container, FrameworkElement)?.TemplatedParent, FrameworkElement)
                If owner IsNot Nothing AndAlso Not String.IsNullOrEmpty(m_Markup.TemplateBindingName) Then
                    ' The name is resolved against the parent's runtime type. If no dependency
                    ' property of that name is found, descriptor is Nothing and the selector falls
                    ' through to Default.
                    Dim descriptor As DependencyPropertyDescriptor = DependencyPropertyDescriptor.FromName(m_Markup.TemplateBindingName, owner.GetType(), owner.GetType())
                    ' A property value that isn't a DataTemplate, including Nothing, counts as
                    ' none.
                    Dim template As DataTemplate = If(descriptor Is Nothing, Nothing, TryCast(descriptor.GetValue(owner), DataTemplate))
                    If template IsNot Nothing Then Return template
                End If
                Return m_Markup.Default
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Tag names the symbol an element shows; it becomes the element's automation id unless one
    ''' is set.
    ''' </summary>
    Public NotInheritable Class SymbolExtra

        Public Shared ReadOnly TagProperty As DependencyProperty = DependencyProperty.RegisterAttached("Tag", GetType(String), GetType(SymbolExtra), New PropertyMetadata(Nothing, AddressOf OnTagChanged))

        Public Shared Function GetTag(element As DependencyObject) As String
            Return CStr(element.GetValue(TagProperty))
        End Function

        Public Shared Sub SetTag(element As DependencyObject, value As String)
            element.SetValue(TagProperty, value)
        End Sub

        Private Shared Sub OnTagChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            ' The automation id is written only while it is empty. An id set before Tag therefore
            ' wins, and after Tag has set one, later Tag changes don't move it. Setting Tag to
            ' "Save" and then "Delete" leaves the id as "Save".
            If String.IsNullOrEmpty(AutomationProperties.GetAutomationId(d)) Then AutomationProperties.SetAutomationId(d, CStr(e.NewValue))
        End Sub

    End Class

    ''' <summary>
    ''' ToolTipText sets an element's tool tip; ToolTipPlacement ("BottomLeft", "BottomCenter",
    ''' "Top"...) places it by its first word (Bottom, Top, Left, Right, Center, Mouse).
    ''' </summary>
    Public NotInheritable Class AVHelpers

        Public Shared ReadOnly ToolTipTextProperty As DependencyProperty = DependencyProperty.RegisterAttached("ToolTipText", GetType(String), GetType(AVHelpers), New PropertyMetadata(Nothing, AddressOf OnToolTipTextChanged))
        Public Shared ReadOnly ToolTipPlacementProperty As DependencyProperty = DependencyProperty.RegisterAttached("ToolTipPlacement", GetType(String), GetType(AVHelpers), New PropertyMetadata(Nothing, AddressOf OnToolTipPlacementChanged))

        Public Shared Function GetToolTipText(element As DependencyObject) As String
            Return CStr(element.GetValue(ToolTipTextProperty))
        End Function

        Public Shared Sub SetToolTipText(element As DependencyObject, value As String)
            element.SetValue(ToolTipTextProperty, value)
        End Sub

        Public Shared Function GetToolTipPlacement(element As DependencyObject) As String
            Return CStr(element.GetValue(ToolTipPlacementProperty))
        End Function

        Public Shared Sub SetToolTipPlacement(element As DependencyObject, value As String)
            element.SetValue(ToolTipPlacementProperty, value)
        End Sub

        Private Shared Sub OnToolTipTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim element As FrameworkElement = TryCast(d, FrameworkElement)
            ' The text itself becomes the tool tip, and Nothing clears it. Elements that aren't
            ' FrameworkElements are ignored.
            If element IsNot Nothing Then element.ToolTip = e.NewValue
        End Sub

        Private Shared Sub OnToolTipPlacementChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            ' Nothing becomes empty text, which matches no mode, so the placement stays as it was.
            Dim text As String = If(CStr(e.NewValue), String.Empty)
            ' The first mode whose name the text starts with wins, compared without regard to
            ' case. "BottomLeft" gives Bottom, "topRight" gives Top, and "Above" matches none, so
            ' the placement is left unchanged.
            For Each mode As PlacementMode In {PlacementMode.Bottom, PlacementMode.Top, PlacementMode.Left, PlacementMode.Right, PlacementMode.Center, PlacementMode.Mouse}
                If text.StartsWith(mode.ToString(), StringComparison.OrdinalIgnoreCase) Then
                    ' The placement is set through ToolTipService on the element itself, whether
                    ' or not its tool tip came from ToolTipText.
                    ToolTipService.SetPlacement(d, mode)
                    Return
                End If
            Next
        End Sub

    End Class

End Namespace
