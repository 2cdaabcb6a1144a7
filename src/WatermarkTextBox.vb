Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A TextBox that carries a placeholder in Watermark and WatermarkTemplate. This class adds no
''' logic, so when the placeholder shows is decided entirely by the control's style and template.
''' </summary>
Public Class WatermarkTextBox
    Inherits TextBox


    Public Sub New()
    End Sub

    ''' <summary>
    ''' gets/sets content used as a watermark.
    ''' 
    ''' Usage: &lt;ct:WatermarkTextBox Watermark="Hello World!" &gt;&lt;/ct:WatermarkTextBox &gt;
    ''' </summary>
    ''' <value>
    ''' Watermark dependency property.
    ''' </value>
    ''' <remarks>
    ''' Identifies the Watermark dependency property.
    ''' </remarks>
    Public Property Watermark() As Object
        Get
            ' Typed as Object so it can hold plain text or any element, as the usage examples
            ' show. Nothing unless set.
            Return GetValue(WatermarkProperty)
        End Get
        Set(value As Object)
            SetValue(WatermarkProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Data template to display the Watermark.
    ''' 
    ''' Usage: &lt;ct:WatermarkTextBox Watermark="Hello World!" &gt;
    ''' 
    ''' &lt;ct:WatermarkTextBox.Watermark&gt;
    ''' &lt;TextBlock Foreground="Green" Background="Red" FontFamily="Arial"&gt;Greeting&lt;/TextBlock&gt;
    ''' &lt;/ct:WatermarkTextBox.Watermark&gt;
    ''' &lt;/ct:WatermarkTextBox &gt;
    ''' </summary>
    ''' <value>
    ''' WatermarkTemplateProperty dependency property.
    ''' </value>
    ''' <remarks>
    ''' Identifies the WatermarkTemplate dependency property.
    ''' </remarks>
    Public Property WatermarkTemplate() As DataTemplate
        Get
            ' Nothing unless set. No default template is supplied here, so the style must handle a
            ' missing one.
            Return DirectCast(GetValue(WatermarkTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(WatermarkTemplateProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the Watermark dependency property.
    ''' </summary>
    Public Shared ReadOnly WatermarkProperty As DependencyProperty = DependencyProperty.Register("Watermark", GetType(Object), GetType(WatermarkTextBox), New UIPropertyMetadata(Nothing))

    ''' <summary>
    ''' Identifies the WatermarkTemplate dependency property.
    ''' </summary>
    Public Shared ReadOnly WatermarkTemplateProperty As DependencyProperty = DependencyProperty.Register("WatermarkTemplate", GetType(DataTemplate), GetType(WatermarkTextBox), New UIPropertyMetadata(Nothing))

End Class
