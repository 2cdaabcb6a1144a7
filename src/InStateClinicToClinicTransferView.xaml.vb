''' <summary>
''' Declares the view class with no members of its own.
''' </summary>
Public Class InStateClinicToClinicTransferView

End Class
