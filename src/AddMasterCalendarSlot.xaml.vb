' Code-behind that only loads the add-calendar-slot view's XAML components.
Partial Public Class AddMasterCalendarSlot

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
