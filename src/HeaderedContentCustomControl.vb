' Adds a Boolean IsRequired dependency property, defaulting to False, to a headered content
' control so templates or bindings can mark the content as required.
Imports System.Windows
Imports System.Windows.Controls

Public Class HeaderedContentCustomControl
    Inherits HeaderedContentControl

#Region "Dependency Properties"

    ''' <summary>
    ''' Registered without AffectsRender, so a change only reaches bindings and triggers. Its
    ''' callback does nothing.
    ''' </summary>
    Public Shared ReadOnly IsRequiredProperty As DependencyProperty = _
                  DependencyProperty.Register("IsRequired", _
                        GetType(Boolean), _
                        GetType(HeaderedContentCustomControl), _
                        New FrameworkPropertyMetadata(False, _
                        AddressOf IsRequired_PropertyChanged))

    Public Property IsRequired() As Boolean
        Get
            Return GetValue(IsRequiredProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsRequiredProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns without acting, so setting IsRequired has no effect beyond the stored value.
    ''' </summary>
    Private Shared Sub IsRequired_PropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Return
    End Sub

#End Region

End Class
