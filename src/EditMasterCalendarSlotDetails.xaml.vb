' Code-behind whose constructor only loads the slot-details editing view's XAML.
Partial Public Class EditMasterCalendarSlotDetails

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
