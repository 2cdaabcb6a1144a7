' Carries the inherited DataContext into a Freezable, which WPF lets sit in a resource dictionary
' and still receive the data context of the element holding those resources, so bindings there can
' reach that context through this object.
Imports System.Windows
Imports System.Windows.Data
Public Class DataContextSpy
    Inherits Freezable

    ''' <summary>
    ''' AddOwner reuses FrameworkElement's DataContext property, so its metadata, including value
    ''' inheritance, applies here too.
    ''' </summary>
    Public Shared ReadOnly DataContextProperty As _
        System.Windows.DependencyProperty = _
            FrameworkElement.DataContextProperty.AddOwner(GetType(DataContextSpy))


    Public Sub New()
        MyBase.New()
        ' A Binding with no path or source binds to the inherited DataContext itself, keeping this
        ' property in step whenever that context changes.
        BindingOperations.SetBinding(Me, DataContextProperty, New Binding())
    End Sub

    Public Property DataContext() As Object
        Get
            Return GetValue(DataContextProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(DataContextProperty, value)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Throw New NotImplementedException()
    End Function

End Class
