' Defines a WPF user control with two dependency properties: a header string that defaults to
' String.Empty and a header Image that defaults to Nothing. Both are flagged AffectsRender, so
' changing either one invalidates rendering. Each property's metadata points at a shared callback.
' That callback casts the changed object to GroupNewsBox and forwards to a protected overridable
' instance method, so derived classes get a per-instance hook for every value change.
Imports System.Windows

Public Class GroupNewsBox
	Inherits System.Windows.Controls.UserControl

	Public Shared ReadOnly NewsHeaderProperty As DependencyProperty = DependencyProperty.Register("NewsHeader", GetType(String), GetType(GroupNewsBox), New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnNewsHeaderPropertyChanged)))

	Public Property NewsHeader() As String
		Get
			Return DirectCast(GetValue(NewsHeaderProperty), String)
		End Get
		Set(ByVal value As String)
			SetValue(NewsHeaderProperty, value)
		End Set
	End Property

	Private Shared Sub OnNewsHeaderPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		' The property is registered with GroupNewsBox as its owner, so the changed object is a
		' GroupNewsBox or a subclass of it, and the cast succeeds.
		CType(o, GroupNewsBox).OnNewsHeaderPropertyChanged(e)
	End Sub

	Protected Overridable Sub OnNewsHeaderPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

		If DirectCast(e.NewValue, String) = String.Empty Then
		Else
		End If
	End Sub

	Public Shared ReadOnly NewsHeaderIconProperty As DependencyProperty = DependencyProperty.Register("NewsHeaderIcon", GetType(System.Windows.Controls.Image), GetType(GroupNewsBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, New PropertyChangedCallback(AddressOf OnNewsHeaderIconPropertyChanged)))

	Public Property NewsHeaderIcon() As System.Windows.Controls.Image
		Get
			Return DirectCast(GetValue(NewsHeaderIconProperty), Controls.Image)
		End Get
		Set(ByVal value As System.Windows.Controls.Image)
			SetValue(NewsHeaderIconProperty, value)
		End Set
	End Property

	Private Shared Sub OnNewsHeaderIconPropertyChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
		CType(o, GroupNewsBox).OnNewsHeaderIconPropertyChanged(e)
	End Sub

	Protected Overridable Sub OnNewsHeaderIconPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)

	End Sub

End Class
