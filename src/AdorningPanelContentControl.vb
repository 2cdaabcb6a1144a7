' Content control that carries three dependency properties for a panel hosting it: a close command
' and a horizontal and a vertical alignment. The control does no layout itself. Both alignment
' properties are flagged AffectsParentArrange, so the parent panel reads them in its arrange pass
' and is re-arranged whenever either changes.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls


Public Class AdorningPanelContentControl
    Inherits ContentControl

#Region " Close Adorner Command Property"

    Public Property CloseAdornerCommand As ICommand
        Get
            Return GetValue(CloseAdornerCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(CloseAdornerCommandProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The default RoutedCommand is built once, when the property is registered, so every instance
    ''' that never sets the property returns that same command object.
    ''' </summary>
    Public Shared ReadOnly CloseAdornerCommandProperty As DependencyProperty = DependencyProperty.Register(
            "CloseAdornerCommand",
            GetType(ICommand),
            GetType(AdorningPanelContentControl),
            New PropertyMetadata(New RoutedCommand)
        )

#End Region

#Region " Adorned Horizontal Alignment Property"

    Public Property AdornedHorizontalAlignment As AdornedHorizontalAlignments
        Get
            Return GetValue(AdornedHorizontalAlignmentProperty)
        End Get
        Set(value As AdornedHorizontalAlignments)
            SetValue(AdornedHorizontalAlignmentProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Left is the default. Because the metadata marks AffectsParentArrange, setting a new value
    ''' invalidates the parent's arrange rather than this control's.
    ''' </summary>
    Public Shared ReadOnly AdornedHorizontalAlignmentProperty As DependencyProperty = DependencyProperty.Register(
            "AdornedHorizontalAlignment",
            GetType(AdornedHorizontalAlignments),
            GetType(AdorningPanelContentControl),
            New FrameworkPropertyMetadata(AdornedHorizontalAlignments.Left,
                FrameworkPropertyMetadataOptions.AffectsParentArrange)
        )

#End Region

#Region " Adorned Vertical Alignment Property"

    Public Property AdornedVerticalAlignment As AdornedVerticalAlignments
        Get
            Return GetValue(AdornedVerticalAlignmentProperty)
        End Get
        Set(value As AdornedVerticalAlignments)
            SetValue(AdornedVerticalAlignmentProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to BottomDocked and, like the horizontal setting, triggers the parent's arrange
    ''' when it changes.
    ''' </summary>
    Public Shared ReadOnly AdornedVerticalAlignmentProperty As DependencyProperty = DependencyProperty.Register(
            "AdornedVerticalAlignment",
            GetType(AdornedVerticalAlignments),
            GetType(AdorningPanelContentControl),
            New FrameworkPropertyMetadata(AdornedVerticalAlignments.BottomDocked,
                FrameworkPropertyMetadataOptions.AffectsParentArrange)
        )

#End Region

End Class
