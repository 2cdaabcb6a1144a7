' Group box with a Boolean IsAddMode dependency property that defaults to True and can be set from
' code, bindings or styles.
Imports System.Windows

Public Class EditGroupBox
	Inherits System.Windows.Controls.GroupBox


	''' <summary>
	''' Because of AffectsRender, a change invalidates rendering; the change also routes to
	''' OnIsAddModePropertyChanged.
	''' </summary>
	Public Shared ReadOnly IsAddModeProperty As DependencyProperty = _
		DependencyProperty.Register(NameOf(IsAddMode),
									GetType(System.Boolean),
									GetType(EditGroupBox),
									New FrameworkPropertyMetadata(True, FrameworkPropertyMetadataOptions.AffectsRender,
																  New PropertyChangedCallback(AddressOf OnIsAddModePropertyChanged)))

	Public Property IsAddMode As Boolean
		Get
			Return GetValue(IsAddModeProperty)
		End Get
		Set(value As Boolean)
			Call SetValue(IsAddModeProperty, value)
		End Set
	End Property

	Private Shared Sub OnIsAddModePropertyChanged(o As System.Windows.DependencyObject, e As DependencyPropertyChangedEventArgs)
	End Sub
End Class
