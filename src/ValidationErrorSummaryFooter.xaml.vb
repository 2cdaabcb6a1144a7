' A user control exposing a bindable nullable integer, ErrorsCount, registered as a dependency
' property whose default is Nothing, so having no count stays distinct from a count of zero.
Imports System.Windows

Public Class ErrorSummaryFooterControl

#Region " Public Variables "

    Public Shared ReadOnly ErrorsCountProperty As DependencyProperty = DependencyProperty.Register("ErrorsCount", GetType(Integer?), GetType(ErrorSummaryFooterControl), New PropertyMetadata(Nothing))


#End Region

#Region " Public Properties "

    Public Property ErrorsCount() As Integer?
        Get
            Return CType(GetValue(ErrorsCountProperty), Integer?)
        End Get
        Set(value As Integer?)
            ' Bindings and styles write the value directly, not through this setter.
            SetValue(ErrorsCountProperty, value)
        End Set
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
