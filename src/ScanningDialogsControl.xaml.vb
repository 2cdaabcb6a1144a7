' Sizes the scanned-document popup's image viewer and grid to fit the popup once it becomes
' visible, and clears the data context when the host unloads.
Imports System.Windows.Markup
Imports System.Windows.Controls

Partial Public Class ScanningDialogsHost
	Private Sub ScannedDocListPopupWrapper_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
		Dim wrapper = CType(sender, PopupContainer)

		If wrapper.Visibility = Visibility.Visible Then
			Dim docListControl = CType(wrapper.Content, ScannedDocumentList)
			Dim scannedDocListActualHeight = wrapper.ActualHeight

			' Heights are zero before layout, so sizing is skipped then.
			If scannedDocListActualHeight > 0 AndAlso docListControl.dgDocList.ActualHeight > 0 Then
				Const extraPopupHeightBuffer As Double = 130

				Dim availableViewerHeight = scannedDocListActualHeight - extraPopupHeightBuffer - docListControl.dgDocList.ActualHeight

				Dim imageViewerControl = docListControl.imageViewer

				' Example: popup 700 and grid 200 give 700 - 130 - 200 = 370, so the viewer gets
				' 370; popup 600 and grid 300 give 170, so the viewer is fixed at 250 and the grid
				' shrinks to 600 - 410 = 190.
				If availableViewerHeight < 270 Then
					imageViewerControl.Height = 250

					If scannedDocListActualHeight > 450 Then
						docListControl.dgDocList.Height = scannedDocListActualHeight - 410
					End If

				Else
					imageViewerControl.Height = availableViewerHeight
				End If
			End If
		End If

	End Sub

	Private Sub ScanningDialogsControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
		Try
			SetValue(DataContextProperty, Nothing)
		Catch ex As Exception
			' Confirmed -- this thing throws exceptions all over the place in the designer.
		End Try
	End Sub

End Class
