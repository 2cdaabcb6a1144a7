' Code-behind class for this view; it declares no members of its own.
Option Strict On
Public Class SelectClinicView

End Class
