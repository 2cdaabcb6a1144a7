''' <summary>
''' Declares the appointments confirmation view as a class with no members.
''' </summary>
Public Class PendingListAppointmentsConfirmationView

End Class
