' Drives a data-item update form. Choosing an item in the list uses the item's permission code to
' pick either a date picker or a combobox as the editor and to set its header. Any selection also
' shows the participant ID, name and status fields and moves focus to the participant ID field.
' Clearing the selection hides both editors again. The status text box keeps its caret and scroll
' position at the end whenever its text changes.
Imports System.Windows

Partial Public Class UpdateDataItems
    Inherits ViewBase

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Determine which controls to make visible or invisible based on the selected value
    ''' in the drop down list.
    ''' </summary>
    Public Sub SetFormControlsBasedOnDropdown() Handles lstDataItems.SelectionChanged
        ' The selection event also fires when the selection is cleared, so a null item takes the
        ' reset branch below.
        If lstDataItems.SelectedItem IsNot Nothing Then
            ' This is an implicit conversion from Object, so a selected item of any other type
            ' raises a cast error here.
            Dim DataItem As Tormevo.Clinic.ViewModel.UpdateDataItems.BindingClasses.UpdateDataItemsItem = lstDataItems.SelectedItem
            ' Each case shows exactly one of the two editors and collapses the other. A code that
            ' matches no case leaves both editors and their headers as the previous selection left
            ' them.
            Select Case DataItem.AppPermissionCode2
                Case 200043         'Expected Delivery
                    hccCalendar1.Header = "Estimated Delivery Date"
                    hccCalendar1.Visibility = Windows.Visibility.Visible
                    hccCombobox1.Visibility = Windows.Visibility.Collapsed

                Case 200044         'Gender'
                    hccCombobox1.Header = "Gender"
                    hccCalendar1.Visibility = Windows.Visibility.Collapsed
                    hccCombobox1.Visibility = Windows.Visibility.Visible

                Case 200045         'Baby Dob'
                    hccCalendar1.Header = "Delivery Date"
                    hccCalendar1.Visibility = Windows.Visibility.Visible
                    hccCombobox1.Visibility = Windows.Visibility.Collapsed

                Case 200046         'Participant Category'
                    hccCombobox1.Header = "Category"
                    hccCalendar1.Visibility = Windows.Visibility.Collapsed
                    hccCombobox1.Visibility = Windows.Visibility.Visible

                Case 200047
                    hccCalendar1.Header = "Date Of Birth"
                    hccCalendar1.Visibility = Windows.Visibility.Visible
                    hccCombobox1.Visibility = Windows.Visibility.Collapsed

                Case 200048
                    hccCombobox1.Header = "Benefit Month"
                    hccCalendar1.Visibility = Windows.Visibility.Collapsed
                    hccCombobox1.Visibility = Windows.Visibility.Visible

                Case 200049         'Certificaiton End Date
                    hccCalendar1.Header = "Certification End Date"
                    hccCalendar1.Visibility = Windows.Visibility.Visible
                    hccCombobox1.Visibility = Windows.Visibility.Collapsed
            End Select

            ' These run for every non-null selection, including codes that no case above handles.
            hccParticipantID.Visibility = Windows.Visibility.Visible
            hccParticipantName.Visibility = Windows.Visibility.Visible
            hccStatus.Visibility = Windows.Visibility.Visible

            'Set focus to 1st text box
            Call hccParticipantID.SetFocusToDefaultOrFirstIInputElement(False)

        Else
            ' Placeholder headers replace the previous item's labels while both editors are
            ' hidden.
            hccCalendar1.Header = "DateX"
            hccCalendar1.Visibility = Windows.Visibility.Collapsed
            hccCombobox1.Header = "ComboX"
            hccCombobox1.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Handle the change to the event text in the status event so the object scrolls
    ''' </summary>
    Public Sub txtStatus_TextChanged(sender As Object, ByVal args As System.Windows.Controls.TextChangedEventArgs) Handles txtStatus.TextChanged
        ' Setting the caret to Text.Length puts it after the last character; for example, a
        ' 12-character text gets caret index 12. ScrollToEnd then brings the newest text into
        ' view.
        txtStatus.CaretIndex = txtStatus.Text.Length
        txtStatus.ScrollToEnd()
    End Sub
End Class
