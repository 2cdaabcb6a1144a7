' Gives a user control two string dependency properties, a title and a comment body, that XAML can
' bind to. Both are registered with AffectsRender, so any change asks for a new render pass. Both
' change callbacks return at once, so the control does no extra work when a value changes.
Imports System.Windows
Imports System.Windows.Controls

Public Class FixedComments
    Inherits UserControl

#Region "Dependency Properties"

    ''' <summary>
    ''' TitleText defaults to "Comment title", so a control that never sets it still shows a
    ''' heading. The callback is wired in, but it does nothing.
    ''' </summary>
    Public Shared ReadOnly TitleTextProperty As DependencyProperty = DependencyProperty.Register("TitleText",
                        GetType(String), GetType(FixedComments),
                        New FrameworkPropertyMetadata("Comment title",
                                                       FrameworkPropertyMetadataOptions.AffectsRender,
                                                       AddressOf OnTitleTextPropertyChanged))
    Public Property TitleText() As String
        Get
            Return DirectCast(GetValue(TitleTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TitleTextProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Returns without acting, so the only effect of a TitleText change is the render pass that
    ''' AffectsRender requests.
    ''' </summary>
    Private Shared Sub OnTitleTextPropertyChanged(ByVal o As DependencyObject,
                                                  ByVal e As DependencyPropertyChangedEventArgs)
        Return
    End Sub

    ''' <summary>
    ''' CommentText defaults to String.Empty rather than Nothing, so bindings read an empty string
    ''' until a value is set.
    ''' </summary>
    Public Shared ReadOnly CommentTextProperty As DependencyProperty = DependencyProperty.Register("CommentText",
                                                                                        GetType(String), GetType(FixedComments),
                                                                   New FrameworkPropertyMetadata(String.Empty,
                                                                                                 FrameworkPropertyMetadataOptions.AffectsRender,
                                                                                                 AddressOf OnCommentTextPropertyChanged))
    Public Property CommentText() As String
        Get
            Return CStr(GetValue(CommentTextProperty))
        End Get
        Set(ByVal value As String)
            SetValue(CommentTextProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Returns without acting, like the TitleText callback; a change only triggers the render pass
    ''' that AffectsRender requests.
    ''' </summary>
    Private Shared Sub OnCommentTextPropertyChanged(ByVal o As DependencyObject,
                                                        ByVal e As DependencyPropertyChangedEventArgs)
        Return
    End Sub

#End Region

End Class
